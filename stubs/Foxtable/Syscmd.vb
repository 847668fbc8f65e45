' Stand-in for the Foxtable host's built-in commands (Syscmd): sort and filter the main window's
' grid by its current column and cell, toggle sort and filter or the subtotal line, save, exit and
' reload the project; and a plain stand-in of the host's sign-in (switch user, the users seen).
Imports System.Drawing
Imports System.Globalization
Imports WF = System.Windows.Forms

Namespace Foxtable

    Public Class Syscmd
        Private Shared ReadOnly Property Grid As Grid
            Get
                Return Program.MainWindow.Grid
            End Get
        End Property

        Private Shared ReadOnly Property Column As String
            Get
                Return Grid.CurrentColumn
            End Get
        End Property

        ''' <summary>A value as a literal of the filter expression syntax.</summary>
        Private Shared Function Literal(value As Object) As String
            If TypeOf value Is Date Then Return "#" & CDate(value).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
            If TypeOf value Is String Then Return "'" & CStr(value).Replace("'", "''") & "'"
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Asks a value in a plain input box; Nothing when cancelled.</summary>
        Friend Shared Function Ask(prompt As String) As String
            Using box As New WF.Form() With {.Name = "InputBox", .Text = prompt, .Size = New Size(360, 130), .StartPosition = FormStartPosition.CenterParent}
                Dim text As New WF.TextBox() With {.Dock = DockStyle.Top}
                Dim ok As New WF.Button() With {.Text = "确定", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                box.Controls.Add(New Label() With {.Text = prompt, .Dock = DockStyle.Top, .AutoSize = True})
                box.Controls.Add(text)
                box.Controls.Add(ok)
                text.BringToFront()
                box.AcceptButton = ok
                Return If(box.ShowDialog() = DialogResult.OK, text.Text, Nothing)
            End Using
        End Function

        Private Shared Sub FilterBy(condition As String)
            If condition IsNot Nothing Then Grid.Table.Filter = "[" & Column & "] " & condition
        End Sub

        ''' <summary>Rows whose current column, as text (numbers and dates too), matches the pattern of the value asked.</summary>
        Private Shared Sub FilterLike(prompt As String, pattern As String)
            Dim value = Ask(prompt)
            If value IsNot Nothing Then Grid.Table.Filter = "Convert([" & Column & "], 'System.String') Like '" & String.Format(pattern, value.Replace("'", "''")) & "'"
        End Sub

        Public Class Sort
            Public Shared Sub Ascending()
                Grid.Table.Sort = "[" & Column & "] ASC"
            End Sub

            Public Shared Sub Descending()
                Grid.Table.Sort = "[" & Column & "] DESC"
            End Sub

            Public Shared Sub UnSort()
                Grid.Table.Sort = ""
            End Sub
        End Class

        Public Class Filter
            ''' <summary>Rows whose current column equals (or, excluding, differs from) the current cell's value.</summary>
            Public Shared Sub Equal(exclude As Boolean)
                Dim value = Grid.Table.Current?.Item(Column)
                FilterBy(If(value Is Nothing, If(exclude, "Is Not Null", "Is Null"), If(exclude, "<> ", "= ") & Literal(value)))
            End Sub

            Public Shared Sub Contains()
                FilterLike("包含", "*{0}*")
            End Sub

            Public Shared Sub StartsWith()
                FilterLike("开头", "{0}*")
            End Sub

            Public Shared Sub EndsWith()
                FilterLike("结尾", "*{0}")
            End Sub

            Public Shared Sub Between()
                Dim type = Grid.Table.DataTable.Base.Columns(Column).DataType
                Dim low = Ask("下限"), high = If(low Is Nothing, Nothing, Ask("上限"))
                If high IsNot Nothing Then FilterBy(">= " & Literal(Convert.ChangeType(low, type)) & " And [" & Column & "] <= " & Literal(Convert.ChangeType(high, type)))
            End Sub
        End Class

        Public Class Table
            Private Shared saved As Tuple(Of Foxtable.Table, String, String)

            ''' <summary>Turns the main grid's sort and filter off, and back on.</summary>
            Public Shared Sub ToggleSortAndFilter()
                Dim t = Grid.Table
                ' Back on only while what it turned off is still off: a new sort or filter is turned off instead.
                If saved IsNot Nothing AndAlso saved.Item1 Is t AndAlso t.Sort = "" AndAlso Not t.ApplyFilter Then
                    t.Sort = saved.Item2
                    t.Filter = saved.Item3
                    saved = Nothing
                Else
                    saved = Tuple.Create(t, t.Sort, If(t.ApplyFilter, t.Filter, ""))
                    t.Sort = ""
                    t.ApplyFilter = False
                End If
            End Sub

            ''' <summary>Shows or hides a line of sums of the numeric columns.</summary>
            Public Shared Sub ToggleSubtotalMode()
                Program.MainWindow.Subtotals.Visible = Not Program.MainWindow.Subtotals.Visible
                Program.MainWindow.ShowSubtotals()
            End Sub
        End Class

        Public Class Project
            ''' <summary>Saves every stored table, again while one holds changes: a table's BeforeSaveDataRow
            ''' may change a table saved before it.</summary>
            Public Shared Sub Save()
                Dim stored = Program.DataTables.Values.Where(Function(d) d.Store IsNot Nothing).ToList()
                Do
                    For Each t In stored
                        t.Save()
                    Next
                Loop While stored.Any(Function(d) d.Changed().Any())
            End Sub

            Public Shared Sub [Exit]()
                Save()
                Program.MainWindow.Close()
            End Sub

            ''' <summary>Reloads every table from its store as at opening, dropping unsaved changes.</summary>
            Public Shared Sub Initialize()
                Program.Load()
            End Sub

            Public Shared Sub SwitchUser()
                Dim name = Ask("用户名")
                If name <> "" Then
                    GlobalProperties.User.Name = name
                    Program.SeeUser(name)
                End If
            End Sub

            ''' <summary>Shows the user names seen; a name entered is added.</summary>
            Public Shared Sub Users()
                Dim name = Ask("用户: " & String.Join(", ", Program.UsersSeen()))
                If name <> "" Then Program.SeeUser(name)
            End Sub
        End Class
    End Class

End Namespace
