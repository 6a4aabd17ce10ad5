''' <summary>
''' This class contains utility methods for collections.
''' </summary>
Public Class CollectionUtil

    ''' <summary>
    ''' This method reverses the order of the elements in a stack.
    ''' </summary>
    ''' <param name="stackToReverse">The stack whose order you want to reverse</param>
    ''' <returns>Stack containing the elements in reverse order</returns>
    Public Shared Function ReverseStack(ByVal stackToReverse As Stack) As Stack
        Dim reversedStack As Stack = New Stack()
        ' Nothing in gives Nothing out. The input is emptied: top-to-bottom A, B, C comes back as
        ' C, B, A.
        If IsNothing(stackToReverse) Then
            Return Nothing
        Else
            While stackToReverse.Count > 0
                reversedStack.Push(stackToReverse.Pop())
            End While
            Return reversedStack
        End If
    End Function

    ''' <summary>
    ''' This method adds the contents of a stack to a stack that doesn't have all of the elements.  This is useful
    ''' when using multiple stacks to implement undo and re-do functionality.
    ''' </summary>
    ''' <param name="masterStack">Stack with all possible elements</param>
    ''' <param name="stackToEmpty">Stack that lacks some of the elements and therefore needs them 'added' back to it</param>
    ''' <returns>The added stack</returns>
    Public Shared Function StackUnion(ByVal masterStack As Stack, ByVal stackToEmpty As Stack) As Stack
        ' The master is copied, not changed. stackToEmpty is drained onto the copy without
        ' duplicate checks, so its top ends lowest of the added items.
        StackUnion = CType(masterStack.Clone(), Stack)
        While stackToEmpty.Count <> 0
            StackUnion.Push(stackToEmpty.Pop())
        End While
    End Function

    ''' <summary>
    ''' This method removes the specified element from the specified stack.
    ''' </summary>
    ''' <param name="objToRemove">The object you want to remove from the stack</param>
    ''' <param name="fromStack">The stack from which you wish the object removed</param>
    ''' <returns>The stack with the object removed</returns>
    Public Shared Function RemoveFromStack(ByVal objToRemove As Object, ByVal fromStack As Stack) As Stack
        Dim tempStack As Stack = New Stack()
        Dim tempObject As Object
        ' Every equal element is removed, not just the first. The input ends empty, and
        ' ReverseStack restores the original order.
        While fromStack.Count > 0
            tempObject = fromStack.Pop()
            If Not tempObject.Equals(objToRemove) Then
                tempStack.Push(tempObject)
            End If
        End While
        Return ReverseStack(tempStack)
    End Function

    ''' <summary>
    ''' This method takes an array list of strings and outputs the results as a comma separated list.
    ''' </summary>
    ''' <param name="theArray">The string array to convert to the comma separated list</param>
    ''' <returns>The comma separated list as a string</returns>
    Public Shared Function StringArrayListToString(ByVal theArray As ArrayList) As String

        Dim theStringList As String = ""

        Dim tempCount As Integer = 0

        ' Each element must be a String. An empty list gives "", and a, b, c gives "a, b, c".
        For Each theElement As String In theArray

            tempCount += 1

            theStringList &= theElement

            'If there are more elements append a comma to the end.
            If Not (tempCount = theArray.Count) Then
                theStringList &= ", "
            End If

        Next

        Return theStringList

    End Function
End Class
