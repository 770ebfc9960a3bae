''' <summary>
''' Broadcasts ASCII command strings to one port and listens on that same port, passing each new
''' datagram to both remote-job handlers. KSD_UDPRecvPort and KSD_UDPBroadcastAdr must be set, for
''' example by DoInitDefault_MENUACTION, before sending or receiving. Reception chains itself: each
''' callback re-arms BeginReceive until KSPUDP_Close disposes the client. Loc_UDPLastRecv drops a
''' datagram identical to the previous one, because senders repeat each command. KSPMakeUDPSeqNo
''' makes successive commands differ in text.
''' </summary>
Module ModKSPUDP

    'UDP 受信ポート (送信先ポートも同じ)
    Public KSD_UDPRecvPort As Integer
    'リモートコマンドのブロードキャストアドレス
    Public KSD_UDPBroadcastAdr As String

    Private Loc_UDPSeqNo As Integer = 0
    Private Loc_UDPRecv As UdpClient
    '直前に受信したデータ (同じコマンドは5回届く)
    Private Loc_UDPLastRecv As String = ""

    '*************************************************************************************
    '    処理名 : KSPMakeUDPSeqNo
    '    機能   : 次の送信シーケンス番号 (1～9999 を繰り返す)
    '*************************************************************************************
    Public Function KSPMakeUDPSeqNo() As Integer
        ' Mod binds tighter than +, so this is (n Mod 9999)+1: 0→1, 9998→9999, 9999→1. Zero is
        ' never returned.
        Loc_UDPSeqNo = Loc_UDPSeqNo Mod 9999 + 1
        Return Loc_UDPSeqNo
    End Function

    '*************************************************************************************
    '    処理名 : KSPUDP_SendBroadcast
    '    機能   : 文字列をブロードキャストアドレスの受信ポートへ送信する (ASCII)
    '*************************************************************************************
    Public Sub KSPUDP_SendBroadcast(ByVal sSend As String)
        Dim bSend() As Byte = Encoding.ASCII.GetBytes(sSend)

        ' A new client is used for each send and disposed at once; EnableBroadcast is required to
        ' send to a broadcast address.
        Using udpSend As New UdpClient()
            udpSend.EnableBroadcast = True
            udpSend.Send(bSend, bSend.Length, KSD_UDPBroadcastAdr, KSD_UDPRecvPort)
        End Using
    End Sub

    '*************************************************************************************
    '    処理名 : KSPUDP_RecvAsync
    '    機能   : 受信ポートで非同期に受信を開始する
    '    備考   : 受信データは DoJobMenu_ByRemoteUDP, DoJobMenu_ByRemoteUDP2 へ渡す
    '*************************************************************************************
    Public Sub KSPUDP_RecvAsync()
        ' Binds every local interface on the port; a second call without KSPUDP_Close would find
        ' the port already bound.
        Loc_UDPRecv = New UdpClient(New IPEndPoint(IPAddress.Any, KSD_UDPRecvPort))
        Loc_UDPRecv.BeginReceive(AddressOf KSPUDP_RecvCallback, Loc_UDPRecv)
    End Sub

    Private Sub KSPUDP_RecvCallback(ByVal ar As IAsyncResult)
        ' AsyncState is the client passed to BeginReceive, so the chain keeps that instance even
        ' after Loc_UDPRecv is set to Nothing.
        Dim udpRecv As UdpClient = ar.AsyncState
        Dim epRemote As IPEndPoint = Nothing
        Dim sRcvUDP As String

        Try
            sRcvUDP = Encoding.ASCII.GetString(udpRecv.EndReceive(ar, epRemote))
        Catch ex As ObjectDisposedException
            ' Returning without re-arming ends the receive chain; a socket error ends it the same
            ' way until KSPUDP_RecvAsync runs again.
            Exit Sub    'KSPUDP_Close 済み
        Catch ex As SocketException
            Exit Sub
        End Try

        ' Only consecutive duplicates are dropped: five copies of one command run the handlers
        ' once, and the same text sent later with nothing in between is dropped as well.
        If sRcvUDP <> Loc_UDPLastRecv Then
            Loc_UDPLastRecv = sRcvUDP
            ' Both handlers get every new string, and they run on the callback's thread, not the
            ' UI thread.
            DoJobMenu_ByRemoteUDP(sRcvUDP)
            DoJobMenu_ByRemoteUDP2(sRcvUDP)
        End If
        ' Re-arming only after the handlers return keeps datagram handling one at a time.
        udpRecv.BeginReceive(AddressOf KSPUDP_RecvCallback, udpRecv)
    End Sub

    '*************************************************************************************
    '    処理名 : KSPUDP_Close
    '    機能   : 受信を終了する
    '*************************************************************************************
    Public Sub KSPUDP_Close()
        ' Closing disposes the socket, so the pending callback leaves through the
        ' ObjectDisposedException branch.
        If Loc_UDPRecv IsNot Nothing Then Loc_UDPRecv.Close()
        Loc_UDPRecv = Nothing
    End Sub

End Module
