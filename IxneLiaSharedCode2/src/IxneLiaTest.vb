' Base NUnit fixture that gives derived test classes a temporary directory, a test-data directory
' and login credentials read from an INI file. TestFixtureSetUp fills all of these once per
' fixture, before any test or per-test SetUp reads them, and the credential properties query the
' INI file on every access.
Imports System.IO
Imports NUnit.Framework

Public Class IxneLiaTest
	Private _temporaryDirectory As String
	Private _testDataDirectory As String
	''' <summary>
	''' Created with no path, so reads return Nothing until TestFixtureSetUp assigns
	''' TestConstants.ini.
	''' </summary>
	Private _TestConstantsIni As New IniFile

	Public Property TemporaryDirectory As String
		Get
			Return _temporaryDirectory
		End Get
		Set(ByVal value As String)
			_temporaryDirectory = value
		End Set
	End Property

	Public Property TestDataDirectory As String
		Get
			Return _testDataDirectory
		End Get
		Set(ByVal value As String)
			_testDataDirectory = value
		End Set
	End Property

	ReadOnly Property TestConstantsIni As IniFile
		Get
			Return _TestConstantsIni
		End Get
	End Property

	Public ReadOnly Property UserNameIxnelia As String
		Get
			' getIniParameter without a default returns Nothing both for a missing key and for an
			' empty value, because a zero character count is treated as not found.
			Return TestConstantsIni.getIniParameter("IxneLiaLogin", "Username")
		End Get
	End Property

	Public ReadOnly Property PasswordIxnelia As String
		Get
			Return TestConstantsIni.getIniParameter("IxneLiaLogin", "Password")
		End Get
	End Property

	Public ReadOnly Property UserNameNoPermission As String
		Get
			Return TestConstantsIni.getIniParameter("NoPermissionLogin", "Username")
		End Get
	End Property

	Public ReadOnly Property PasswordNoPermission As String
		Get
			Return TestConstantsIni.getIniParameter("NoPermissionLogin", "Password")
		End Get
	End Property

	Public ReadOnly Property UserNameManager As String
		Get
			Return TestConstantsIni.getIniParameter("ManagerLogin", "Username")
		End Get
	End Property

	Public ReadOnly Property PasswordManager As String
		Get
			Return TestConstantsIni.getIniParameter("ManagerLogin", "Password")
		End Get
	End Property

	''' <summary>
	''' A fixture that overrides this must call MyBase.TestFixtureSetUp, or Config, TestConstantsIni
	''' and both directory properties stay unset.
	''' </summary>
	<TestFixtureSetUp()> Overridable Sub TestFixtureSetUp()
		Config.setFilename(AppDomain.CurrentDomain.BaseDirectory + "TestData/" + System.Environment.MachineName + ".ini")

		Me.TestDataDirectory = FileUtil.ScrubFileName(AppDomain.CurrentDomain.BaseDirectory + "TestData")

		'Local, central and per machine ini file locations for ixnelia tests.
		TestConstantsIni.filePath = AppDomain.CurrentDomain.BaseDirectory + "TestData/TestConstants.ini"

		Me.TemporaryDirectory = FileUtil.ScrubFileName("/tmp/Tests")
		Directory.CreateDirectory(TemporaryDirectory)
	End Sub
End Class

<TestFixture()> Public Class IxneLiaTestTest
	Inherits IxneLiaTest

	<Test()> Public Sub GenerateTempFilename()

		' A missing credential comes back as Nothing, so Length throws and the test fails with an
		' error rather than a failed assertion.
		Assert.IsTrue(UserNameIxnelia.Length > 0)
		Assert.IsTrue(PasswordIxnelia.Length > 0)

		Assert.IsTrue(UserNameManager.Length > 0)
		Assert.IsTrue(PasswordManager.Length > 0)

	End Sub
End Class
