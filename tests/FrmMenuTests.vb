''' <summary>
''' Checks that FrmMenu takes its button texts, enabled states and caption from MENU.ini and logs
''' its start and end, and that defaults apply when the file is missing.
''' </summary>
Public Class FrmMenuTests

    <Fact>
    Public Sub MenuShowsSlotsFromIniAndLogsStartAndEnd()
        ' Deleting the log first makes its first and last lines belong to this form's lifetime.
        File.Delete(Path.Combine(KSPMyAppDir(), "MENU.log"))
        ' JOB02 has five characters and JOB03 has no title; the assertions fix how each case shows
        ' up.
        WriteIni("TITLE01=テスト1", "JOB01=touch job01.txt", "TITLE02=短い", "JOB02=12345",
                 "JOB03=touch job03.txt", "UDPPORT=47101")
        Dim frmTest As New FrmMenu

        frmTest.Show()
        Application.DoEvents()
        Assert.Equal("テスト1", frmTest.btnMenuJob01.Text)
        Assert.True(frmTest.btnMenuJob01.Enabled)
        Assert.Equal("短い", frmTest.btnMenuJob02.Text)
        Assert.False(frmTest.btnMenuJob02.Enabled)
        Assert.Equal("", frmTest.btnMenuJob03.Text)
        Assert.False(frmTest.btnMenuJob03.Enabled)
        Assert.Equal("", frmTest.btnMenuJob10.Text)
        Assert.False(frmTest.btnMenuJob10.Enabled)
        ' The caption is expected to carry the port taken from UDPPORT.
        Assert.Equal("MENU Ver.1.0.0 (UDP-Port:47101)", frmTest.Text)
        frmTest.Close()

        Dim strLog() As String = File.ReadAllLines(Path.Combine(KSPMyAppDir(), "MENU.log"))
        Assert.EndsWith("MENUStart...", strLog.First())
        Assert.EndsWith("MENUEnd...", strLog.Last())
    End Sub

    <Fact>
    Public Sub MissingIniLeavesSlotsEmptyAndDefaults()
        File.Delete(Path.Combine(KSPMyAppDir(), "MENU.ini"))
        ' Setting a non-zero value first proves that the defaults write 0 back.
        G_REMACTION = 1
        DoInit("MENU")
        DoInitDefault_MENUACTION()

        Assert.Equal("", G_MenuJobTitle(1))
        Assert.Equal("", G_MenuJob(10))
        Assert.Equal(0, G_REMACTION)
        Assert.Equal("255.255.255.255", KSD_UDPBroadcastAdr)
    End Sub

End Class
