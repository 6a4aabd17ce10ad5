' Reads, writes and deletes registry values under either the local machine or the current user
' hive, as chosen by AccessType. Both SetValue overloads funnel into SetObjectValue. That method
' opens the key for writing, creates it when absent, and stores integers as numbers and everything
' else as text. GetValue returns strings and falls back to a caller-supplied default when the key
' or value is missing.
Imports Microsoft.Win32

Public Class RegistryUtil

    ''' <summary>
    ''' Selects the root hive. SetValue defaults to LocalMachine, and so does the two-argument
    ''' GetValue.
    ''' </summary>
    Public Enum AccessType
        CurrentUser
        LocalMachine
    End Enum

    Public Shared Sub SetValue(ByVal key As String, ByVal name As String, _
        ByVal value As String, Optional ByVal location As RegistryUtil.AccessType = AccessType.LocalMachine)
        SetObjectValue(key, name, value, location)
    End Sub

    Public Shared Sub SetValue(ByVal key As String, ByVal name As String, _
        ByVal value As Integer, Optional ByVal location As RegistryUtil.AccessType = AccessType.LocalMachine)
        SetObjectValue(key, name, value, location)
    End Sub

    ''' <summary>
    ''' False is returned only when the key cannot be opened. A value name that does not exist under
    ''' an existing key makes RegistryKey.DeleteValue throw instead.
    ''' </summary>
    Public Shared Function DeleteValue(ByVal key As String, ByVal name As String, _
          ByVal location As AccessType) As Boolean

        Dim rkey As RegistryKey = Nothing

        Select Case location
            Case AccessType.LocalMachine
                rkey = Registry.LocalMachine.OpenSubKey(key, True)
            Case AccessType.CurrentUser
                rkey = Registry.CurrentUser.OpenSubKey(key, True)
        End Select

        If rkey Is Nothing Then
            Return False
        End If

        rkey.DeleteValue(name)
        rkey.Close()
        Return True
    End Function

    Private Shared Sub SetObjectValue(ByVal key As String, ByVal name As String, _
            ByVal value As Object, _
            ByVal location As AccessType)

        Dim rkey As RegistryKey = Nothing

        Select Case location
            Case AccessType.LocalMachine
                rkey = Registry.LocalMachine.OpenSubKey(key, True)
            Case AccessType.CurrentUser
                rkey = Registry.CurrentUser.OpenSubKey(key, True)
        End Select

        ' CreateSubKey also makes any missing parent keys in the path. Its handle is closed and
        ' the key is reopened writable so that the code below always works on an OpenSubKey
        ' handle.
        If rkey Is Nothing Then

            Select Case location
                Case AccessType.LocalMachine
                    Registry.LocalMachine.CreateSubKey(key).Close()
                    rkey = Registry.LocalMachine.OpenSubKey(key, True)
                Case AccessType.CurrentUser
                    Registry.CurrentUser.CreateSubKey(key).Close()
                    rkey = Registry.CurrentUser.OpenSubKey(key, True)
            End Select
        End If

        ' A boxed Integer keeps its type, so SetValue stores it as a DWORD. Any other value is
        ' written as its ToString text, as a string value.
        If value.GetType Is GetType(Integer) Then
            rkey.SetValue(name, value)
        Else
            rkey.SetValue(name, value.ToString)
        End If
        rkey.Close()

    End Sub

    Public Shared Function GetValue(ByVal key As String, ByVal name As String) As String
        ' Passing Nothing as the default means a missing key or value yields "" through
        ' NothingToBlank.
        Return GetValue(key, name, Nothing, AccessType.LocalMachine)
    End Function

    Public Shared Function GetValue(ByVal key As String, ByVal name As String, _
            ByVal defaultValue As String, ByVal type As AccessType) As String

        Dim rvalue As String
        Dim rkey As RegistryKey = Nothing

        Select Case type
            Case AccessType.LocalMachine
                rkey = Registry.LocalMachine.OpenSubKey(key)
            Case AccessType.CurrentUser
                rkey = Registry.CurrentUser.OpenSubKey(key)
        End Select

        If rkey Is Nothing Then
            ' A key that cannot be opened is treated like a missing value and returns the default,
            ' with Nothing turned into "".
            Return TextUtil.NothingToBlank(defaultValue)
        End If

        rvalue = CType(rkey.GetValue(name), String)
        rkey.Close()
        If rvalue Is Nothing Then
            Return TextUtil.NothingToBlank(defaultValue)
        End If

        ' An empty stored string returns defaultValue as given, without the NothingToBlank step.
        ' With the two-argument overload that result is Nothing rather than "".
        If rvalue.Length < 1 Then
            rvalue = defaultValue
        End If

        Return rvalue
    End Function
End Class
