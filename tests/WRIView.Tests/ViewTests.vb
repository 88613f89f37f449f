Imports System.Drawing

' Viewing the selected file (lstFiles selection, Start, StartProcessing, viewWRI) and the Technical
' button (getWRIHeader). Under Mono a document renders when its text has one character run.
Public Class ViewTests

    <Fact>
    Public Sub SelectingAWriteFileShowsItsTextLayoutAndFont()
        ' The fixture is used in place, so the status line checked at the end starts with this
        ' same full path.
        Dim file As String = Path.Combine(Fixtures, "onerun.wri")
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, file)
                       ' The assertions below read the view as soon as the index is set, so
                       ' changing the selection must have rendered the file by the time the setter
                       ' returns.
                       form.lstFiles.SelectedIndex = 0
                       Dim view = form.RichTextBox1
                       ' Each paragraph is expected to end with a space and then a bare line feed,
                       ' which is how RichTextBox reports paragraph breaks in its Text.
                       Assert.Equal("Quarterly Report " & vbLf & "Sales rose in every region. " & vbLf & "Signed by the manager. " & vbLf, view.Text)
                       ' Selecting a span and reading the Selection properties checks that span's
                       ' formatting: the heading should be centred, bold and 14 point.
                       view.Select(view.Text.IndexOf("Quarterly"), 9)
                       Assert.Equal(HorizontalAlignment.Center, view.SelectionAlignment)
                       Assert.True(view.SelectionFont.Bold)
                       Assert.Equal(14.0F, view.SelectionFont.Size)
                       ' The document names Helv; Write.ini puts Arial in its place.
                       Assert.Equal(New Font("Arial", 14.0F).Name, view.SelectionFont.Name)
                       ' Alignment is set per paragraph, so the body line is expected back at the
                       ' left.
                       view.Select(view.Text.IndexOf("Sales"), 5)
                       Assert.Equal(HorizontalAlignment.Left, view.SelectionAlignment)
                       ' The closing line is right aligned, so all three alignments are checked in
                       ' one document.
                       view.Select(view.Text.IndexOf("Signed"), 6)
                       Assert.Equal(HorizontalAlignment.Right, view.SelectionAlignment)
                       ' The status line is the path, a semicolon, two spaces and a number, with
                       ' nothing else.
                       Assert.Equal(file & ";  1024", form.ToolStripStatusLabel1.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub UnderlineLeavesOutTheWhiteSpaceThatStartsTheRun()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "underline.wri"))
                       form.lstFiles.SelectedIndex = 0
                       Dim view = form.RichTextBox1
                       ' The run begins with two spaces before the first word.
                       Assert.StartsWith("  Underlined words", view.Text)
                       ' Offset 1 is the second leading space, which is expected to be free of
                       ' underline.
                       view.Select(1, 1)
                       Assert.False(view.SelectionFont.Underline)
                       ' Offset 2 is the "U", the first character that is not white space, where
                       ' the underline begins; the run's size of 10 is checked on it too.
                       view.Select(2, 1)
                       Assert.True(view.SelectionFont.Underline)
                       Assert.Equal(10.0F, view.SelectionFont.Size)
                   End Sub)
    End Sub

    <Fact>
    Public Sub FilesThatAreNotWriteDocumentsGetOnlyTheStatusLine()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       AddFile(form, Path.Combine(Fixtures, "notwrite.wri"))
                       AddFile(form, Path.Combine(Fixtures, "note.txt"))
                       form.lstFiles.SelectedIndex = 0
                       ' Index 0 is viewed first so that the view holds text before the next file
                       ' is picked; the empty view then shows it was cleared, not just never
                       ' filled.
                       form.lstFiles.SelectedIndex = 1
                       Assert.Equal("", form.RichTextBox1.Text)
                       ' A file that is not a Write document still gets its path and number in the
                       ' status line.
                       Assert.Equal(Path.Combine(Fixtures, "notwrite.wri") & ";  31", form.ToolStripStatusLabel1.Text)
                       form.lstFiles.SelectedIndex = 0
                       ' The same pattern is repeated for a plain text file, again moving away
                       ' from a rendered document first.
                       form.lstFiles.SelectedIndex = 2
                       Assert.Equal("", form.RichTextBox1.Text)
                       Assert.Equal(Path.Combine(Fixtures, "note.txt") & ";  14", form.ToolStripStatusLabel1.Text)
                   End Sub)
    End Sub

    ' While the log can't be written (here a folder stands in its place), the errors are still shown.
    <Fact>
    Public Sub ViewingTellsOfAnEmptyListAGoneFileAndAFileTheReaderCannotRead()
        ' The files are copies in a temporary folder, so one can be deleted and another locked
        ' without touching Fixtures.
        Dim folder As String = FolderOf("onerun.wri", "underline.wri", "truncated.wri")
        Dim gone As String = Path.Combine(folder, "onerun.wri")
        Dim locked As String = Path.Combine(folder, "underline.wri")
        Dim truncated As String = Path.Combine(folder, "truncated.wri")
        ' "error_log.txt" is relative to the current directory; a leftover folder and a leftover
        ' file are both removed, so the final read sees only this run's entries.
        If Directory.Exists("error_log.txt") Then Directory.Delete("error_log.txt")
        File.Delete("error_log.txt")
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       ' The answers are queued before the action, because the dialog is modal and
                       ' the timer has to click it from inside the dialog's own message loop.
                       Dim asked = Answer("OK")
                       ' With nothing listed, the selection handler is raised directly, since the
                       ' index can't be set on an empty list.
                       Raise(form.lstFiles, "OnSelectedIndexChanged", EventArgs.Empty)
                       Assert.Equal({"Please add files."}, asked)

                       AddFile(form, gone)
                       AddFile(form, locked)
                       AddFile(form, truncated)
                       ' The file is deleted after it has been listed, so the list keeps a path
                       ' that no longer exists.
                       File.Delete(gone)
                       ' Three answers are queued, one for the error dialog of each of the three
                       ' selections below.
                       asked = Answer("OK", "OK", "OK")
                       form.lstFiles.SelectedIndex = 0
                       Directory.CreateDirectory("error_log.txt")
                       ' Opening with FileShare.None makes the viewer's own open fail with a
                       ' sharing violation; the lock ends with the Using block, before the next
                       ' file is viewed.
                       Using File.Open(locked, FileMode.Open, FileAccess.Read, FileShare.None)
                           form.lstFiles.SelectedIndex = 1
                       End Using
                       ' The folder is gone before the truncated file is viewed, so that file's
                       ' error can reach the log that is read at the end.
                       Directory.Delete("error_log.txt")
                       ' After an error the window is expected to put the cursor back to the
                       ' default.
                       Assert.Equal(Cursors.Default, form.Cursor)
                       form.lstFiles.SelectedIndex = 2
                       ' The texts arrive in the order of the selections, and each one carries the
                       ' exception message as the runtime words it.
                       Assert.Equal({"File Not Found: " & gone, "Error loading: Sharing violation on path " & locked, "Error loading: Unable to read beyond the end of the stream."}, asked)
                   End Sub)
        ' This is read after the window has been disposed; each entry is the file's path, " - "
        ' and the message.
        Assert.Contains(truncated & " - Unable to read beyond the end of the stream.", File.ReadAllText("error_log.txt"))
    End Sub

    ' Under Mono the view can't read back the pictures it writes (GDI+ is handed their backslash
    ' path) and says so; the pictures stay in the folder "write".
    <Fact>
    Public Sub ViewingWritesOutTheDocumentsPicturesWhole()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "picture.wri"))
                       AddFile(form, Path.Combine(Fixtures, "dib.wri"))
                       ' One answer for each picture that can't be read back after it is written.
                       Answer("OK", "OK")
                       form.lstFiles.SelectedIndex = 0
                       form.lstFiles.SelectedIndex = 1
                   End Sub)
        ' The pictures are written under the host's startup folder in "write", each named after
        ' its document with ".1.bmp" added.
        Dim written As String = Path.Combine(Application.StartupPath, "write")
        ' A Paintbrush picture holds a whole bitmap file: it comes out byte for byte.
        Dim bitmapFile = File.ReadAllBytes(Path.Combine(Fixtures, "picture.wri")).Skip(&HDB).Take(58)
        ' Compares a span of the document's own bytes with the start of the written file, so the
        ' picture must have been copied out unchanged.
        Assert.Equal(bitmapFile, File.ReadAllBytes(Path.Combine(written, "picture.wri.1.bmp")).Take(58))
        ' A DIB of 24 bits a pixel gets the file header that it lacks.
        Using picture As New Bitmap(Path.Combine(written, "dib.wri.1.bmp"))
            ' ToArgb compares the colour values alone, since Color equality also weighs whether a
            ' colour is a named one.
            Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(0, 0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub TechnicalShowsTheDumpOfTheSelectedFile()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       form.lstFiles.SelectedIndex = 0
                       ' Button2 is the Technical button; its dump replaces the rendered text in
                       ' the same view.
                       form.Button2.PerformClick()
                       Dim dump As String = form.RichTextBox1.Text
                       ' The dump pads its labels to a column, so each Contains matches one whole
                       ' label and value.
                       Assert.Contains("Identifier           : BE31", dump)
                       Assert.Contains("Fonts                : 2", dump)
                       Assert.Contains("Helv/Arial", dump)
                       Assert.Contains("Paragraph Table", dump)
                       ' The page width line shows two figures separated by " - ".
                       Assert.Contains("Page Width         : 12240 - 612", dump)
                       ' The status line gives the kind of document in place of the path and
                       ' number.
                       Assert.Equal("Write for Windows Document without OLE objects", form.ToolStripStatusLabel1.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub TechnicalWithNoFileSelectedChangesNothing()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "onerun.wri"))
                       ' Nothing has been selected, so SelectedIndex is still -1 and the button
                       ' must leave both the view and the status line untouched.
                       form.Button2.PerformClick()
                       Assert.Equal("", form.RichTextBox1.Text)
                       Assert.Equal("", form.ToolStripStatusLabel1.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub TechnicalCountsThePicturesOfADocumentWithOleObjects()
        OnUiThread(Sub()
                       Dim form = ShowForm()
                       AddFile(form, Path.Combine(Fixtures, "picture.wri"))
                       ' Under Mono the view can't read back the picture it writes and says so.
                       Answer("OK")
                       form.lstFiles.SelectedIndex = 0
                       form.Button2.PerformClick()
                       Dim dump As String = form.RichTextBox1.Text
                       ' This identifier differs from the BE31 shown for the document without OLE
                       ' objects.
                       Assert.Contains("Identifier           : BE32", dump)
                       Assert.Contains("with 1 OLE object(s)", dump)
                       ' The pictures are counted by kind.
                       Assert.Contains("1 x BMP", dump)
                   End Sub)
    End Sub
End Class
