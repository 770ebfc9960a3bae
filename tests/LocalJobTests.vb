''' <summary>
''' Runs job slots locally through DoJobMenu and checks their effects on disk, the error path for a
''' command that cannot start, and the shutdown.exe arguments.
''' </summary>
Public Class LocalJobTests

    <Fact>
    Public Sub JobSlotsRunTheirCommandLines()
        ' Three forms of command: a bare program, a quoted path, and "sh x", which has only four
        ' characters.
        LoadIni("JOB01=touch job01.txt", "JOB02=""/usr/bin/touch"" job02.txt", "JOB03=sh x")
        File.WriteAllText("x", "touch job03.txt")
        For Each strFile In {"job01.txt", "job02.txt", "job03.txt"}
            File.Delete(strFile)
        Next

        DoJobMenu(3, False, "MENU")
        DoJobMenu(1, False, "MENU")
        DoJobMenu(2, False, "MENU")

        Assert.True(WaitFor(Function() File.Exists("job01.txt") AndAlso File.Exists("job02.txt")))
        ' The wait covered only job01 and job02; this pause gives a job03 process time to appear
        ' before its absence is asserted.
        Threading.Thread.Sleep(300)
        Assert.False(File.Exists("job03.txt"))   '5文字未満のコマンドは実行しない
    End Sub

    <Fact>
    Public Sub CommandThatCannotStartIsLoggedAndTold()
        LoadIni("JOB01=no-such-command-menu arg")

        ' True only if a message box appeared; MENU.log resolves through the current directory
        ' that LoadIni set.
        Assert.True(CloseMsgBoxIn(Sub() DoJobMenu(1, False, "MENU")))
        Assert.Contains("no-such-command-menu", File.ReadAllText("MENU.log"))
    End Sub

    <Fact>
    Public Sub ShutdownAndRebootReachShutdownExe()
        LoadIni()
        ' Each call is expected to add its argument string as one line of shutdown-stub.log.
        File.Delete("shutdown-stub.log")

        ModShutdown.DoShutdownForce()
        Assert.True(WaitFor(Function() File.Exists("shutdown-stub.log")))
        ModShutdown.DoRebootForce()
        Assert.True(WaitFor(Function() File.ReadAllLines("shutdown-stub.log").Length = 2))
        Assert.Equal({"/s /f /t 0", "/r /f /t 0"}, File.ReadAllLines("shutdown-stub.log"))
    End Sub

End Class
