''' <summary>
''' Shows a menu window of ten job buttons, plus shutdown, reboot, remote shutdown and wake-up
''' controls, all driven by shared global tables and KSP routines. On load it centres itself, runs
''' DoInit and the default menu actions, and switches the current directory. It then labels and
''' enables the buttons from G_MenuJobTitle and G_MenuJob, sets the title, logs the start and begins
''' asynchronous UDP receiving. Every job, shutdown and reboot click goes through DoJobMenu with a
''' job number, the chkRemote state and the window title. Closing the form closes the UDP socket and
''' logs the end, and Loc_FirstTime is set on load and cleared on the first activation.
''' </summary>
Public Class FrmMenu
    '#########################################################################
    Private Const C_Me = "MENU"                         'このプログラムのプログラム名を定義
    '-------------------------------------------------------------------------

    'Load後 初回Activateイベント判定用フラグ
    Private Loc_FirstTime As Integer

    '*************************************************************************************
    '    処理名 : DoInitScreen
    '    機能   : 画面の初期設定する
    '    備考   :
    '*************************************************************************************
    Private Sub DoInitScreen()
        ' Called from FrmMenu_Load only after DoInit and DoInitDefault_MENUACTION, so whatever
        ' those leave in the global menu tables is in place before the buttons are labeled and
        ' enabled.
        Call DoDispScreen() '画面表示上のメニュー情報を設定
        Call DoDispTitle()  'タイトルを表示
    End Sub

    '*************************************************************************************
    '    処理名 : DoDispScreen
    '    機能   : メニュー画面表示
    '    備考   :
    '*************************************************************************************
    Private Sub DoDispScreen()
        ' Runs from 1 to 10 to match the button numbering and the cases in
        ' DoEnableDisableMenuButton; slot 0 of the global tables is never read here.
        Dim intIdxCnt As Integer

        '画面上のメニューの初期設定
        btnMenuJob01.Text = G_MenuJobTitle(1)   'メニュー表題表示
        ' The tables are read by index up to 10, so they must have at least 11 elements or these
        ' lines throw IndexOutOfRangeException.
        btnMenuJob02.Text = G_MenuJobTitle(2)   'メニュー表題表示
        btnMenuJob03.Text = G_MenuJobTitle(3)   'メニュー表題表示
        btnMenuJob04.Text = G_MenuJobTitle(4)   'メニュー表題表示
        btnMenuJob05.Text = G_MenuJobTitle(5)   'メニュー表題表示
        btnMenuJob06.Text = G_MenuJobTitle(6)   'メニュー表題表示
        btnMenuJob07.Text = G_MenuJobTitle(7)   'メニュー表題表示
        btnMenuJob08.Text = G_MenuJobTitle(8)   'メニュー表題表示
        btnMenuJob09.Text = G_MenuJobTitle(9)   'メニュー表題表示
        btnMenuJob10.Text = G_MenuJobTitle(10)   'メニュー表題表示
        ' ｺﾏﾝﾄﾞﾎﾞﾀﾝｵﾌﾞｼﾞｪｸﾄにメニュー時情報の設定をする
        '表題がなくコマンドがないメニューは表示しない

        For intIdxCnt = 1 To 10
            '①表題がないもの　②コマンドもないものの場合
            If G_MenuJobTitle(intIdxCnt).Length > 0 And
                G_MenuJob(intIdxCnt).Length > 5 Then
                ' Both tests are always evaluated because And does not short-circuit, so each
                ' entry must be a non-Nothing string before .Length is read. A title "Backup" with
                ' an 8-character command enables the button, while an empty title or a command of
                ' 5 characters or fewer disables it.
                Call DoEnableDisableMenuButton(intIdxCnt, True)
            Else
                ' The button is disabled explicitly rather than left as it was, so running
                ' DoDispScreen again after the tables change gives each button a state that
                ' matches its entry.
                Call DoEnableDisableMenuButton(intIdxCnt, False)
            End If
        Next intIdxCnt
    End Sub

    '*************************************************************************************
    '    処理名 : DoDispTitle
    '    機能   : タイトルを表示
    '    備考   :
    '*************************************************************************************
    Private Sub DoDispTitle()
        ' Me.Text is rebuilt from the start on every call, so calling this again from
        ' chkRemote_CheckedChanged does not append the port a second time. The result has the form
        ' "MENU Ver.<GC_VerNo> (UDP-Port:<port>)".
        Me.Text = C_Me & " Ver." & GC_VerNo
        Me.Text = Me.Text & " (UDP-Port:" & KSD_UDPRecvPort.ToString & ")"
    End Sub

    ' コマンド名：btnMenuJob01　初期表示名：btnMenuJob01
    '*************************************************************************************
    '    処理名 : btnMenuJob01_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob01_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob01.Click
        ' chkRemote.Checked is read at click time, so the current checkbox state is passed along.
        ' The window title goes in as the third argument, and only the job number differs between
        ' the ten handlers.
        Call DoJobMenu(1, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob02　初期表示名：btnMenuJob02
    '*************************************************************************************
    '    処理名 : btnMenuJob02_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob02_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob02.Click
        Call DoJobMenu(2, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob03　初期表示名：btnMenuJob03
    '*************************************************************************************
    '    処理名 : btnMenuJob03_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob03_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob03.Click
        Call DoJobMenu(3, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob04　初期表示名：btnMenuJob04
    '*************************************************************************************
    '    処理名 : btnMenuJob04_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob04_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob04.Click
        Call DoJobMenu(4, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob05　初期表示名：btnMenuJob05
    '*************************************************************************************
    '    処理名 : btnMenuJob05_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob05_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob05.Click
        ' Job number 5 is the same index that DoDispScreen used to label and enable this button.
        Call DoJobMenu(5, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob06　初期表示名：btnMenuJob06
    '*************************************************************************************
    '    処理名 : btnMenuJob06_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob06_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob06.Click
        Call DoJobMenu(6, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob07　初期表示名：btnMenuJob07
    '*************************************************************************************
    '    処理名 : btnMenuJob07_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob07_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob07.Click
        Call DoJobMenu(7, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob08　初期表示名：btnMenuJob08
    '*************************************************************************************
    '    処理名 : btnMenuJob08_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob08_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob08.Click
        Call DoJobMenu(8, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob09　初期表示名：btnMenuJob09
    '*************************************************************************************
    '    処理名 : btnMenuJob09_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob09_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob09.Click
        Call DoJobMenu(9, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnMenuJob10　初期表示名：btnMenuJob10
    '*************************************************************************************
    '    処理名 : btnMenuJob10_Click
    '    機能   : 指定されたメニューモードでのメニュー処理を行う
    '    備考   :
    '*************************************************************************************
    Private Sub btnMenuJob10_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuJob10.Click
        ' Index 10 is the last slot checked in DoDispScreen.
        Call DoJobMenu(10, chkRemote.Checked, Me.Text)
        Return
    End Sub

    ' コマンド名：btnShutdown　初期表示名：btnShutdown
    '*************************************************************************************
    '    処理名 : btnShutdown_Click
    '    機能   : 指定されたコマンドに設定されたファイルを実行する
    '    備考   :
    '*************************************************************************************
    Private Sub btnShutdown_Click(sender As System.Object, e As System.EventArgs) Handles btnShutdown.Click
        btnShutdown.Enabled = False
        ' Passes the constant GC_CMD_Shutdown instead of a menu index from 1 to 10, so this action
        ' does not depend on the menu tables.
        Call DoJobMenu(GC_CMD_Shutdown, chkRemote.Checked, Me.Text)
        btnShutdown.Enabled = True
        Return
    End Sub

    ' コマンド名：btnReboot　初期表示名：btnReboot
    '*************************************************************************************
    '    処理名 : btnReboot_Click
    '    機能   : 指定されたコマンドに設定されたファイルを実行する
    '    備考   :
    '*************************************************************************************
    Private Sub btnReboot_Click(sender As System.Object, e As System.EventArgs) Handles btnReboot.Click
        btnReboot.Enabled = False
        ' Works like btnShutdown_Click but passes GC_CMD_Reboot.
        Call DoJobMenu(GC_CMD_Reboot, chkRemote.Checked, Me.Text)
        btnReboot.Enabled = True
        Return
    End Sub

    ' コマンド名：btnReturn　初期表示名：btnReturn
    '*************************************************************************************
    '    処理名 : btnReturn_Click
    '    機能   :終了処理
    '    備考   :
    '*************************************************************************************
    Private Sub btnReturn_Click(sender As System.Object, e As System.EventArgs) Handles btnReturn.Click
        ' Closing raises FormClosed, which is where the UDP socket is closed and the end is
        ' logged.
        Me.Close()
    End Sub

    ' コマンド名：btnRemoteShutDown　初期表示名：btnRemoteShutDown
    '*************************************************************************************
    '    処理名 : btnRemoteShutDown_Click
    '    機能   :指定ホストのシャットダウン
    '    備考   :
    '*************************************************************************************
    Private Sub btnRemoteShutDown_Click(sender As System.Object, e As System.EventArgs) Handles btnRemoteShutDown.Click
        Dim HostName As String

        '-------------------------------------------------------
        HostName = txtHostName.Text.Trim
        ' Because the text is trimmed, a value of only spaces counts as empty; a message box is
        ' shown and focus goes back to the host box.
        If HostName = "" Then
            MsgBox("ホストネームを指定してください。", MsgBoxStyle.OkOnly, Me.Text)
            txtHostName.Focus()
            Exit Sub
        End If

        ' KSPWOLShutdownPC is called only when the user answers Yes; answering No does nothing.
        If MsgBox("[" & HostName & "]をシャットダウンしますか。", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
            KSPWOLShutdownPC(HostName)
        End If
        '-------------------------------------------------------
    End Sub

    ' コマンド名：btnWakeUp　初期表示名：btnWakeUp
    '*************************************************************************************
    '    処理名 : btnWakeUp_Click
    '    機能   :指定ホストの起動 (Wakeup On LAN)
    '    備考   :
    '*************************************************************************************
    Private Sub btnWakeUp_Click(sender As System.Object, e As System.EventArgs) Handles btnWakeUp.Click
        Dim HostAdr As String
        Dim MACAdr As String

        '-------------------------------------------------------
        HostAdr = txtHostName.Text.Trim
        MACAdr = txtMACAdr.Text.Trim
        ' txtHostName serves here as the IP address field. The address is checked before the MAC,
        ' so when both are empty only the first message appears and focus goes to the host box.
        If HostAdr = "" Then
            MsgBox("IPアドレスを指定してください。", MsgBoxStyle.OkOnly, Me.Text)
            txtHostName.Focus()
            Exit Sub
        End If
        If MACAdr = "" Then
            MsgBox("MACアドレスを指定してください。", MsgBoxStyle.OkOnly, Me.Text)
            txtMACAdr.Focus()
            Exit Sub
        End If

        If MsgBox("[" & HostAdr & "]を起動しますか。(Wakeup On LAN)", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
            ' Both trimmed strings are passed on as typed, and this handler does not check their
            ' format.
            KSPWOLSendMagicPacket(HostAdr, MACAdr)
        End If
        '-------------------------------------------------------
    End Sub

    '*************************************************************************************
    '    処理名 : chkRemote_CheckedChanged
    '    機能   : リモートモードチェック変更
    '    備考   :
    '*************************************************************************************
    Private Sub chkRemote_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkRemote.CheckedChanged
        ' 画面表示内容更新
        Call DoDispTitle()
    End Sub

    '*************************************************************************************
    '    処理名 : FrmMenu_Activated
    '    機能   : MENU表示 Windowsが操作対象になった時（フォーカスを得た時）に発生します。
    '    備考   :
    '*************************************************************************************
    Private Sub FrmMenu_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        'Load後 初回Activateイベント時のみ実行
        If Loc_FirstTime = 0 Then Exit Sub
        ' Load sets the flag to 1 and the first Activated clears it, so later activations leave at
        ' the early Exit Sub.
        Loc_FirstTime = 0
    End Sub

    '*************************************************************************************
    '    処理名 : FrmMenu_FormClosed
    '    機能   : MENUを閉じた時
    '    備考   : CloseFormでクローズ後に発生します。
    '*************************************************************************************
    Private Sub FrmMenu_FormClosed(sender As Object,
                                   e As FormClosedEventArgs) Handles Me.FormClosed
        ' The socket opened by KSPUDP_RecvAsync in FrmMenu_Load is closed before the final log
        ' line is written.
        Call KSPUDP_Close() ' 非同期ソケット制御  終了

        ' ログファイル出力
        Call KSPLogging(C_Me & "End...")
    End Sub

    '*************************************************************************************
    '    処理名 : FrmMenu_Load
    '    機能   : MENU画面 Load処理
    '    備考   :
    '*************************************************************************************
    Private Sub FrmMenu_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Set first, before any other Load work, so the first Activated event after loading finds
        ' the flag still at 1.
        Loc_FirstTime = 1

        Call KSPCenterForm(Me) ' フォームの中央化

        ' メニュー自身の初期化（モジュールのDoInit()を実行
        Call DoInit(C_Me)

        ' ファイルコマンドデフォルト設定
        Call DoInitDefault_MENUACTION() ' デフォルト設定

        ' Run after DoInit and the default actions but before the screen is built and UDP starts,
        ' so any relative path used after this point resolves against the application directory.
        Call KSPSetCurrentDirToMyAppDir()

        '画面へのメニュー表示
        Call DoInitScreen()

        ' ログファイル出力
        Call KSPLogging(C_Me & "Start...")

        '非同期ソケット制御  開始
        Call KSPUDP_RecvAsync() ' UDP 非同期のｿｹｯﾄを作成し ローカルポート入力待ち状態に。

    End Sub
#Region " End "
    '*************************************************************************************
    '    処理名 : DoEnableDisableMenuButton
    '    機能   : 該当するメニューボタンを使用可否
    '    引数   : intJobNo 対象の指定コード番号
    '             bEnableDisable 使用可否 True:使用可能 False:使用不可
    '    備考   :
    '*************************************************************************************
    Private Sub DoEnableDisableMenuButton(intJobNo As Integer,
                                          bEnableDisable As Boolean)

        ' A job number outside 1 to 10 matches no case and changes no button.
        Select Case intJobNo
            Case 1
                btnMenuJob01.Enabled = bEnableDisable
            Case 2
                btnMenuJob02.Enabled = bEnableDisable
            Case 3
                btnMenuJob03.Enabled = bEnableDisable
            Case 4
                btnMenuJob04.Enabled = bEnableDisable
            Case 5
                btnMenuJob05.Enabled = bEnableDisable
            Case 6
                btnMenuJob06.Enabled = bEnableDisable
            Case 7
                btnMenuJob07.Enabled = bEnableDisable
            Case 8
                btnMenuJob08.Enabled = bEnableDisable
            Case 9
                btnMenuJob09.Enabled = bEnableDisable
            Case 10
                btnMenuJob10.Enabled = bEnableDisable
        End Select

    End Sub
#End Region ' End



End Class
