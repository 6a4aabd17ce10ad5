Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Linq
Imports System.IO
Imports NUnit.Framework

''' <summary>
''' Wraps the Win32 private-profile calls for one INI file. Nothing is cached, so every read and
''' write goes straight to the file at fileLoc.
''' </summary>
Public Class IniFile
    '-=[Private Variables]=-
    Private fileLoc As String

    '-=[Load Win32 API calls]=-
	'# defines all DLL to be loaded
    Private Declare Ansi Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" _
    (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, _
     ByVal nSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Declared Ansi, so strings are marshalled in the system ANSI code page in both directions.
    ''' </summary>
    Private Declare Ansi Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" _
    (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Boolean

    ''' <summary>
    ''' Fills the buffer with key=value strings, each ended by a zero byte, plus one extra zero at
    ''' the end. Returns the count of characters copied.
    ''' </summary>
    Private Declare Function GetPrivateProfileSection Lib "KERNEL32.DLL" _
            Alias "GetPrivateProfileSectionA" _
            (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, ByVal lpReturnedString() As Byte, _
             ByVal nSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    'Set an entire INI Section at once
    'A Hashtable is passed containing KEY, and VALUE pairs.
    Public Function SetINISection(ByVal section _
                                  As String, ByVal ht As Hashtable) As Hashtable

        ' Keys and values go through CStr, so the hashtable may hold any type that converts to
        ' String.
        Dim de As DictionaryEntry
        For Each de In ht
            setIniParameter(section, CStr(de.Key), CStr(de.Value))
        Next
        ' Returns the same hashtable that was passed in, unchanged.
        Return ht

    End Function

    'Get an entire INI Section at once.
    'A Hashtable is returned containing KEY, and VALUE pairs.
    Public Function GetINISection(ByVal section As String) As Hashtable
        Dim HT As Hashtable = New Hashtable
        ' Declares 32769 bytes (indices 0 to 32768). A section longer than the size passed below
        ' comes back cut short.
        Dim b(32768) As Byte
        Dim ret As Integer = 0
        ret = GetPrivateProfileSection(section, b, b.GetUpperBound(0), fileLoc)
        ' A return of 0 means the section is missing or empty, and an empty hashtable is returned.
        If ret > 0 Then

            'STUFF HASH
            Dim myStr As New StringBuilder
            Dim Key As String
            Dim Value As String
            ' The bytes are decoded in the system ANSI code page, as the Ansi declares above do.
            Dim chars As String = Encoding.Default.GetString(b, 0, ret)
            For I = 0 To chars.Length - 1
                If Not chars(I) = ControlChars.NullChar Then
                    myStr.Append(chars(I))
                Else
                    If myStr.Length > 0 Then
                        ' Splits at the first "=", so a value may contain "=": "a=b=c" gives key
                        ' "a" and value "b=c". A line without "=" is skipped.
                        If myStr.ToString.IndexOf("=") >= 0 Then
                            Key = myStr.ToString().Substring(0, myStr.ToString.IndexOf("="))
                            Value = myStr.ToString().Substring(myStr.ToString.IndexOf("=") + 1)
                            ' Hashtable.Add throws if the same key appears twice in the section.
                            HT.Add(Key, Value)
                        End If
                        myStr = New StringBuilder
                    End If
                End If
            Next
        End If
        Return HT
    End Function

    '-=[Constructors]=-
    ''' <summary>
    ''' Init class
    ''' </summary>
    ''' <param name="filePath">Full path to INI file to read/write to.</param>
    ''' <remarks>Note: If the file does not exist it is automatically created.</remarks>
    Public Sub New(ByVal filePath As String)
        ' Nothing is opened here. The file is created by the first write.
        fileLoc = filePath
    End Sub
    Public Sub New()
        ' Set filePath before any read or write.
        fileLoc = ""
    End Sub

    '-=[Methods]=-
    Public Property filePath() As String
        Get
            Return fileLoc
        End Get
        Set(ByVal value As String)
            ' Later calls use the new path at once, since nothing is cached.
            fileLoc = value
        End Set
    End Property
    ''' <summary>
    ''' Find the value of a given parameter within a given section of the ini file.
    ''' </summary>
    ''' <param name="section">The section to look for the given parameter in.</param>
    ''' <param name="parameter">The parameter to look for.</param>
    ''' <returns>Parameter value as a string, or null if parameter is not found.</returns>
    Public Function getIniParameter(ByVal section As String, ByVal parameter As String) As String
        ' Passes Nothing as the default, so a missing parameter yields Nothing.
        Return getIniParameter(section, parameter, Nothing)
    End Function
    ''' <summary>
    ''' The 256-character buffer holds at most 255 characters of value. The API returns the count
    ''' copied, so a key that exists with an empty value also returns defaultValue.
    ''' </summary>
    Public Function getIniParameter(ByVal section As String, ByVal parameter As String, _
                                    ByVal defaultValue As String) As String

        'buffer to store strings returned from WinAPI
        Dim buffer As New StringBuilder(256)
        'call GetPrivateProfileString(), pass a stringbuffer to store the string
        'and use an empty string as the default value.
        'this way buffer can only be empty if the parameter was not found or a loading
        'error occured.
        If GetPrivateProfileString(section, parameter, "", _
                                   buffer, buffer.Capacity, fileLoc) Then
            ' Return buffer as a string.
            Return buffer.ToString
        Else
            ' error loading
            Return defaultValue
        End If

    End Function

    ''' <summary>
    '''   Makes a new value in ini
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="parameter"></param>
    ''' <param name="newValue">Must be converted into string or any ToString() method accepted types (bool,int,string)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setIniParameter(ByVal section As String, ByVal parameter As String, ByVal newValue As String) As Boolean
        ' Returns the API success flag. Per the Win32 API, a Nothing value removes the key, and a
        ' Nothing parameter removes the whole section.
        Return WritePrivateProfileString(section, parameter, newValue, fileLoc)

    End Function
End Class

<TestFixture()> Public Class IniFileTest
    Inherits IxneLiaTest

    ''' <summary>
    ''' testIni is Shared; Setup points it back at filename, as GetIniSection and SetIniSection move it.
    ''' </summary>
    Private Shared filename As String = AppDomain.CurrentDomain.BaseDirectory & "\\test.ini"

    Private Shared testIni As IniFile = New IniFile(filename)

	<SetUp()> Public Sub Setup()
		' File.Delete does not throw when the file is absent.
		File.Delete(filename) 'Start with a fresh file for each test
		testIni.filePath = filename
		Assert.IsFalse(FileUtil.FileExists(filename))
		' These paths rely on TestFixtureSetUp having already set the base directories.
		myTempDir = Me.TemporaryDirectory & "\SharedCode2\IniFile\"
		testRoot = Me.TestDataDirectory & "\SharedCode2\IniFile\"
	End Sub

	<Test()> Public Sub testGetNonExistingIniParameterWithDefault()
		Assert.AreEqual("def1", testIni.getIniParameter(Nothing, "parameter1", "def1"))
		Assert.AreEqual("def1", testIni.getIniParameter("section1", Nothing, "def1"))
		Assert.AreEqual("def1", testIni.getIniParameter("section1", "parameter1", "def1"))
	End Sub

	<Test()> Public Sub testGetNonExistingIniParameter()
		Assert.IsNull(testIni.getIniParameter(Nothing, "parameter1"))
		Assert.IsNull(testIni.getIniParameter("section1", Nothing))
		Assert.IsNull(testIni.getIniParameter("section1", "parameter1"))
	End Sub

	<Test()> Public Sub testSetIniParameter()
		testIni.setIniParameter("section1", "parameter1", "value1")
		Assert.AreEqual("value1", testIni.getIniParameter("section1", "parameter1"))
		testIni.setIniParameter("section1", "parameter1", "value2")
		Assert.AreEqual("value2", testIni.getIniParameter("section1", "parameter1"))
	End Sub

	<Test()> Public Sub testCreatesIniFile()
		testIni.setIniParameter("section1", "parameter1", "value1")
		Assert.IsTrue(FileUtil.FileExists(filename))
	End Sub
	Dim myTempDir As String
	Dim testRoot As String

	''' <summary>
	''' Reads a prepared file under the test data directory that must contain [mysection] with
	''' name1=value1 and name2=value2.
	''' </summary>
	<Test()> Sub GetIniSection()
		'Load from INI file.
		Dim filename As String = System.IO.Path.Combine(testRoot, "GetIniSection.ini")

		testIni.filePath = filename
		Dim ht As HashTable = testIni.GetINISection("mysection")
		Assert.AreEqual("value1", ht("name1"))
		Assert.AreEqual("value2", ht("name2"))


	End Sub

	<Test()> Sub SetIniSection()
		Dim filename As String = IO.Path.Combine(Me.TemporaryDirectory, "SetIniSection.ini")
		' Removes the previous run's file, so the assertions only see what this test wrote.
		File.Delete(filename)
		testIni.filePath = filename
		Dim ht As New HashTable

		'Populate a hashtable
		ht.Add("name1", "value1")
		ht.Add("name2", "value2")

		testIni.SetINISection("mysection", ht)

		Assert.AreEqual("value1", testIni.getIniParameter("mysection", "name1"))
		Assert.AreEqual("value2", testIni.getIniParameter("mysection", "name2"))

	End Sub

End Class
