Imports NUnit.Framework

<TestFixture()> _
Public Class UpdateAgentUtilTest

    Private applicationListFile As Byte()
    Private touchTypeVersionFile As Byte()
    Private slingShotVersionFile As Byte()


    <Test()> _
    Public Sub UpdateUpdateAgentFromApp()
        UpdateAgentUtil.updateUpdateAgentFromApp()
    End Sub

    <Test()> _
    Public Sub testIsPatchNeeded()
        Dim installedVersion As String = "0.0.0"
        Dim patchversion As String = "0.0.1"
        Assert.IsTrue(UpdateAgentUtil.isPatchNeeded(installedVersion, patchversion))
        patchversion = "0.0.0"
        installedVersion = "0.1.0"
        ' From here the arguments are swapped: the first argument, held in patchversion, is the
        ' installed version and the second the newer one.
        Assert.IsTrue(UpdateAgentUtil.isPatchNeeded(patchversion, installedVersion))
        patchversion = "0.0.0"
        installedVersion = "0.1.1"
        Assert.IsTrue(UpdateAgentUtil.isPatchNeeded(patchversion, installedVersion))
        patchversion = "0.0.0"
        installedVersion = "1.0.0"
        ' Majors 0 and 1 differ, so no patch is needed even though 1.0.0 is higher.
        Assert.IsFalse(UpdateAgentUtil.isPatchNeeded(patchversion, installedVersion))
    End Sub

    <Test()> _
    Public Sub testCalculateLong()
        Dim bittybye, littlebye As Object
        littlebye = "0.0.0"
        bittybye = "0.0.1"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(littlebye) < UpdateAgentUtil.calculateLong(bittybye))
        bittybye = "1.0.0"
        littlebye = "1.0.1"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.0.0"
        littlebye = "1.1.0"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.0.0"
        littlebye = "1.1.1"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.0.0"
        littlebye = "2.0.0"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.1.1"
        littlebye = "2.2.2"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.0.101"
        littlebye = "1.0.102"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.0.501"
        littlebye = "1.0.502"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.0.1000"
        ' The third part is not scaled, so 1.0.1000 gives 1,000,001,000 and 1.0.1001 one more.
        littlebye = "1.0.1001"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        bittybye = "1.1.1000"
        littlebye = "1.1.1001"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(bittybye) < UpdateAgentUtil.calculateLong(littlebye))
        ' Low word 410065408 plus 2 times 2^32 makes 9,000,000,000, the value of 9.0.0 at a
        ' billion per major unit.
        Dim checkLong As New Decimal(410065408, 2, 0, False, 0)
        bittybye = "9.0.0"
        Assert.AreEqual(checkLong, UpdateAgentUtil.calculateLong(bittybye))

    End Sub


    <SetUp()> _
    Public Sub setUp()
        Dim ue As New System.Text.UnicodeEncoding
        applicationListFile = ue.GetBytes("TouchType" & vbNewLine & "SlingShot" & vbNewLine)
        touchTypeVersionFile = ue.GetBytes("1.2.0" & vbNewLine & "1.2.20" & vbNewLine)
        slingShotVersionFile = ue.GetBytes("1.2.0" & vbNewLine & "1.2.1" & vbNewLine)
    End Sub


End Class
