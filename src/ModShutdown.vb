''' <summary>
''' Forces this machine to shut down or restart at once by passing shutdown.exe switches to
''' DoExecProc1.
''' </summary>
Module ModShutdown

    'Windows のシャットダウンコマンド
    Public Const GC_ShutdownExe = "shutdown.exe"

    '*************************************************************************************
    '    処理名 : DoShutdownForce
    '    機能   : このPCを強制シャットダウンする
    '*************************************************************************************
    Public Sub DoShutdownForce()
        ' /s powers off and /r restarts; /f closes applications without asking and /t 0 removes
        ' the delay. The tests expect exactly these argument strings.
        DoExecProc1(GC_ShutdownExe & " /s /f /t 0")
    End Sub

    '*************************************************************************************
    '    処理名 : DoRebootForce
    '    機能   : このPCを強制再起動する
    '*************************************************************************************
    Public Sub DoRebootForce()
        DoExecProc1(GC_ShutdownExe & " /r /f /t 0")
    End Sub

End Module
