' Stand-in for the Foxtable host's tables: DataTable and DataRow (the data), Table and Row (a view
' of it, as a grid shows it), and the store, which stands in for the Access database engine: each
' data source is kept in a DataSet XML file.
Imports System.Data
Imports System.IO
Imports SD = System.Data

Namespace Foxtable

    Public Class DataCol
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class DataCols
        Private ReadOnly table As SD.DataTable

        Friend Sub New(table As SD.DataTable)
            Me.table = table
        End Sub

        Public Sub Add(name As String, type As Type, expression As String)
            table.Columns.Add(name, type, expression)
        End Sub
    End Class

    Public Class DataRow
        Friend ReadOnly Base As SD.DataRow

        Friend Sub New(base As SD.DataRow)
            Me.Base = base
        End Sub

        Default Public Property Item(col As String) As Object
            Get
                Dim value = Base(col)
                Return If(value Is DBNull.Value, Nothing, value)
            End Get
            Set(value As Object)
                Base(col) = If(value, DBNull.Value)
            End Set
        End Property

        Public Function IsNull(col As String) As Boolean
            Return Base.IsNull(col)
        End Function

        ''' <summary>The value as last saved or loaded; Nothing for a row not saved yet.</summary>
        Public ReadOnly Property Original(col As String) As Object
            Get
                If Not Base.HasVersion(DataRowVersion.Original) Then Return Nothing
                Dim value = Base(col, DataRowVersion.Original)
                Return If(value Is DBNull.Value, Nothing, value)
            End Get
        End Property
    End Class

    Public Class Row
        Inherits DataRow

        Friend Sub New(base As SD.DataRow)
            MyBase.New(base)
        End Sub

        Public Property Locked As Boolean
            Get
                ' A row of a table with no lock column (a statistics table) is not locked.
                Return Base.Table.Columns.Contains("_Locked") AndAlso Item("_Locked") = True
            End Get
            Set(value As Boolean)
                Item("_Locked") = value
            End Set
        End Property

        Public Sub Save()
            Program.DataTableOf(Base.Table).SaveRows({Base})
        End Sub

        Public Sub Reject()
            Base.RejectChanges()
        End Sub

        Public Sub Delete()
            Base.Delete()
        End Sub
    End Class

    Public Class DataTable
        Friend ReadOnly Base As SD.DataTable
        Friend ReadOnly Definition As XElement
        Friend Store As Store

        Friend Sub New(base As SD.DataTable, definition As XElement)
            Me.Base = base
            Me.Definition = definition
            AddHandler base.ColumnChanged, Sub(sender, e)
                                               If Program.Quiet Then Return
                                               If e.Row.HasVersion(DataRowVersion.Proposed) Then pending.Add(Tuple.Create(e.Row, e.Column.ColumnName)) Else ColChanged(e.Row, e.Column.ColumnName)
                                           End Sub
            AddHandler base.RowChanged, Sub(sender, e)
                                            For Each p In pending.Where(Function(x) x.Item1 Is e.Row).ToList()
                                                pending.Remove(p)
                                                ColChanged(p.Item1, p.Item2)
                                            Next
                                        End Sub
        End Sub

        ''' <summary>Edits made in a grid are pending until the row's edit ends: DataColChanged comes then.</summary>
        Private ReadOnly pending As New List(Of Tuple(Of SD.DataRow, String))

        Private Sub ColChanged(row As SD.DataRow, col As String)
            Program.Fire(Definition, "DataColChanged", New DataColEventArgs(New DataCol(col), New DataRow(row)))
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Base.TableName
            End Get
        End Property

        Public ReadOnly Property DataCols As DataCols
            Get
                Return New DataCols(Base)
            End Get
        End Property

        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return Base.Select().Select(Function(r) New DataRow(r)).ToList()
            End Get
        End Property

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim rows = Base.Select(filter, sort)
            Return If(index < rows.Length, New DataRow(rows(index)), Nothing)
        End Function

        Public Sub DeleteFor(filter As String)
            For Each r In Base.Select(filter)
                r.Delete()
            Next
        End Sub

        Public Function GetComboListString(col As String) As String
            Return String.Join("|", Base.Select().Where(Function(r) Not r.IsNull(col)).Select(Function(r) r(col).ToString()).Where(Function(s) s <> "").Distinct())
        End Function

        Public Sub Save()
            SaveRows(Changed())
        End Sub

        ''' <summary>The rows added, changed or deleted since the last save.</summary>
        Friend Function Changed() As SD.DataRow()
            Return Base.Select("", "", DataViewRowState.Added Or DataViewRowState.ModifiedCurrent Or DataViewRowState.Deleted)
        End Function

        ''' <summary>Raises BeforeSaveDataRow for each added or changed row, then writes the rows to the store.</summary>
        Friend Sub SaveRows(rows As IList(Of SD.DataRow))
            For Each r In rows.ToList()
                If r.RowState = DataRowState.Added OrElse r.RowState = DataRowState.Modified Then
                    Program.Fire(Definition, "BeforeSaveDataRow", New DataRowEventArgs(New DataRow(r)))
                End If
            Next
            If Store IsNot Nothing Then Store.Write(Base, rows)
            For Each r In rows.Where(Function(x) x.RowState <> DataRowState.Detached).ToList()
                r.AcceptChanges()
            Next
        End Sub
    End Class

    ''' <summary>One file of the stand-in for the Access database engine: a DataSet XML file holding
    ''' every row of its tables, including those an inner table's filter did not load.</summary>
    Friend Class Store
        Friend ReadOnly Path As String
        Private ReadOnly data As New DataSet("Store")

        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        Friend Sub AddTable(live As SD.DataTable)
            Dim t = live.Clone()
            For Each c In t.Columns.Cast(Of DataColumn)().Where(Function(x) x.Expression <> "").ToList()
                t.Columns.Remove(c)
            Next
            For Each c As DataColumn In t.Columns
                c.AutoIncrement = False
            Next
            t.PrimaryKey = {t.Columns("_Identify")}
            data.Tables.Add(t)
        End Sub

        ''' <summary>Reads the file, or makes it with empty tables when it is missing.</summary>
        Friend Sub Open()
            For Each t As SD.DataTable In data.Tables
                t.Clear()
            Next
            If File.Exists(Path) Then
                data.ReadXml(Path, XmlReadMode.IgnoreSchema)
                data.AcceptChanges()
            Else
                data.WriteXml(Path)
            End If
        End Sub

        ''' <summary>Copies the stored rows that pass the filter into the live table, and makes its
        ''' auto-numbers continue after the highest stored value.</summary>
        Friend Sub Load(live As SD.DataTable, filter As String)
            Dim stored = data.Tables(live.TableName)
            For Each c As DataColumn In live.Columns
                If c.AutoIncrement Then
                    Dim max = stored.Compute("Max([" & c.ColumnName & "])", "")
                    c.AutoIncrementSeed = If(max Is DBNull.Value, 1, CLng(max) + 1)
                End If
            Next
            For Each r In stored.Select(filter, "_Identify")
                live.LoadDataRow(live.Columns.Cast(Of DataColumn)().Select(Function(c) If(stored.Columns.Contains(c.ColumnName), r(c.ColumnName), Nothing)).ToArray(), True)
            Next
        End Sub

        ''' <summary>Puts the given live rows (added, changed or deleted) into the store and writes the file.</summary>
        Friend Sub Write(live As SD.DataTable, rows As IEnumerable(Of SD.DataRow))
            Dim stored = data.Tables(live.TableName)
            For Each r In rows
                If r.RowState = DataRowState.Deleted Then
                    Dim old = stored.Rows.Find(r("_Identify", DataRowVersion.Original))
                    If old IsNot Nothing Then stored.Rows.Remove(old)
                ElseIf r.RowState <> DataRowState.Detached Then
                    Dim s = stored.Rows.Find(r("_Identify"))
                    Dim isNew = s Is Nothing
                    If isNew Then s = stored.NewRow()
                    For Each c As DataColumn In stored.Columns
                        s(c.ColumnName) = r(c.ColumnName)
                    Next
                    If isNew Then stored.Rows.Add(s)
                End If
            Next
            data.AcceptChanges()
            data.WriteXml(Path)
        End Sub
    End Class

End Namespace
