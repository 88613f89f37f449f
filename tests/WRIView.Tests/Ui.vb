Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives WRIView's window as a user would: each test runs on a thread of its own, with its own
' Form1 default instance and message queue, and the dialogs the window opens are answered by a timer.
Friend Module Ui

    Public ReadOnly Fixtures As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Fixtures")

    ' Runs body on a new STA thread and hands back what it threw.
    Public Sub OnUiThread(body As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   body()
                                               Catch ex As Exception
                                                   failure = ex
                                               Finally
                                                   Global.WRIView.My.MyProject.Forms.Form1.Dispose()
                                               End Try
                                           End Sub)
        worker.SetApartmentState(Threading.ApartmentState.STA)
        worker.IsBackground = True
        worker.Start()
        If Not worker.Join(60000) Then Throw New TimeoutException("the window did not finish")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ' The Write.ini that the build ships beside WRIView.exe.
    Public ReadOnly ShippedWriteIni As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Write.ini")

    ' Form1_Load reads Write.ini from Application.StartupPath, which under a test host is the host's
    ' folder: the shipped file goes there. A picture view that failed under Mono leaves its folder
    ' "write" there, and viewWRI can't delete it while it holds a picture: it goes.
    Public Sub ShipWriteIni()
        Dim target As String = Path.Combine(Application.StartupPath, "Write.ini")
        If ShippedWriteIni <> target Then File.Copy(ShippedWriteIni, target, True)
        Dim pictures As String = Path.Combine(Application.StartupPath, "write")
        If Directory.Exists(pictures) Then Directory.Delete(pictures, True)
    End Sub

    ' Shows Form1's default instance, the one WRIview.vb writes to.
    Public Function ShowForm() As Global.WRIView.Form1
        ShipWriteIni()
        Dim form = Global.WRIView.My.MyProject.Forms.Form1
        form.Show()
        Return form
    End Function

    ' Answers the dialogs that open from now on, one answer each: the button's text, and for a file
    ' dialog "Open|path". Returns the texts of the dialogs answered.
    Public Function Answer(ParamArray answers As String()) As List(Of String)
        Dim seen As New List(Of String)
        Dim pending As New Queue(Of String)(answers)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso Not f.InvokeRequired AndAlso Not TypeOf f Is Global.WRIView.Form1)
                                   If dialog IsNot Nothing AndAlso pending.Count > 0 Then
                                       Dim parts = pending.Dequeue().Split("|"c)
                                       Dim message = dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       seen.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
                                       If parts.Length > 1 Then
                                           dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = parts(1)
                                       End If
                                       dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = parts(0)).PerformClick()
                                   End If
                                   If pending.Count > 0 Then timer.Start()
                               End Sub
        timer.Start()
        Return seen
    End Function

    ' Runs action once while the window loads a folder, at the load's first DoEvents after a file
    ' has been listed. Every other tick outlasts the timer's interval, so the timer is due again at
    ' the next DoEvents.
    Public Sub WhileLoading(form As Global.WRIView.Form1, action As Action)
        Dim timer As New Timer With {.Interval = 1}
        AddHandler timer.Tick, Sub()
                                   If form.Label3.Text = "Loading!" AndAlso form.lstFiles.Items.Count > 0 Then
                                       timer.Stop()
                                       action()
                                   Else
                                       Threading.Thread.Sleep(20)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ' Adds a file through the Add files button and its dialog.
    Public Sub AddFile(form As Global.WRIView.Form1, file As String)
        Answer("Open|" & file)
        form.btnAddfile.PerformClick()
    End Sub

    ' A private member of Form1, for what the window keeps but does not show.
    Public Function Member(form As Global.WRIView.Form1, name As String) As Object
        Return GetType(Global.WRIView.Form1).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
    End Function

    ' Raises one of a control's events as the window system would, through its protected On... method.
    Public Sub Raise(target As Control, method As String, args As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {args})
    End Sub

    ' A new folder holding copies of fixtures; "sub/name" goes into a subfolder.
    Public Function FolderOf(ParamArray names As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "wriview-" & Guid.NewGuid().ToString("N"))
        For Each name In names
            Dim target As String = Path.Combine(folder, name)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(Path.Combine(Fixtures, Path.GetFileName(name)), target)
        Next
        Return folder
    End Function
End Module
