''' <summary>
''' Resolves the folder of the running executable and uses it for the working directory and the log
''' file path, and also centres forms on screen. KSPLoggingInit_WithMainName must run before
''' KSPLogging, because KSPLogging appends to the path it stores in Loc_LogFile. Each log line is
''' appended with a timestamp, so the file grows across runs.
''' </summary>
Module ModKSPCommon

    'ログファイルのフルパス
    Private Loc_LogFile As String

    '*************************************************************************************
    '    処理名 : KSPMyAppDir
    '    機能   : 実行ファイル(MENU.exe)のあるフォルダを返す
    '    備考   :
    '*************************************************************************************
    Public Function KSPMyAppDir() As String
        ' TrimEnd removes any trailing separator, so "C:\App\" becomes "C:\App"; callers use
        ' Path.Combine, which puts one separator back.
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
    End Function

    '*************************************************************************************
    '    処理名 : KSPSetCurrentDirToMyAppDir
    '    機能   : カレントディレクトリを実行ファイルのフォルダにする
    '    備考   :
    '*************************************************************************************
    Public Sub KSPSetCurrentDirToMyAppDir()
        ' ChDir changes the process-wide current directory, so relative file names used later
        ' resolve against the executable folder.
        ChDir(KSPMyAppDir())
    End Sub

    '*************************************************************************************
    '    処理名 : KSPLoggingInit_WithMainName
    '    機能   : ログファイル(<strMainName>.log)を実行ファイルのフォルダに設定する
    '    備考   :
    '*************************************************************************************
    Public Sub KSPLoggingInit_WithMainName(ByVal strMainName As String)
        ' Only the path is stored here; no file exists until the first KSPLogging call. For
        ' example, "MENU" gives "<app folder>\MENU.log".
        Loc_LogFile = Path.Combine(KSPMyAppDir(), strMainName & ".log")
    End Sub

    '*************************************************************************************
    '    処理名 : KSPLogging
    '    機能   : ログファイルに日時付きで1行追加する
    '    備考   :
    '*************************************************************************************
    Public Sub KSPLogging(ByVal strMsg As String)
        ' AppendAllText creates the file when it is missing and throws when Loc_LogFile was never
        ' set. HH is the 24-hour clock, and "/" in the format is the culture's date separator.
        File.AppendAllText(Loc_LogFile, Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & strMsg & vbCrLf)
    End Sub

    '*************************************************************************************
    '    処理名 : KSPCenterForm
    '    機能   : フォームを画面の中央に表示する
    '    備考   :
    '*************************************************************************************
    Public Sub KSPCenterForm(ByVal frm As Form)
        Dim rctArea As Rectangle = Screen.FromControl(frm).WorkingArea

        ' Manual is needed so that the start-position setting does not override this Location when
        ' the form is first shown.
        frm.StartPosition = FormStartPosition.Manual
        ' Integer division halves the spare space: a 1920-wide area at Left 0 with an 800-wide
        ' form gives X = (1920-800)\2 = 560. A form larger than the area gets a negative offset.
        frm.Location = New Point(rctArea.Left + (rctArea.Width - frm.Width) \ 2,
                                 rctArea.Top + (rctArea.Height - frm.Height) \ 2)
    End Sub

End Module
