<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' テストの共通処理: MENU.ini は MENU.exe のフォルダ (テストの出力先) に書く
Module TestMenu

    Public Sub WriteIni(ParamArray strLines() As String)
        ' Writes into the executable folder, the same place the tests read MENU.log from.
        File.WriteAllLines(Path.Combine(KSPMyAppDir(), "MENU.ini"), strLines)
    End Sub

    ' FrmMenu_Load と同じ順に MENU.ini を読み込む
    Public Sub LoadIni(ParamArray strLines() As String)
        ' Writes the file, reads it, then sets the current directory so relative file names in
        ' tests and jobs resolve to the executable folder.
        WriteIni(strLines)
        DoInit("MENU")
        DoInitDefault_MENUACTION()
        KSPSetCurrentDirToMyAppDir()
    End Sub

    Public Function WaitFor(ByVal fncCond As Func(Of Boolean)) As Boolean
        Dim swWait As Stopwatch = Stopwatch.StartNew()

        ' Polls every 50 ms for up to about 5 seconds; DoEvents lets UI-thread work proceed, and
        ' the function returns False on timeout.
        Do Until fncCond()
            If swWait.ElapsedMilliseconds > 5000 Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

    ' subAction の中で出たメッセージボックスを閉じる。出たら True
    Public Function CloseMsgBoxIn(ByVal subAction As Action) As Boolean
        Dim bShown As Boolean = False
        ' Ticks only fire while messages are pumped, which a modal message box does while
        ' subAction is blocked in it.
        Dim tmrClose As New Timer With {.Interval = 300}

        AddHandler tmrClose.Tick, Sub()
                                      ' The list is copied because closing a form changes
                                      ' OpenForms; any open form other than FrmMenu counts as a
                                      ' shown box.
                                      For Each frmBox As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If Not TypeOf frmBox Is FrmMenu Then
                                              bShown = True
                                              frmBox.Close()
                                          End If
                                      Next
                                  End Sub
        tmrClose.Start()
        subAction()
        ' Runs after subAction returns, that is, after any box has been closed.
        tmrClose.Dispose()
        Return bShown
    End Function

End Module
