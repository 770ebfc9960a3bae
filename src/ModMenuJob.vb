''' <summary>
''' Reads MENU.ini from the G_MyPath folder into a key/value dictionary, then derives the menu slot
''' titles, the command lines and the remote settings from it. InitMenuJob must run first, because
''' DoInitDefault_MENUACTION only reads the dictionary it fills. A missing file leaves the
''' dictionary empty, so every value falls back to its default.
''' </summary>
Module ModMenuJob

    'メニューの表題とコマンドライン (1～10)
    Public G_MenuJobTitle(10) As String
    ''' <summary>
    ''' Indices run 0 to 10; slot 0 is never filled, and slots 1 to 10 match keys 01 to 10.
    ''' </summary>
    Public G_MenuJob(10) As String

    'リモートからの起動コマンドを許可するか 1:許可 0:不可
    Public G_REMACTION As Integer = 0

    Private Const C_IniFile = "MENU.ini"

    '設定ファイルの内容 (KEY=VALUE)
    Private Loc_Ini As New Dictionary(Of String, String)

    '*************************************************************************************
    '    処理名 : InitMenuJob
    '    機能   : 設定ファイル(MENU.ini)を読み、メニューの表題とコマンドを設定する
    '    備考   : キー TITLE01～TITLE10, JOB01～JOB10
    '*************************************************************************************
    Public Sub InitMenuJob()
        Dim intIdxCnt As Integer
        Dim intPos As Integer
        Dim strIniPath As String = Path.Combine(G_MyPath, C_IniFile)

        ' Clearing first drops keys that are missing from a re-read file instead of keeping their
        ' old values.
        Loc_Ini.Clear()
        If File.Exists(strIniPath) Then
            For Each strLine As String In File.ReadAllLines(strIniPath, Encoding.UTF8)
                intPos = strLine.IndexOf("=")
                ' The split is at the first "=", so "JOB01=a=b" gives "a=b". Lines with no "=" or
                ' an empty key are skipped, keys are case-sensitive, and a repeated key keeps its
                ' last value.
                If intPos > 0 Then Loc_Ini(strLine.Substring(0, intPos).Trim) = strLine.Substring(intPos + 1).Trim
            Next
        End If

        For intIdxCnt = 1 To 10
            ' "00" pads the number: 1 gives TITLE01 and 10 gives TITLE10.
            G_MenuJobTitle(intIdxCnt) = fncGetIni("TITLE" & intIdxCnt.ToString("00"), "")
            G_MenuJob(intIdxCnt) = fncGetIni("JOB" & intIdxCnt.ToString("00"), "")
        Next
    End Sub

    '*************************************************************************************
    '    処理名 : DoInitDefault_MENUACTION
    '    機能   : リモート動作の設定 (REMACTION, UDPPORT, BROADCAST)
    '    備考   : キーがなければデフォルト値
    '*************************************************************************************
    Public Sub DoInitDefault_MENUACTION()
        ' Val gives 0 for text that is not numeric, so "REMACTION=yes" leaves remote jobs off.
        G_REMACTION = Val(fncGetIni("REMACTION", "0"))
        KSD_UDPRecvPort = Val(fncGetIni("UDPPORT", "20000"))
        KSD_UDPBroadcastAdr = fncGetIni("BROADCAST", "255.255.255.255")
    End Sub

    Private Function fncGetIni(ByVal strKey As String, ByVal strDefault As String) As String
        Dim strValue As String = Nothing

        If Loc_Ini.TryGetValue(strKey, strValue) Then Return strValue
        Return strDefault
    End Function

End Module
