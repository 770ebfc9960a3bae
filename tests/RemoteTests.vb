''' <summary>
''' Exercises the UDP remote path on loopback: the broadcast sent for a remote job, the receiver's
''' duplicate filter and REMACTION gate, the magic-packet bytes, and the remote shutdown arguments.
''' </summary>
Public Class RemoteTests

    <Fact>
    Public Sub RemoteJobBroadcastsFiveDatagramsWithOneSeqNo()
        LoadIni("JOB02=touch job02.txt", "UDPPORT=47102", "BROADCAST=127.255.255.255")
        File.Delete("job02.txt")
        Dim epFrom As IPEndPoint = Nothing

        ' The listener binds before DoJobMenu so no datagram is missed; the timeout makes Receive
        ' throw instead of hanging.
        Using udpListen As New UdpClient(47102)
            udpListen.Client.ReceiveTimeout = 3000
            DoJobMenu(2, True, "MENU")
            Dim strRcv = Enumerable.Range(1, 5).Select(Function(i) Encoding.ASCII.GetString(udpListen.Receive(epFrom))).ToList()

            ' All five datagrams must be identical, meaning one sequence number for the whole
            ' burst.
            Assert.Single(strRcv.Distinct())
            ' Four-digit sequence number, #####, zero-padded slot number, #####.
            Assert.Matches("^\d{4}#####0002#####$", strRcv(0))
        End Using
        ' Sending a remote job must not run it locally.
        Assert.False(File.Exists("job02.txt"))
    End Sub

    <Fact>
    Public Sub ReceivedCommandRunsItsSlotOnceOnlyWhenAllowed()
        LoadIni("JOB03=sh count.sh 3", "JOB04=sh count.sh 4", "REMACTION=0", "UDPPORT=47103")
        File.WriteAllText("count.sh", "echo $1 >> count.txt")
        File.Delete("count.txt")

        KSPUDP_RecvAsync()
        Try
            ' Each string is sent five times; the two strings differ, so the first copy of each
            ' burst gets past the duplicate filter.
            SendFiveTimes("0001#####0003#####", "0002#####0004#####$$")
            Threading.Thread.Sleep(1000)
            Assert.False(File.Exists("count.txt"))

            ' Reloading changes G_REMACTION while the receiver keeps running on the same port.
            LoadIni("JOB03=sh count.sh 3", "JOB04=sh count.sh 4", "REMACTION=1", "UDPPORT=47103")
            ' The new sequence numbers make these texts differ from the earlier bursts.
            SendFiveTimes("0003#####0003#####", "0004#####0004#####$$")
            Assert.True(WaitFor(Function() File.Exists("count.txt") AndAlso File.ReadAllLines("count.txt").Length >= 2))
            Threading.Thread.Sleep(500)
            ' One line per slot proves each burst ran once; the lines are sorted because the two
            ' jobs may finish in either order.
            Assert.Equal({"3", "4"}, File.ReadAllLines("count.txt").OrderBy(Function(s) s))
        Finally
            ' Closing in Finally frees port 47103 even when an assertion fails.
            KSPUDP_Close()
        End Try
    End Sub

    Private Sub SendFiveTimes(ParamArray strCmds() As String)
        Using udpSend As New UdpClient()
            For Each strCmd In strCmds
                Dim bSend() As Byte = Encoding.ASCII.GetBytes(strCmd)
                For intCnt = 1 To 5
                    udpSend.Send(bSend, bSend.Length, "127.0.0.1", 47103)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub WakeOnLanSendsMagicPacketAndRefusesBadMac()
        Dim epFrom As IPEndPoint = Nothing
        Dim bMAC() As Byte = {&H0, &H26, &H18, &H4E, &H59, &H97}
        ' Six bytes of FF followed by the MAC repeated 16 times, 102 bytes in total.
        Dim bExpect = Enumerable.Repeat(CByte(&HFF), 6).Concat(Enumerable.Repeat(bMAC, 16).SelectMany(Function(b) b)).ToArray()

        Using udpListen As New UdpClient(New IPEndPoint(IPAddress.Loopback, 9))
            udpListen.Client.ReceiveTimeout = 3000
            ' A five-pair MAC fails the pattern, so a box is expected and nothing is sent; the
            ' single Receive below therefore gets the next call's packet.
            Assert.True(CloseMsgBoxIn(Sub() KSPWOLSendMagicPacket("127.0.0.1", "00-26-18-4E-59")))
            KSPWOLSendMagicPacket("127.0.0.1", "00:26:18:4e:59:97")

            Assert.Equal(bExpect, udpListen.Receive(epFrom))
        End Using
    End Sub

    <Fact>
    Public Sub RemoteShutdownReachesShutdownExeWithHost()
        LoadIni()
        File.Delete("shutdown-stub.log")

        KSPWOLShutdownPC("pc01")
        Assert.True(WaitFor(Function() File.Exists("shutdown-stub.log")))
        ' \\+ accepts one or more backslashes before the host name.
        Assert.Matches("^/s /f /t 0 /m \\+pc01$", File.ReadAllText("shutdown-stub.log").Trim)
    End Sub

End Class
