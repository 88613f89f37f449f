Public Class Form1

    ' State variables for file loading process
    Private isBusy As Boolean
    Private isCancelled As Boolean

    ' File and folder management
    Private dirName2 As String
    Private filter2 As String
    Private filePaths As String() = Array.Empty(Of String)()
    Private fileFolders As String() = Array.Empty(Of String)()

    ' Form Load event handler
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Show()
        Me.Focus()
        ' Lets the form see Escape in Form1_KeyDown even while a child control has focus.
        Me.KeyPreview = True

        ' Initialize directory and filter settings
        dirName2 = My.Settings.dirName
        filter2 = My.Settings.filter
        TextBox2.Text = filter2

        ' Read font settings from the INI file
        Dim objReader As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(Application.StartupPath & "\Write.ini")
        ' Starts at -1 so the first line read goes into column 0.
        Dim index As Integer = -1

        Do While Not objReader.EndOfStream
            index += 1
            Dim Line As String = objReader.ReadLine()

            ' n is the 1-based position of the "=", so "size=12" gives n=5, key "size" and
            ' value "12".
            Dim n As Integer = InStr(1, Line, "=")

            ' Skip comments in the INI file, and lines without an "=" such as blank lines
            If Strings.Left(Line, 1) <> ";" AndAlso n > 0 Then
                ' Preserve can resize only the last dimension, so each entry is a column: row 0
                ' holds the key and row 1 the value. index also counts skipped lines, so their
                ' columns stay Nothing.
                ReDim Preserve fontList(1, index)
                fontList(0, index) = Strings.Left(Line, n - 1)
                fontList(1, index) = Strings.Right(Line, Len(Line) - n)
            End If
        Loop

        objReader.Close()
    End Sub

    ' Closing event handler
    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' While loading, the close is refused and cancellation is raised instead, so the user must
        ' close again after the load stops.
        If isBusy Then
            isCancelled = True
            e.Cancel = True ' Prevent form from closing
        Else
            SaveSettings()
        End If
    End Sub

    ' Button click event - Adding files
    Private Sub btnAddfile_Click(sender As Object, e As EventArgs) Handles btnAddfile.Click
        If Not isBusy Then
            OpenFileDialog1.Filter = "WRI files|*.wri|All files|*.*"
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                isBusy = True
                isCancelled = False ' A folder load that was stopped leaves it set.
                addFiles(OpenFileDialog1.FileNames)
                isBusy = False
            End If
        End If
    End Sub

    ' Button click event - Clearing the file list
    Private Sub btnClearfiles_Click(sender As Object, e As EventArgs) Handles btnClearfiles.Click
        If Not isBusy AndAlso lstFiles.Items.Count > 0 Then
            Dim response = MessageBox.Show("Do you want to clear the list?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If response = DialogResult.Yes Then
                lstFiles.Items.Clear()
                ' Length 0. The next addFiles call grows both arrays back to count+1.
                ReDim filePaths(-1)
                ReDim fileFolders(-1)
                ToolStripStatusLabel1.Text = ""
                RichTextBox1.Clear()
                Label3.Text = "Add files!"
            End If
        End If
    End Sub

    ' Button click event - Adding files from a folder
    Private Sub btnFromfolder_Click(sender As Object, e As EventArgs) Handles btnFromfolder.Click
        If Not isBusy Then
            With FolderBrowserDialog1
                .SelectedPath = dirName2
                If .ShowDialog() = DialogResult.OK Then
                    dirName2 = .SelectedPath
                    Label3.Text = "Loading!"
                    ConfigControls(False)
                    LoadFilesFromFolder(dirName2)
                    ConfigControls(True)
                    ' Label3 keeps "Cancelled!" when loading was interrupted. Otherwise it changes
                    ' to "Ready!" after this pause.
                    Threading.Thread.Sleep(500)
                    If Not isCancelled Then
                        Label3.Text = "Ready!"
                    End If
                End If
            End With
        End If
    End Sub

    ' Configuring control accessibility during file loading
    Private Sub ConfigControls(ByVal isEnabled As Boolean)
        ToolStrip1.Enabled = isEnabled
        Button2.Enabled = isEnabled
        lstFiles.Enabled = isEnabled
        RichTextBox1.Enabled = isEnabled
        TextBox2.Enabled = isEnabled
    End Sub

    ' Help button click event
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        callWebsite("https://author.example/wriview.html")
    End Sub

    ' Quit button click event
    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Dim response = MessageBox.Show("Do you want to exit the application?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If response = DialogResult.Yes Then
            SaveSettings()
            Application.Exit()
        End If
    End Sub

    ' Technical button click event - shows the technical dump of the selected file
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim j As Integer = lstFiles.SelectedIndex + 1
        If j < 1 OrElse j >= filePaths.Length Then
            Return
        End If
        RichTextBox1.Text = getWRIHeader(filePaths(j))
    End Sub

    ' Mouse double click event for the file list
    Private Sub lstFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseDoubleClick
        If lstFiles.Items.Count <> 0 AndAlso e.Button = MouseButtons.Left Then
            ' Uses the +1 offset because slot 0 of filePaths is unused.
            Dim filePath As String = filePaths(lstFiles.SelectedIndex + 1)
            Try
                Process.Start(filePath)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Could not open file", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' Mouse move event for the file list
    Private Sub lstFiles_MouseMove(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseMove
        Dim theItem As Integer = lstFiles.IndexFromPoint(e.Location)
        ' IndexFromPoint returns NoMatches over empty space below the last item.
        If theItem <> ListBox.NoMatches AndAlso theItem < lstFiles.Items.Count Then
            ' Shows the folder of the hovered item. It is set only on change so the tooltip is not
            ' reset on every mouse move.
            If Not ToolTip1.GetToolTip(lstFiles) = fileFolders(theItem + 1) Then
                ToolTip1.SetToolTip(lstFiles, fileFolders(theItem + 1))
            End If
        End If
    End Sub

    ' SelectedIndexChanged event for the file list
    Private Sub lstFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFiles.SelectedIndexChanged
        Start()
    End Sub

    Private Sub Start()
        If isBusy Then Return
        If lstFiles.Items.Count = 0 Then
            MessageBox.Show("Please add files.", "Add files", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Blocks re-entry while DoEvents in StartProcessing lets the selection change.
        isBusy = True
        Try
            StartProcessing()
        Catch ex As Exception
            ' The file could not be read, for example because another program holds it.
            HandleFileLoadError(filePaths(lstFiles.SelectedIndex + 1), ex)
            Me.Cursor = Cursors.Default
        End Try
        isBusy = False
    End Sub

    Private Sub StartProcessing()
        ' Get the selected item
        Dim selectedIndex As Integer = lstFiles.SelectedIndex + 1

        ' Validate selected index
        If selectedIndex < 0 OrElse selectedIndex >= filePaths.Length Then
            MessageBox.Show("Invalid selection.")
            Return
        End If

        ' Get full file path from selected item
        Dim filePath As String = filePaths(selectedIndex)

        ' Validate file existence
        If Not My.Computer.FileSystem.FileExists(filePath) Then
            MessageBox.Show("File Not Found: " & filePath)
            Return
        End If

        ' Set cursor to wait
        Me.Cursor = Cursors.WaitCursor
        RichTextBox1.Clear()
        ToolStripStatusLabel1.Text = ""
        Application.DoEvents()

        ' Extract file information
        Dim fileInfo As New IO.FileInfo(filePath)
        ' "Doc.WRI" becomes "wri". Other extensions only get the status line.
        Dim ext As String = fileInfo.Extension.ToLower().TrimStart("."c)
        Dim fileSize = fileInfo.Length
        Dim fileContents As String = IO.File.ReadAllText(filePath)
        Dim fileContents2() As Byte = IO.File.ReadAllBytes(filePath)

        ' Process file according to its extension
        If ext = "wri" Then
            Try
                viewWRI(filePath, 0, 0)
            Catch ex As Exception
                LockWindowUpdate(0) ' viewWRI stopped before it released the window.
                HandleFileLoadError(filePath, ex)
            End Try
        End If

        ' Display file information in the status label
        ToolStripStatusLabel1.Text = $"{filePath};  {fileSize}"
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub HandleFileLoadError(filePath As String, ex As Exception)
        ' Log and show error message
        ToolStripStatusLabel1.Text = "Error loading: " & filePath
        LogError(filePath, ex)
        MessageBox.Show("Error loading: " & ex.Message)
    End Sub

    Private Sub LogError(filePath As String, ex As Exception)
        ' Append the error to the log file
        Dim errorMsg = $"{DateTime.Now}: {filePath} - {ex.Message}{Environment.NewLine}"
        ' A relative path, so the log goes to the current working directory, not
        ' Application.StartupPath where Write.ini is read. A folder that can't be written to keeps
        ' no log, and the message is still shown.
        Try
            IO.File.AppendAllText("error_log.txt", errorMsg)
        Catch
        End Try
    End Sub

    ' Adding files to the list
    Private Sub addFiles(ByVal fileNames As String())
        Try
            Dim i As Integer = lstFiles.Items.Count
            For Each inFile In fileNames
                ' Duplicates are matched by full path, so the same name in another folder is still
                ' added.
                If Not filePaths.Contains(inFile) Then
                    ' Lets Escape and form closing be handled between files, which sets
                    ' isCancelled.
                    Application.DoEvents()
                    Dim fileInfo As New IO.FileInfo(inFile)
                    ' filePaths and fileFolders are 1-based. List item k sits at slot k+1 and
                    ' slot 0 is unused, so both arrays stay one longer than lstFiles.Items. For
                    ' example, the first file added to an empty list resizes both arrays to length
                    ' 2.
                    ReDim Preserve filePaths(i + 1), fileFolders(i + 1)
                    filePaths(i + 1) = inFile ' For accessing the file path
                    fileFolders(i + 1) = fileInfo.DirectoryName ' For perusing folders
                    lstFiles.Items.Add(fileInfo.Name)
                    i += 1
                    If isCancelled Then Exit For
                End If
            Next
        Catch
            ' Handle exceptions silently
        End Try
    End Sub

    ' Call a website
    Private Sub callWebsite(ByVal Url As String)
        Try
            Process.Start(Url)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Could not open website", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Loading files from a folder
    Private Sub LoadFilesFromFolder(ByVal folderPath As String)
        Try
            isBusy = True
            isCancelled = False

            ' The filter is read again at each level, so it is whatever TextBox2 holds when that
            ' folder is reached.
            filter2 = TextBox2.Text
            addFiles(IO.Directory.GetFiles(folderPath, filter2))

            ' Recurses into every subfolder. GetFiles above applies the filter to this folder
            ' only.
            For Each dir As String In System.IO.Directory.GetDirectories(folderPath)
                Application.DoEvents()
                If isCancelled Then Exit For
                LoadFilesFromFolder(dir)
                isBusy = True ' The call above leaves it False when it ends.
            Next dir
        Catch ex As Exception
            ' Handle exception silently
        Finally
            isBusy = False
        End Try
    End Sub

    Private Sub SaveSettings()
        ' Save the folder and filter preferences
        My.Settings.dirName = dirName2
        ' Reads the box again so a filter that was typed but never used for loading is still
        ' saved.
        filter2 = TextBox2.Text
        My.Settings.filter = filter2
        My.Settings.Save()
    End Sub

    ' End loading files
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If isBusy AndAlso e.KeyCode = Keys.Escape Then
            ' Handle Escape key press for interruption
            isCancelled = True
            Label3.Text = "Cancelled!"
        End If
    End Sub

End Class
