Imports NUnit.Framework
Imports System.IO

<TestFixture()> _
Public Class StreamUtilTest

    ''' <summary>
    ''' More than the 2048-byte buffer, so both loops go round more than once.
    ''' </summary>
    Dim bytes(5000) As Byte

    <Test()> _
    Public Sub streamToByteArray()
        Dim input As Stream = New MemoryStream(bytes)
        Assert.AreEqual(bytes, StreamUtil.streamToByteArray(input))
        ' streamToByteArray closes its input when it is done. writeInToOut leaves its input open,
        ' as the other test checks.
        Assert.IsFalse(input.CanRead)
    End Sub

    <Test()> _
    Public Sub writeInToOut()
        Dim input As Stream = New MemoryStream(bytes)
        Dim output As Stream = New MemoryStream()
        StreamUtil.writeInToOut(input, output)
        Assert.AreEqual(bytes, CType(output, MemoryStream).ToArray())
        Assert.IsTrue(input.CanRead)
    End Sub

    <SetUp()> _
    Public Sub SetUp()
        ' SetUp runs before each test and fills the array with the repeating values 0 to 255.
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = CByte(i Mod 256)
        Next
    End Sub
End Class
