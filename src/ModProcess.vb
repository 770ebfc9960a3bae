''' <summary>
''' Splits a command line into a program and its arguments and starts it without waiting. Any
''' failure is logged and shown in a message box instead of being thrown to the caller.
''' </summary>
Module ModProcess

    '*************************************************************************************
    '    処理名 : DoExecProc1
    '    機能   : コマンドラインを起動する (終了は待たない)
    '    備考   : 先頭の語、または"で囲まれたパス(空白を含む)がプログラム、残りが引数
    '*************************************************************************************
    Public Sub DoExecProc1(ByVal strCmdLine As String)
        Dim psiCmd As New ProcessStartInfo
        Dim intPos As Integer

        Try
            strCmdLine = strCmdLine.Trim
            ' Quoted form: "/usr/bin/touch" job02.txt gives FileName /usr/bin/touch and Arguments
            ' job02.txt. With no closing quote, IndexOf returns -1, Substring throws, and the
            ' Catch handles it.
            If strCmdLine.StartsWith(C_DBLQuot) Then
                intPos = strCmdLine.IndexOf(C_DBLQuot, 1)
                psiCmd.FileName = strCmdLine.Substring(1, intPos - 1)
                psiCmd.Arguments = strCmdLine.Substring(intPos + 1).Trim
            Else
                ' The appended space guarantees a match, so a single word such as "notepad" gets
                ' empty Arguments.
                intPos = (strCmdLine & " ").IndexOf(" ")
                psiCmd.FileName = strCmdLine.Substring(0, intPos)
                psiCmd.Arguments = strCmdLine.Substring(intPos).Trim
            End If
            ' Without the shell the file is started directly, so FileName must be an executable,
            ' not a document.
            psiCmd.UseShellExecute = False
            Process.Start(psiCmd)
        Catch ex As Exception
            KSPLogging("DoExecProc1 Error: " & strCmdLine & " : " & ex.Message)
            MsgBox("コマンドを起動できません。" & vbCrLf & strCmdLine & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Module
