' Stand-in for the Foxtable host's Table: a view of a DataTable with its own filter, sort and
' current row, as a grid of the main window or of a form shows it.
Imports System.Data
Imports SD = System.Data

Namespace Foxtable

    Public Class Table
        Public ReadOnly Property Name As String
        Friend ReadOnly Binding As New BindingSource()
        Friend DataTable As DataTable
        Friend ReadOnly Checked As New HashSet(Of SD.DataRow)
        Private filterText As String = ""
        Private filterOn As Boolean = True
        Private ReadOnly shownAnyway As New List(Of Object)

        Friend Sub New(name As String, data As DataTable)
            Me.Name = name
            Connect(data)
        End Sub

        Friend Sub Connect(data As DataTable)
            DataTable = data
            Binding.DataSource = New DataView(data.Base)
            Checked.Clear()
        End Sub

        Public ReadOnly Property Rows As Rows
            Get
                Return New Rows(Me)
            End Get
        End Property

        Public Function AddNew() As Row
            Return Rows.AddNew(1)
        End Function

        Public ReadOnly Property Current As Row
            Get
                Dim view = TryCast(Binding.Current, DataRowView)
                Return If(view Is Nothing, Nothing, New Row(view.Row))
            End Get
        End Property

        ''' <summary>Makes a row added by code current; as the host does, it shows even where the
        ''' filter would hide it (then or after its values change), until the filter is set again.</summary>
        Friend Sub MakeCurrent(row As SD.DataRow)
            If filterOn AndAlso filterText <> "" Then
                shownAnyway.Add(row("_Identify"))
                Refilter()
            End If
            For i = 0 To Binding.Count - 1
                If CType(Binding(i), DataRowView).Row Is row Then Binding.Position = i
            Next
        End Sub

        Private Sub Refilter()
            Dim anyway = If(shownAnyway.Count = 0, "", " Or [_Identify] In (" & String.Join(",", shownAnyway) & ")")
            Binding.Filter = If(filterOn AndAlso filterText <> "", "(" & filterText & ")" & anyway, "")
        End Sub

        Public Property Filter As String
            Get
                Return filterText
            End Get
            Set(value As String)
                filterText = If(value, "")
                filterOn = True
                shownAnyway.Clear()
                Refilter()
            End Set
        End Property

        Friend Property Sort As String
            Get
                Return CType(Binding.List, DataView).Sort
            End Get
            Set(value As String)
                CType(Binding.List, DataView).Sort = value
            End Set
        End Property

        Public Property ApplyFilter As Boolean
            Get
                Return filterOn
            End Get
            Set(value As Boolean)
                filterOn = value
                shownAnyway.Clear()
                Refilter()
            End Set
        End Property

        Public Function GetCheckedRows() As List(Of Row)
            Return Checked.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.RowState <> DataRowState.Detached).Select(Function(r) New Row(r)).ToList()
        End Function

        Public WriteOnly Property DataSource As fxDataSource
            Set(value As fxDataSource)
                value.Base.TableName = Name
                Dim data As New DataTable(value.Base, Nothing)
                Program.DataTables.Add(Name, data)
                Connect(data)
            End Set
        End Property
    End Class

    Public Class Rows
        Private ReadOnly table As Table

        Friend Sub New(table As Table)
            Me.table = table
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return table.Binding.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(CType(table.Binding(index), DataRowView).Row)
            End Get
        End Property

        ''' <summary>Adds n rows, makes the last one current and returns it.</summary>
        Public Function AddNew(n As Integer) As Row
            Dim base = table.DataTable.Base
            Dim row As SD.DataRow = Nothing
            For i = 1 To n
                row = base.NewRow()
                base.Rows.Add(row)
            Next
            table.MakeCurrent(row)
            Return New Row(row)
        End Function
    End Class

End Namespace
