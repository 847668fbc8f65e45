' Stand-in for the Foxtable host's windows: the main window (ribbon over a grid of the main table),
' the project's forms built plainly from their definition, and the grids that show a Table.
Imports System.Data
Imports System.Drawing
Imports Foxtable.Generic
Imports SD = System.Data
Imports WF = System.Windows.Forms

Namespace Foxtable

    Public Class MainWindow
        Inherits WF.Form
        Public ReadOnly Grid As Grid
        Public ReadOnly Ribbon As New TabControl() With {.Dock = DockStyle.Top, .Height = 90}
        Public ReadOnly Subtotals As New Label() With {.Dock = DockStyle.Bottom, .Visible = False}

        Friend Sub New(definition As XElement, mainTable As Table)
            Text = "Foxtable - " & Program.ProjectPath
            Size = New Size(1000, 650)
            Grid = New Grid(Nothing) With {.Dock = DockStyle.Fill, .Table = mainTable}
            Controls.Add(Grid)
            Controls.Add(Ribbon)
            Controls.Add(Subtotals)
            AddHandler Grid.DataBindingComplete, Sub() ShowSubtotals()
            For Each tabDef In definition.<Ribbon>.<Tab>
                Dim page As New TabPage(tabDef.@Text)
                Dim panel As New FlowLayoutPanel() With {.Dock = DockStyle.Fill}
                For Each b In tabDef.<Button>
                    Dim def = b
                    Dim button As New WF.Button() With {.Text = def.@Text, .AutoSize = True}
                    AddHandler button.Click, Sub() Program.Fire(def, "Click", New RibbonButtonEventArgs())
                    panel.Controls.Add(button)
                Next
                page.Controls.Add(panel)
                Ribbon.TabPages.Add(page)
            Next
        End Sub
        ''' <summary>The line of sums of the main table's numeric columns, over its visible rows.</summary>
        Friend Sub ShowSubtotals()
            If Not Subtotals.Visible Then Return
            Dim view = CType(Grid.Table.Binding.List, DataView)
            Dim numeric = view.Table.Columns.Cast(Of DataColumn)().Where(Function(c) Not c.ColumnName.StartsWith("_") AndAlso {GetType(Double), GetType(Integer), GetType(Single)}.Contains(c.DataType))
            Subtotals.Text = "合计  " & String.Join("  ", numeric.Select(Function(c) c.ColumnName & "=" & view.Cast(Of DataRowView)().Sum(Function(r) If(r(c.ColumnName) Is DBNull.Value, 0, CDbl(r(c.ColumnName))))))
        End Sub
    End Class

    ''' <summary>A grid showing a Table: a check column first, locked rows not editable.</summary>
    Public Class Grid
        Inherits DataGridView
        Private shown As Table
        Private ReadOnly definition As XElement
        Public ReadOnly CheckColumn As New DataGridViewCheckBoxColumn() With {.HeaderText = "", .Width = 24}

        Friend Sub New(definition As XElement)
            Me.definition = definition
            AllowUserToAddRows = False
            Columns.Add(CheckColumn)
        End Sub

        Public Property Table As Table
            Get
                Return shown
            End Get
            Set(value As Table)
                Dim changed = value IsNot shown
                If shown IsNot Nothing Then RemoveHandler shown.Binding.ListChanged, AddressOf ListChanged
                shown = value
                DataSource = Nothing
                DataSource = value.Binding
                AddHandler value.Binding.ListChanged, AddressOf ListChanged
                If changed Then CurrentColumn = value.DataTable.Base.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) Not c.ColumnName.StartsWith("_"))?.ColumnName
            End Set
        End Property

        ''' <summary>The grid follows its table: its columns when the table's data or columns change
        ''' (the grid makes them only when bound), and DataBindingComplete after every change.</summary>
        Private Sub ListChanged(sender As Object, e As ComponentModel.ListChangedEventArgs)
            If e.ListChangedType >= ComponentModel.ListChangedType.PropertyDescriptorAdded Then Table = shown
            OnDataBindingComplete(New DataGridViewBindingCompleteEventArgs(e.ListChangedType))
        End Sub

        Protected Overrides Sub OnDataBindingComplete(e As DataGridViewBindingCompleteEventArgs)
            For Each c As DataGridViewColumn In Columns
                c.Visible = Not c.DataPropertyName.StartsWith("_")
            Next
            MyBase.OnDataBindingComplete(e)
        End Sub

        ''' <summary>The data column of the current cell, kept while the check column or no cell is current;
        ''' the first data column until the user picks another, and again when the table changes.</summary>
        Friend CurrentColumn As String

        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            If CurrentCell IsNot Nothing AndAlso CurrentCell.OwningColumn.DataPropertyName <> "" Then CurrentColumn = CurrentCell.OwningColumn.DataPropertyName
            MyBase.OnCurrentCellChanged(e)
        End Sub

        Protected Overrides Sub OnEnter(e As EventArgs)
            GlobalProperties.CurrentTable = shown
            MyBase.OnEnter(e)
        End Sub

        ''' <summary>The data row of a grid row; Nothing while the grid is removing a row that its list
        ''' has already dropped (the grid still ends its edit and formats it).</summary>
        Private Function RowAt(index As Integer) As SD.DataRow
            Return TryCast(Rows(index).DataBoundItem, DataRowView)?.Row
        End Function

        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            If e.ColumnIndex <> CheckColumn.Index AndAlso New Row(RowAt(e.RowIndex)).Locked Then e.Cancel = True
            MyBase.OnCellBeginEdit(e)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            If e.ColumnIndex = CheckColumn.Index AndAlso e.RowIndex >= 0 Then e.Value = shown.Checked.Contains(RowAt(e.RowIndex))
            MyBase.OnCellFormatting(e)
        End Sub

        Protected Overrides Sub OnCellEndEdit(e As DataGridViewCellEventArgs)
            MyBase.OnCellEndEdit(e)
            TryCast(Rows(e.RowIndex).DataBoundItem, DataRowView)?.EndEdit()
        End Sub

        Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
            If e.ColumnIndex = CheckColumn.Index AndAlso e.RowIndex >= 0 Then
                Dim row = RowAt(e.RowIndex)
                If Not shown.Checked.Remove(row) Then shown.Checked.Add(row)
                EndEdit()
                InvalidateRow(e.RowIndex)
            End If
            MyBase.OnCellContentClick(e)
        End Sub

        Protected Overrides Sub OnCellDoubleClick(e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            If e.RowIndex >= 0 Then Program.Fire(definition, "DoubleClick", New RowColEventArgs(shown, shown.Current))
        End Sub
    End Class

    Public Class Form
        Public ReadOnly Property Name As String
        Friend ReadOnly Definition As XElement
        Friend Window As WF.Form
        Private items As NamedCollection(Of WinForm.Control)

        Friend Sub New(definition As XElement)
            Me.Definition = definition
            Name = definition.@Name
        End Sub

        Public ReadOnly Property Controls As NamedCollection(Of WinForm.Control)
            Get
                Build()
                Return items
            End Get
        End Property

        ''' <summary>Builds the window and its controls from the definition, once until it is closed.</summary>
        Friend Sub Build()
            If Window IsNot Nothing Then Return
            Window = New WF.Form() With {.Text = If(Definition.@Text, Name), .Size = New Size(820, 560), .StartPosition = FormStartPosition.CenterScreen}
            items = New NamedCollection(Of WinForm.Control)(comparer:=StringComparer.OrdinalIgnoreCase)
            Dim fields As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoScroll = True}
            Dim grids As New TableLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 0, .ColumnCount = 1}
            Dim bound = If(Definition.@Bind Is Nothing, Nothing, Program.Tables(Definition.@Bind))
            For Each def In Definition.Elements()
                Dim control = WinForm.Control.Make(Me, def, bound)
                items.Add(def.@Name, control)
                If TypeOf control Is WinForm.Table Then
                    grids.Height += 200
                    grids.Controls.Add(control.BaseControl)
                Else
                    ' A box comes with its caption (or bound column, or name), kept on the same line.
                    Dim field As New FlowLayoutPanel() With {.AutoSize = True, .WrapContents = False, .Margin = Padding.Empty}
                    If Not TypeOf control Is WinForm.Button Then field.Controls.Add(New Label() With {.Text = If(def.@Caption, If(def.@Bind, def.@Name)), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
                    field.Controls.Add(control.BaseControl)
                    fields.Controls.Add(field)
                End If
            Next
            Window.Controls.Add(fields)
            Window.Controls.Add(grids)
            Window.Height = 340 + grids.Height
            AddHandler Window.FormClosed, Sub() Discard()
        End Sub

        Private Sub Discard()
            Dim w = Window
            Window = Nothing
            If w IsNot Nothing AndAlso Not w.IsDisposed Then w.Dispose()
        End Sub

        Public ReadOnly Property Opened As Boolean
            Get
                Return Window IsNot Nothing AndAlso Window.Visible
            End Get
        End Property

        ''' <summary>Shows the window and raises AfterLoad; an open window only comes to the front.</summary>
        Public Sub Open(Optional left As Integer = Integer.MaxValue, Optional top As Integer = Integer.MaxValue)
            If Opened Then
                Window.Activate()
                Return
            End If
            Build()
            If left <> Integer.MaxValue AndAlso top <> Integer.MaxValue Then
                Window.StartPosition = FormStartPosition.Manual
                Window.Location = New Point(left, top)
            End If
            Window.Show()
            Program.Fire(Definition, "AfterLoad", New FormEventArgs(Me))
        End Sub

        Public Sub Close()
            If Window IsNot Nothing Then Window.Close()
            Discard()
        End Sub
    End Class

End Namespace
