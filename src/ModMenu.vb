Module ModMenu

    Public G_MyPath As String
    Public G_Debug As Integer = 0

    Public G_MaxLine_Listbox As Integer = GC_MAXLINE_LISTBOX
    Public G_WinMaximizeFlag As Integer = 0

    Public Const GC_MAXLINE_LISTBOX = 1000
    Public Const GC_CMD_Reboot = 98
    Public Const GC_CMD_Shutdown = 99

    Public Const GC_SHUTDOWN = "SHUTDOWN"
    Public Const GC_REBOOT = "REBOOT"

    Public Const C_DBLQuot = """"

    Private Const C_REMOTE_TITLE = "リモートジョブメニュー"

    Public Sub DoInit(ByVal strLogName As String)
        G_MyPath = KSPMyAppDir()
        KSPLoggingInit_WithMainName(strLogName)
        InitMenuJob()
    End Sub

    Public Sub DoUDPSendCmdBroadcast(ByVal intCmdNo As Integer)

        Dim k2 As Integer
        Dim kCnt As Integer
        Dim intSeqNoCMD As Integer
        Dim sSend As String

        If intCmdNo > ModMenu.GC_CMD_Shutdown Then Exit Sub

        '5回送る。
        intSeqNoCMD = KSPMakeUDPSeqNo()
        sSend = intSeqNoCMD.ToString("0000") & "#####" & intCmdNo.ToString("0000") & "#####"
        kCnt = 5
        If G_Debug > 0 Then kCnt = 1

        For k2 = 1 To kCnt
            KSPUDP_SendBroadcast(sSend)
        Next

    End Sub

    Public Sub DoJobMenu_ByRemoteUDP(ByVal sRcvUDP As String)
        Dim intCmdNo As Integer

        'リモートからの起動コマンドを許可するか？
        If G_REMACTION = 0 Then Exit Sub

        'Check
        If sRcvUDP.Length <> 18 Then Exit Sub
        If (sRcvUDP.Substring(4, 5) <> "#####") Or _
            (sRcvUDP.Substring(13, 5) <> "#####") Then

            Exit Sub
        End If

        intCmdNo = Val(sRcvUDP.Substring(9, 4))

        If intCmdNo < 1 Then Exit Sub

        DoJobMenu(intCmdNo, False, C_REMOTE_TITLE)
    End Sub

    Public Sub DoJobMenu_ByRemoteUDP2(ByVal sRcvUDP As String)
        Dim intCmdNo As Integer

        'リモートからの起動コマンドを許可するか？
        If G_REMACTION = 0 Then Exit Sub

        'Check
        If sRcvUDP.Length <> 20 Then Exit Sub
        If (sRcvUDP.Substring(4, 5) <> "#####") Or _
            (sRcvUDP.Substring(13, 7) <> "#####$$") Then

            Exit Sub
        End If

        intCmdNo = Val(sRcvUDP.Substring(9, 4))

        If intCmdNo < 1 Then Exit Sub

        DoJobMenu(intCmdNo, False, C_REMOTE_TITLE)
    End Sub

    Public Sub DoJobMenu(ByVal intJobNo As Integer, _
                         ByVal bRemote As Boolean, _
                         ByVal sTitle As String)

        Dim strCmdLine As String

        If (intJobNo = ModMenu.GC_CMD_Shutdown) Then
            If (bRemote) Then
                If MsgBox("リモートPCをシャットダウンしますか。", MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.Yes Then
                    DoUDPSendCmdBroadcast(ModMenu.GC_CMD_Shutdown)
                End If
            Else

                If sTitle = C_REMOTE_TITLE Then
                    'ローカルからの操作ではない = リモートから
                    'メッセージは出さない。
                    ModShutdown.DoShutdownForce()
                    End
                End If
                If MsgBox("シャットダウンしますか。", MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.Yes Then
                    ModShutdown.DoShutdownForce()
                    End
                End If
            End If
            Exit Sub
        Else
            If (intJobNo = ModMenu.GC_CMD_Reboot) Then
                If (bRemote) Then
                    If MsgBox("リモートPCを再起動しますか。", MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.Yes Then
                        DoUDPSendCmdBroadcast(ModMenu.GC_CMD_Reboot)
                    End If
                Else

                    If sTitle = C_REMOTE_TITLE Then
                        'ローカルからの操作ではない = リモートから
                        'メッセージは出さない。
                        ModShutdown.DoRebootForce()
                        End
                    End If

                    If MsgBox("再起動しますか。", MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.Yes Then
                        ModShutdown.DoRebootForce()
                        End
                    End If
                End If
                Exit Sub
            End If
        End If


        If (intJobNo < 1) Or (intJobNo > 10) Then
            Exit Sub
        End If

        If (bRemote) Then
            '1～10まで
            DoUDPSendCmdBroadcast(intJobNo)
        Else
            strCmdLine = ModMenuJob.G_MenuJob(intJobNo)
            If strCmdLine.Length < 5 Then Exit Sub
            ModProcess.DoExecProc1(strCmdLine)
        End If

    End Sub

    Public Function fncConvStrToDate(ByVal DateString As String) As DateTime
        Dim DateFormat As String
        Dim LocalDate As DateTime
        LocalDate = New DateTime

        DateFormat = "yyyyMMddHHmm"

        '文字列をDateTimeに変換する（ローカルタイム）
        Try
            LocalDate = DateTime.ParseExact(DateString, DateFormat, Nothing)
        Catch ex As Exception

        End Try

        Return LocalDate

    End Function
    
End Module

Module ModVersion
    Public Const GC_VerNo = "1.0.0"
End Module
