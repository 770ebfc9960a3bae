''' <summary>
''' Builds and sends a Wake-on-LAN magic packet over UDP, and shuts down another machine through
''' shutdown.exe by way of DoExecProc1. The MAC text is checked before any byte is parsed; an
''' invalid one shows a message box and nothing is sent.
''' </summary>
Module ModKSPWOL

    '*************************************************************************************
    '    処理名 : KSPWOLSendMagicPacket
    '    機能   : Wake-on-LAN のマジックパケットを送信する
    '    引数   : sHost 送信先 (UDP ポート9)  sMACAdr MACアドレス (xx-xx-xx-xx-xx-xx または xx:xx:...)
    '    備考   : FF×6 + MACアドレス×16 (102バイト)
    '*************************************************************************************
    Public Sub KSPWOLSendMagicPacket(ByVal sHost As String, ByVal sMACAdr As String)
        Dim bPacket(101) As Byte
        Dim intIdx As Integer

        ' Exactly six hex pairs with "-" or ":" between them (the two may be mixed), so the pairs
        ' always sit at offsets 0, 3, 6, 9, 12 and 15.
        If Not Regex.IsMatch(sMACAdr, "^([0-9A-Fa-f]{2}[-:]){5}[0-9A-Fa-f]{2}$") Then
            MsgBox("MACアドレスが正しくありません。" & vbCrLf & sMACAdr, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        For intIdx = 0 To 101
            If intIdx < 6 Then
                bPacket(intIdx) = &HFF
            Else
                ' (intIdx-6) Mod 6 cycles over the six pairs: intIdx 13 gives 7 Mod 6 = 1, which
                ' is Substring(3,2), the second pair. Sixteen repeats give 96 bytes, plus 6 bytes
                ' of FF makes 102.
                bPacket(intIdx) = Convert.ToByte(sMACAdr.Substring(((intIdx - 6) Mod 6) * 3, 2), 16)
            End If
        Next

        Using udpSend As New UdpClient()
            udpSend.EnableBroadcast = True
            ' Port 9; sHost may be a broadcast address because EnableBroadcast is set.
            udpSend.Send(bPacket, bPacket.Length, sHost, 9)
        End Using
    End Sub

    '*************************************************************************************
    '    処理名 : KSPWOLShutdownPC
    '    機能   : 指定ホストを強制シャットダウンする (shutdown.exe /m \\ホスト)
    '*************************************************************************************
    Public Sub KSPWOLShutdownPC(ByVal sHost As String)
        ' /m \\host targets the named machine; /f closes applications without asking and /t 0
        ' removes the delay.
        DoExecProc1(GC_ShutdownExe & " /s /f /t 0 /m \\" & sHost)
    End Sub

End Module
