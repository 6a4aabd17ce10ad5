Imports NUnit.Framework

<TestFixture()> _
Public Class CollectionUtilTest

    <Test()> _
    Public Sub ReverseStack()
        ' Pushed a, b, c: c is on top.
        Dim stack As New Stack(New String() {"a", "b", "c"})
        ' The Stack constructor pushes a, b, c in turn, so the input reads c, b, a from the top.
        ' ReverseStack's result reads a, b, c, with a now on top.
        Assert.AreEqual(New Object() {"a", "b", "c"}, CollectionUtil.ReverseStack(stack).ToArray())
        ' ReverseStack pops the stack it is given until it is empty. Passing Nothing returns
        ' Nothing rather than throwing.
        Assert.AreEqual(0, stack.Count)
        Assert.IsNull(CollectionUtil.ReverseStack(Nothing))
    End Sub

    <Test()> _
    Public Sub StackUnion()
        Dim master As New Stack(New String() {"x", "y"})
        Dim toEmpty As New Stack(New String() {"p", "q"})
        ' The result reads p, q, y, x from the top: toEmpty's items sit above master's. Master
        ' keeps both of its items, and toEmpty is left empty.
        Assert.AreEqual(New Object() {"p", "q", "y", "x"}, CollectionUtil.StackUnion(master, toEmpty).ToArray())
        Assert.AreEqual(2, master.Count)
        Assert.AreEqual(0, toEmpty.Count)
    End Sub

    <Test()> _
    Public Sub RemoveFromStack()
        Dim stack As New Stack(New String() {"a", "b", "c", "b"})
        ' The stack reads b, c, b, a from the top. Removing every "b" leaves c above a, in the
        ' same order.
        Assert.AreEqual(New Object() {"c", "a"}, CollectionUtil.RemoveFromStack("b", stack).ToArray())
    End Sub

    <Test()> _
    Public Sub StringArrayListToString()
        Assert.AreEqual("a, b, c", CollectionUtil.StringArrayListToString(New ArrayList(New String() {"a", "b", "c"})))
        ' Items are joined with ", ", and an empty list gives an empty string.
        Assert.AreEqual("", CollectionUtil.StringArrayListToString(New ArrayList()))
    End Sub
End Class
