Imports Settings = WRIView.My.MySettings

' The window's jobs, each through Form1's own handlers as a user reaches them.
Public Class WindowTests

    ' Each test starts with the settings of a first run.
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test begins from the settings'
        ' defaults, whatever an earlier test saved.
        Settings.Default.Reset()
    End Sub

    <Fact>
    Public Sub TheProgramStartsWithForm1ShowingTheSavedFilterAndTheFontSubstitutes()
        OnUiThread(Sub()
                       ' Set before start-up so that Form1_Load finds it and fills the filter box.
                       Settings.Default.filter = "*.wri"
                       ' The shipped Write.ini is copied next to the host first, and the extra
                       ' lines are then appended to that copy.
                       ShipWriteIni()
                       ' A blank line, and a line after it.
                       File.AppendAllText(Path.Combine(Application.StartupPath, "Write.ini"), vbCrLf & "System=Arial" & vbCrLf)
                       Dim isDefaultInstance As Boolean, filter As String = Nothing
                       Dim timer As New Timer With {.Interval = 200}
                       ' The tick runs inside the message loop that the entry point starts;
                       ' closing the main form ends that loop, so Invoke can return.
                       AddHandler timer.Tick, Sub()
                                                  timer.Stop()
                                                  Dim shown = Global.WRIView.My.MyProject.Application.ApplicationContext.MainForm
                                                  ' Checks that the application framework shows the
                                                  ' very Form1 default instance that the rest of the
                                                  ' program writes to.
                                                  isDefaultInstance = shown Is Global.WRIView.My.MyProject.Forms.Form1
                                                  filter = DirectCast(shown, Global.WRIView.Form1).TextBox2.Text
                                                  shown.Close()
                                              End Sub
                       timer.Start()
                       ' Invoking the entry point with an empty argument array runs the
                       ' application as a real start would and blocks until its main form closes.
                       GetType(Global.WRIView.Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
                       Assert.True(isDefaultInstance)
                       Assert.Equal("*.wri", filter)
                   End Sub)
        ' fontList is shared, so it can still be read after the window has gone: row 0 holds the
        ' names and row 1 their substitutes, and unused slots are Nothing.
        Dim fontList = Global.WRIView.WRIview.fontList
        Dim pairs = Enumerable.Range(0, fontList.GetLength(1)).Where(Function(i) fontList(0, i) IsNot Nothing).Select(Function(i) fontList(0, i) & "=" & fontList(1, i))
        ' The pairs must match, in order, the shipped file's lines that don't start with ";" plus
        ' the appended line, so the blank line is skipped and reading goes on past it.
        Assert.Equal(File.ReadAllLines(ShippedWriteIni).Where(Function(line) Not line.StartsWith(";")).Concat({"System=Arial"}), pairs)
        Assert.Contains("Helv=Arial", pairs)
    End Sub

    <Fact>
    Public Sub AddFilesListsTheChosenFileAndKeepsItsPathAndFolder()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       Dim file As String = Path.Combine(Fixtures, "onerun.wri")
                       AddFile(form, file)
                       Assert.Equal({"onerun.wri"}, form.lstFiles.Items.Cast(Of String)())
                       ' Both arrays are expected to hold Nothing at index 0 and the first listed
                       ' file at index 1.
                       Assert.Equal({Nothing, file}, Member(form, "filePaths"))
                       Assert.Equal({Nothing, Fixtures}, Member(form, "fileFolders"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub AddFilesSkipsAPathAlreadyListedButNotTheSameNameInAnotherFolder()
        Dim other As String = FolderOf("onerun.wri")
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       ' Adding the same full path a second time must leave the list unchanged.
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       ' The same name in another folder counts as a new entry, so the list shows
                       ' the name twice.
                       AddFile(form, Path.Combine(other, "onerun.wri"))
                       Assert.Equal({"onerun.wri", "onerun.wri"}, form.lstFiles.Items.Cast(Of String)())
                       ' The folders keep the two entries apart even though the listed names are
                       ' the same.
                       Assert.Equal({Nothing, Fixtures, other}, Member(form, "fileFolders"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub AddFromFolderListsTheFilesTheFilterMatchesInTheFolderAndItsSubfolders()
        ' The filter should keep out note.txt, while the copy in the subfolder is still expected
        ' to be listed.
        Dim folder As String = FolderOf("onerun.wri", "note.txt", "sub/picture.wri")
        OnUiThread(Sub()
                       Settings.Default.dirName = folder
                       Dim form = ShowForm()
                       form.TextBox2.Text = "*.wri"
                       ' The folder dialog is answered with OK, so the folder loaded is the one
                       ' the dirName setting points to.
                       Answer("OK")
                       form.btnFromfolder.PerformClick()
                       Assert.Equal({"onerun.wri", "picture.wri"}, form.lstFiles.Items.Cast(Of String)())
                       Assert.Equal("Ready!", form.Label3.Text)
                       ' Once the load has finished, every control that was locked during it must
                       ' be enabled again.
                       Assert.True(form.ToolStrip1.Enabled AndAlso form.Button2.Enabled AndAlso form.lstFiles.Enabled AndAlso form.RichTextBox1.Enabled AndAlso form.TextBox2.Enabled)
                   End Sub)
    End Sub

    ' The key comes once the first subfolder has been read, whichever of the two that is.
    <Fact>
    Public Sub EscapeStopsAFolderLoad()
        Dim folder As String = FolderOf("a/onerun.wri", "b/picture.wri")
        OnUiThread(Sub()
                       Settings.Default.dirName = folder
                       Dim form = ShowForm()
                       Answer("OK")
                       ' Registered before the click, so the Escape key arrives from inside the
                       ' load's own DoEvents.
                       WhileLoading(form, Sub() Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Escape)))
                       form.btnFromfolder.PerformClick()
                       Assert.Equal("Cancelled!", form.Label3.Text)
                       ' Only the file from the subfolder read before the key stays listed.
                       Assert.Equal(1, form.lstFiles.Items.Count)
                   End Sub)
    End Sub

    ' The close comes once the first subfolder has been read, whichever of the two that is.
    <Fact>
    Public Sub ClosingDuringAFolderLoadIsRefusedAndStopsTheLoad()
        Dim folder As String = FolderOf("a/onerun.wri", "b/picture.wri")
        OnUiThread(Sub()
                       Settings.Default.dirName = folder
                       Dim form = ShowForm()
                       Answer("OK")
                       ' Close is asked for mid-load, while the load is still on the stack.
                       WhileLoading(form, Sub() form.Close())
                       form.btnFromfolder.PerformClick()
                       Assert.False(form.IsDisposed)
                       Assert.True(form.Visible)
                       Assert.Equal(1, form.lstFiles.Items.Count)
                       ' Once the load has ended, closing works as usual and disposes the shown
                       ' form.
                       form.Close()
                       Assert.True(form.IsDisposed)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ClearListAsksFirstAndOnYesEmptiesTheListAndTheView()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       form.lstFiles.SelectedIndex = 0
                       ' Answering No must leave both the list and the rendered view as they were.
                       Dim asked = Answer("No")
                       form.btnClearfiles.PerformClick()
                       Assert.Equal({"Do you want to clear the list?"}, asked)
                       Assert.Equal(1, form.lstFiles.Items.Count)
                       Assert.NotEqual("", form.RichTextBox1.Text)

                       asked = Answer("Yes")
                       form.btnClearfiles.PerformClick()
                       Assert.Equal({"Do you want to clear the list?"}, asked)
                       Assert.Equal(0, form.lstFiles.Items.Count)
                       ' After a clear, filePaths is an empty array, without even the leading
                       ' Nothing slot.
                       Assert.Empty(DirectCast(Member(form, "filePaths"), String()))
                       Assert.Equal("", form.ToolStripStatusLabel1.Text)
                       Assert.Equal("", form.RichTextBox1.Text)
                       ' The label returns to its first-run prompt.
                       Assert.Equal("Add files!", form.Label3.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub HoveringAnItemShowsItsFolder()
        Dim other As String = FolderOf("onerun.wri")
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       AddFile(form, Path.Combine(other, "onerun.wri"))
                       ' A point two pixels inside the second item's rectangle keeps the hover on
                       ' that item and off its border.
                       Dim second = form.lstFiles.GetItemRectangle(1)
                       Raise(form.lstFiles, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, second.X + 2, second.Y + 2, 0))
                       ' The two items share a name, so only the tooltip's folder shows which one
                       ' is under the pointer.
                       Assert.Equal(other, form.ToolTip1.GetToolTip(form.lstFiles))
                   End Sub)
    End Sub

    ' Under Mono no document can be handed to the desktop's program.
    <Fact>
    Public Sub DoubleClickingAFileThatCannotBeOpenedSaysWhy()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       form.lstFiles.SelectedIndex = 0
                       Dim asked = Answer("OK")
                       ' The double-click is raised through the list's protected handler with a
                       ' click count of 2.
                       Raise(form.lstFiles, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
                       ' Exactly one dialog must open to explain the failure, and the window must
                       ' stay open after it.
                       Assert.Equal(1, asked.Count)
                       Assert.False(form.IsDisposed)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ExitAndClosingKeepTheFolderAndFilterForTheNextStart()
        Dim folder As String = FolderOf("onerun.wri")
        OnUiThread(Sub()
                       Settings.Default.dirName = folder
                       Dim form = ShowForm()
                       Answer("OK")
                       ' Loading from the folder makes it the chosen folder that Quit is expected
                       ' to save.
                       form.btnFromfolder.PerformClick()
                       form.TextBox2.Text = "*.wri"
                       Answer("Yes")
                       ' Quit asks first; Yes closes the window and disposes it.
                       form.btnQuit.PerformClick()
                       Assert.True(form.IsDisposed)
                   End Sub)
        ' The values in memory are cleared and then reloaded, so what follows sees only what was
        ' saved to storage.
        Settings.Default.dirName = ""
        Settings.Default.filter = ""
        Settings.Default.Reload()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       Assert.Equal("*.wri", form.TextBox2.Text)
                       Answer("Cancel")
                       form.btnFromfolder.PerformClick()
                       ' With the dialog cancelled, its starting path is the folder saved by the
                       ' earlier run.
                       Assert.Equal(folder, form.FolderBrowserDialog1.SelectedPath)
                       form.TextBox2.Text = "*.txt"
                       ' A plain Close, with no Quit and no question, is expected to save the
                       ' filter as well.
                       form.Close()
                   End Sub)
        Settings.Default.filter = ""
        ' The in-memory value is cleared and reloaded again, so the assertion proves that Close
        ' wrote "*.txt" to storage.
        Settings.Default.Reload()
        Assert.Equal("*.txt", Settings.Default.filter)
    End Sub
End Class
