' Test helper: runs each test on one UI thread, opens a fresh copy of the project through the
' program's own loading, and acts as a user would: ribbon and form buttons, typing, message boxes.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports WF = System.Windows.Forms

Public Module Ui
    Private ReadOnly work As New BlockingCollection(Of Action)()
    Private ReadOnly thread As Thread = StartThread()
    Public Folder As String

    Private Function StartThread() As Thread
        Dim t As New Thread(Sub()
                                For Each a In work.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs the test body on the UI thread and hands back its failure.</summary>
    Public Sub Run(body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Copies the project to a new folder (or reopens the given one) and opens it.</summary>
    Public Sub Start(Optional reopen As Boolean = False)
        If Not reopen Then
            Folder = Path.Combine(Path.GetTempPath(), "fx" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Folder)
            Dim source = Path.Combine(Path.GetDirectoryName(GetType(Ui).Assembly.Location), "..", "Project")
            File.Copy(Path.Combine(source, "Project.xml"), Path.Combine(Folder, "Project.xml"))
            FileIO.FileSystem.CopyDirectory(Path.Combine(source, "Attachments"), Path.Combine(Folder, "Attachments"))
        End If
        Program.Open(Folder).Show()
        WF.Application.DoEvents()
    End Sub

    ''' <summary>Clicks a ribbon button, its tab selected first.</summary>
    Public Sub Ribbon(text As String)
        For Each page As TabPage In Program.MainWindow.Ribbon.TabPages
            For Each b As WF.Control In page.Controls(0).Controls
                If b.Text = text Then
                    Program.MainWindow.Ribbon.SelectedTab = page
                    CType(b, WF.Button).PerformClick()
                    Return
                End If
            Next
        Next
        Throw New ArgumentException(text)
    End Sub

    ''' <summary>Sets the row's columns from pairs of a column and its value.</summary>
    Public Function Fill(row As Row, ParamArray pairs As Object()) As Row
        For i = 0 To pairs.Length - 1 Step 2
            row(pairs(i)) = pairs(i + 1)
        Next
        Return row
    End Function

    Public Function Ctl(form As String, name As String) As WinForm.Control
        Return GlobalProperties.Forms(form).Controls(name)
    End Function

    ''' <summary>Types each text into its control and presses Enter; a read-only box takes none.</summary>
    Public Sub Type(form As String, ParamArray namesAndTexts As String())
        For i = 0 To namesAndTexts.Length - 1 Step 2
            Dim c = Ctl(form, namesAndTexts(i)).BaseControl
            If Not c.Enabled OrElse TryCast(c, TextBoxBase)?.ReadOnly Then Throw New InvalidOperationException(namesAndTexts(i) & " is read-only")
            c.Focus()
            If TypeOf c Is DateTimePicker Then
                CType(c, DateTimePicker).Checked = True
                CType(c, DateTimePicker).Value = CDate(namesAndTexts(i + 1))
            Else
                c.Text = namesAndTexts(i + 1)
            End If
            GetType(WF.Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyEventArgs(Keys.Enter)})
        Next
    End Sub

    ''' <summary>Clicks the form's button of that name.</summary>
    Public Sub Click(form As String, name As String)
        CType(Ctl(form, name), WinForm.Button).PerformClick()
    End Sub

    ''' <summary>Calls a grid's handler of a user's act (OnCellDoubleClick, OnCellContentClick) on a cell.</summary>
    Public Sub OnCell(form As String, grid As String, act As String, row As Integer)
        Dim g As DataGridView = Ctl(form, grid).BaseControl
        g.Focus()
        g.CurrentCell = g.Rows(row).Cells(0)
        GetType(DataGridView).GetMethod(act, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(0, row)})
    End Sub

    ''' <summary>Runs the action and returns what the message box it showed said (closing it), or
    ''' Nothing when it showed none; input boxes and file dialogs get the answers in turn (Nothing cancels).</summary>
    Public Function Says(action As Action, ParamArray answers As String()) As String
        Dim said As String = Nothing, asked = 0
        Dim timer As New WF.Timer() With {.Interval = 50}
        AddHandler timer.Tick, Sub() Answer(said, asked, answers)
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return said
    End Function

    Private Sub Answer(ByRef said As String, ByRef asked As Integer, answers As String())
        For Each f In WF.Application.OpenForms.Cast(Of WF.Form)().ToList()
            Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then said = text.GetValue(f)
            If f.Name = "InputBox" OrElse f.GetType().Name = "DialogForm" Then
                Dim answer = answers(asked)
                asked += 1
                Dim all = Descendants(f)
                If answer Is Nothing Then
                    f.Close()
                Else
                    all.First(Function(c) TypeOf c Is WF.TextBox OrElse (TypeOf c Is WF.ComboBox AndAlso CType(c, WF.ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).Text = answer
                    CType(all.First(Function(c) c.Text = "确定" OrElse c.Text = "Save"), WF.Button).PerformClick()
                End If
            End If
            If text IsNot Nothing Then f.Close()
        Next
    End Sub

    Private Function Descendants(c As WF.Control) As List(Of WF.Control)
        Dim all As New List(Of WF.Control) From {c}
        For Each child As WF.Control In c.Controls
            all.AddRange(Descendants(child))
        Next
        Return all
    End Function
End Module
