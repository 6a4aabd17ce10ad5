' Reads and writes program settings in one INI file under the user's local application data
' folder, through a single shared IniFile that every method uses. AppPathName supplies the folder
' part of the path, and setFilename can swap in another file, after which every get and set call
' goes to that file. The typed getters all go through the three-argument getSetting and pass their
' default as text, so a missing entry parses back to the default, and text that fails to convert
' also returns the default instead of throwing.
Imports System.Windows.Forms

Public Class Config

    Public Enum YesNoOption
        Undefined
        Yes
        No
    End Enum

    ''' <summary>
    ''' Built once, when the class is first used, so later changes to the product name do not move
    ''' the file; setFilename does not update this field either.
    ''' </summary>
    Private Shared filename As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & AppPathName & "\\program.ini"
    Private Shared iniFile As IniFile = New IniFile(Config.filename)

    Public Shared ReadOnly Property AppPathName() As String
        Get
            ' Any product whose name contains ixneliasr, in any case, shares one settings folder;
            ' others get a folder named after the trimmed product name.
            If Application.ProductName.ToLower().Contains("ixneliasr") Then
                Return "\\IxneLia\\IxneLiaSR"
            Else
                Return "\\IxneLia\\" & Application.ProductName.Trim
            End If
        End Get
    End Property


    Public Shared Function GetFilename() As String
        ' Reads the path from the current IniFile, so it reflects any file set by setFilename.
        Return iniFile.filePath
    End Function

    Public Shared Sub setFilename(ByVal newFilename As String)
        iniFile = New IniFile(newFilename)
    End Sub

    ''' <summary>
    ''' Converts a YesNoOption enum value to a Boolean.
    ''' </summary>
    Public Shared Function YesNoOptionToBoolean(ByVal enumValue As YesNoOption) As Boolean
        ' Only Yes gives True; Undefined and any value outside the enum give False.
        Select Case enumValue
            Case YesNoOption.No
                Return False
            Case YesNoOption.Undefined
                Return False
            Case YesNoOption.Yes
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function BooleanToYesNoOption(ByVal booleanValue As Boolean) As YesNoOption
        If booleanValue = True Then
            Return YesNoOption.Yes
        Else
            Return YesNoOption.No
        End If
    End Function

    Public Shared Function getSetting(ByVal section As String, ByVal parameter As String) As String
        Return Config.iniFile.getIniParameter(section, parameter)
    End Function

    Public Shared Function getSetting(ByVal section As String, ByVal parameter As String, ByVal defaultValue As String) As String
        Dim temp As String = Config.iniFile.getIniParameter(section, parameter)

        ' Only a Nothing result falls back to the default; any other text is returned unchanged.
        If Not temp Is Nothing Then
            Return temp
        Else
            Return defaultValue
        End If
    End Function

    Public Shared Function getBooleanSetting(ByVal section As String, ByVal parameter As String, ByVal defaultValue As Boolean) As Boolean
        Dim returnString As String = getSetting(section, parameter, defaultValue.ToString())
        Try
            Dim returnValue As Boolean
            ' Convert.ToBoolean accepts True or False in any case; text such as yes or 1 throws,
            ' and the catch returns the default.
            returnValue = Convert.ToBoolean(returnString)
            Return returnValue
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Shared Function getIntegerSetting(ByVal section As String, ByVal parameter As String, ByVal defaultValue As Integer) As Integer
        Dim returnString As String = getSetting(section, parameter, defaultValue.ToString())
        Try
            Dim returnValue As Integer
            ' Text such as 12abc, or a number beyond Int32 range, throws, and the catch returns
            ' the default.
            returnValue = Convert.ToInt32(returnString)
            Return returnValue
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convenience for setting a YesNoOption in the INI File.
    ''' </summary>
    Public Shared Function getYesNoSetting(ByVal section As String, ByVal parameter As String, ByVal defaultValue As [Enum]) As [Enum]
        Return getEnumSetting(section, parameter, GetType(YesNoOption), defaultValue)
    End Function

    Public Shared Function getEnumSetting(ByVal section As String, ByVal parameter As String, ByVal enumType As Type, ByVal defaultValue As [Enum]) As [Enum]
        Dim returnString As String = getSetting(section, parameter, defaultValue.ToString)

        Dim names As String() = System.Enum.GetNames(enumType)
        For Each name As String In names
            ' Names are compared without regard to case, so a stored YES matches Yes; numeric text
            ' such as 1 matches no name and yields the default.
            If returnString.ToLower = name.ToLower Then
                Return CType(System.Enum.Parse(enumType, name), [Enum])
            End If
        Next

        'could not find the value in the INI file
        Return defaultValue
    End Function

    Public Shared Sub SetSetting(ByVal section As String, ByVal parameter As String, ByVal value As String)
        Config.iniFile.setIniParameter(section, parameter, value)
    End Sub

End Class
