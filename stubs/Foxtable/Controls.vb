' Stand-in for the Foxtable host's form controls (WinForm.*): real WinForms controls underneath.
' Value reads Nothing when empty; ValueChanged fires when the user commits a value (Enter, or
' leaving the control), not when code sets Value. A control bound to a column shows and edits that
' column of its table's current row; a locked row can't be edited through it.
Imports System.Globalization
Imports WF = System.Windows.Forms

Namespace Foxtable.WinForm

    Public Class Control
        Public ReadOnly Property Name As String
        Public ReadOnly Property BaseControl As WF.Control
        Protected ReadOnly Definition As XElement
        Private ReadOnly bound As Foxtable.Table
        Private ReadOnly column As String
        Private committed As String
        Private readOnlyFlag As Boolean

        Friend Shared Function Make(form As Foxtable.Form, def As XElement, bound As Foxtable.Table) As Control
            Select Case def.Name.LocalName
                Case "TextBox" : Return New TextBox(form, def, bound)
                Case "ComboBox" : Return New ComboBox(form, def, bound)
                Case "NumericComboBox" : Return New NumericComboBox(form, def, bound)
                Case "DateTimePicker" : Return New DateTimePicker(form, def, bound)
                Case "Button" : Return New Button(form, def)
                Case Else : Return New Table(form, def)
            End Select
        End Function

        Friend Sub New(form As Foxtable.Form, def As XElement, base As WF.Control, Optional bound As Foxtable.Table = Nothing)
            Definition = def
            Name = def.@Name
            BaseControl = base
            base.Name = Name
            ' Mono hands an error raised while it takes the Tab key to no ThreadException handler:
            ' what runs on entering and leaving a box shows its error itself, and the program goes on.
            AddHandler base.Enter, Sub() Shown(Sub() Program.Fire(def, "Enter", New ControlEventArgs(form, Me)))
            AddHandler base.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then Commit(form)
            AddHandler base.Validated, Sub() Shown(Sub() Commit(form))
            committed = State()
            If bound IsNot Nothing AndAlso def.@Bind IsNot Nothing Then
                Me.bound = bound
                column = def.@Bind
                ' The box follows the current row, and a change of that row made by code (its lock too).
                Dim follow As EventHandler = Sub() ShowBound()
                Dim followChange As ComponentModel.ListChangedEventHandler = Sub() ShowBound()
                AddHandler bound.Binding.CurrentItemChanged, follow
                AddHandler bound.Binding.ListChanged, followChange
                AddHandler base.Disposed, Sub()
                                              RemoveHandler bound.Binding.CurrentItemChanged, follow
                                              RemoveHandler bound.Binding.ListChanged, followChange
                                          End Sub
                ShowBound()
            End If
        End Sub

        Public Property Value As Object
            Get
                Return Read()
            End Get
            Set(value As Object)
                Display(value)
                WriteBound()
            End Set
        End Property

        Protected Overridable Function Read() As Object
            Return If(BaseControl.Text = "", Nothing, BaseControl.Text)
        End Function

        Protected Overridable Sub Show(value As Object)
            BaseControl.Text = If(value Is Nothing, "", Convert.ToString(value, CultureInfo.CurrentCulture))
        End Sub

        Private Sub Display(value As Object)
            Show(value)
            committed = State()
        End Sub

        Private Function State() As String
            Return Convert.ToString(Read(), CultureInfo.InvariantCulture)
        End Function

        Private Sub Commit(form As Foxtable.Form)
            If State() = committed Then Return
            committed = State()
            WriteBound()
            Program.Fire(Definition, "ValueChanged", New ControlEventArgs(form, Me))
        End Sub

        Private Shared Sub Shown(action As Action)
            Try
                action()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub ShowBound()
            If bound Is Nothing OrElse BaseControl.IsDisposed Then Return
            Dim row = bound.Current
            Display(row?.Item(column))
            Apply()
        End Sub

        Private Sub WriteBound()
            Dim row = bound?.Current
            If row Is Nothing OrElse Equals(row(column), Read()) Then Return
            Try
                row(column) = Read()
            Catch ex As ArgumentException
                ShowBound()
            End Try
        End Sub

        Public Property [ReadOnly] As BooleanEnum
            Get
                Return If(readOnlyFlag, BooleanEnum.True, BooleanEnum.False)
            End Get
            Set(value As BooleanEnum)
                readOnlyFlag = value = BooleanEnum.True
                Apply()
            End Set
        End Property

        ''' <summary>Read-only when set so, or when the bound row is locked.</summary>
        Private Sub Apply()
            Dim locked = readOnlyFlag OrElse (bound IsNot Nothing AndAlso bound.Current IsNot Nothing AndAlso bound.Current.Locked)
            If TypeOf BaseControl Is WF.TextBoxBase Then
                CType(BaseControl, WF.TextBoxBase).ReadOnly = locked
            Else
                BaseControl.Enabled = Not locked
            End If
        End Sub

        Public Sub [Select]()
            BaseControl.Focus()
        End Sub
    End Class

    Public Class TextBox
        Inherits Control

        Friend Sub New(form As Foxtable.Form, def As XElement, bound As Foxtable.Table)
            MyBase.New(form, def, New WF.TextBox() With {.Width = 150, .UseSystemPasswordChar = def.@Password = "True"}, bound)
        End Sub
    End Class

    Public Class ComboBox
        Inherits Control

        Friend Sub New(form As Foxtable.Form, def As XElement, bound As Foxtable.Table)
            MyBase.New(form, def, New WF.ComboBox() With {.Width = 150}, bound)
            ComboList = def.@List
        End Sub

        Private ReadOnly Property Combo As WF.ComboBox
            Get
                Return BaseControl
            End Get
        End Property

        ''' <summary>The list offered, as "a|b|c".</summary>
        Public Property ComboList As String
            Get
                Return String.Join("|", Combo.Items.Cast(Of Object)())
            End Get
            Set(value As String)
                Combo.Items.Clear()
                If value <> "" Then Combo.Items.AddRange(value.Split("|"c))
            End Set
        End Property
    End Class

    Public Class NumericComboBox
        Inherits Control

        Friend Sub New(form As Foxtable.Form, def As XElement, bound As Foxtable.Table)
            MyBase.New(form, def, New WF.ComboBox() With {.Width = 150}, bound)
        End Sub

        Protected Overrides Function Read() As Object
            Dim number As Double
            Return If(Double.TryParse(BaseControl.Text, NumberStyles.Any, CultureInfo.CurrentCulture, number), CObj(number), Nothing)
        End Function
    End Class

    Public Class DateTimePicker
        Inherits Control

        Friend Sub New(form As Foxtable.Form, def As XElement, bound As Foxtable.Table)
            MyBase.New(form, def, New WF.DateTimePicker() With {.Width = 150, .ShowCheckBox = True, .Checked = False, .Format = DateTimePickerFormat.Short}, bound)
        End Sub

        Private ReadOnly Property Picker As WF.DateTimePicker
            Get
                Return BaseControl
            End Get
        End Property

        Protected Overrides Function Read() As Object
            Return If(Picker.Checked, CObj(Picker.Value.Date), Nothing)
        End Function

        Protected Overrides Sub Show(value As Object)
            If value IsNot Nothing Then Picker.Value = CDate(value)
            Picker.Checked = value IsNot Nothing
        End Sub
    End Class

    Public Class Button
        Inherits Control

        Friend Sub New(form As Foxtable.Form, def As XElement)
            MyBase.New(form, def, New WF.Button() With {.Text = If(def.@Text, def.@Name), .AutoSize = True})
            AddHandler BaseControl.Click, Sub() Program.Fire(def, "Click", New ControlEventArgs(form, Me))
        End Sub

        Public Sub PerformClick()
            CType(BaseControl, WF.Button).PerformClick()
        End Sub
    End Class

    ''' <summary>A table on a form: the main table itself (Of), a table of its own over a data
    ''' table named form_TableN (Over), or one whose data a handler sets.</summary>
    Public Class Table
        Inherits Control

        Friend Sub New(form As Foxtable.Form, def As XElement)
            MyBase.New(form, def, New Grid(def) With {.Dock = DockStyle.Fill})
            Dim table As Foxtable.Table
            If def.@Of IsNot Nothing Then
                table = Program.Tables(def.@Of)
            Else
                Dim data = If(def.@Over Is Nothing, New Foxtable.DataTable(New System.Data.DataTable(), Nothing), Program.DataTables(def.@Over))
                table = New Foxtable.Table(form.Name & "_" & Name, data)
                Program.Tables.Add(table.Name, table)
            End If
            CType(BaseControl, Grid).Table = table
        End Sub
    End Class

End Namespace
