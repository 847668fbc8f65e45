' Stand-in for the Foxtable host's grouped statistics: GroupTableBuilder sums a table's rows by
' groups (a date column by day, month or year), with share and growth columns on request, and
' fxDataSource joins two such results by a key.
Imports SD = System.Data

Namespace Foxtable

    Public Class fxDataSource
        Friend ReadOnly Base As SD.DataTable

        Friend Sub New(base As SD.DataTable)
            Me.Base = base
        End Sub

        ''' <summary>Joins the other's rows and columns by key, keeping keys found in either.</summary>
        Public Sub Combine(key As String, other As fxDataSource, otherKey As String)
            Dim added = other.Base.Columns.Cast(Of SD.DataColumn)().Where(Function(c) c.ColumnName <> otherKey).ToList()
            For Each c In added
                Base.Columns.Add(c.ColumnName, c.DataType)
            Next
            For Each r As SD.DataRow In other.Base.Rows
                Dim target = Base.Select().FirstOrDefault(Function(x) Equals(x(key), r(otherKey)))
                If target Is Nothing Then
                    target = Base.NewRow()
                    target(key) = r(otherKey)
                    Base.Rows.Add(target)
                End If
                For Each c In added
                    target(c.ColumnName) = r(c)
                Next
            Next
        End Sub
    End Class

    Public Class GroupTableBuilder
        Private ReadOnly name As String
        Private ReadOnly source As DataTable
        Public ReadOnly Property Groups As New GroupDefs()
        Public ReadOnly Property Totals As New TotalDefs()
        ''' <summary>Adds the share of each row within its first-level group.</summary>
        Public Property GroupProportion As Boolean
        ''' <summary>Adds the growth against the same period a year before.</summary>
        Public Property SamePeriodGrowth As Boolean
        ''' <summary>Adds the growth against the period before.</summary>
        Public Property CircleGrowth As Boolean

        Public Sub New(name As String, source As DataTable)
            Me.name = name
            Me.source = source
        End Sub

        ''' <summary>Makes the table, reachable by Tables and DataTables.</summary>
        Public Sub Build()
            Dim data As New DataTable(BuildDataSource().Base, Nothing)
            Program.DataTables.Add(name, data)
            Program.Tables.Add(name, New Table(name, data))
        End Sub

        Public Function BuildDataSource() As fxDataSource
            Dim result As New SD.DataTable(name)
            Dim keys As New List(Of KeyValuePair(Of String, Func(Of SD.DataRow, Object)))
            Dim periodOf As Func(Of SD.DataRow, Date) = Nothing, previous As Func(Of Date, Date) = Nothing
            For Each g In Groups.Defs
                Dim col = g.Key
                If source.Base.Columns(col).DataType IsNot GetType(Date) Then
                    keys.Add(New KeyValuePair(Of String, Func(Of SD.DataRow, Object))(col, Function(r) r(col)))
                    result.Columns.Add(col, source.Base.Columns(col).DataType)
                    Continue For
                End If
                Dim day As Func(Of SD.DataRow, Object) = Function(r) If(r.IsNull(col), DBNull.Value, CObj(CDate(r(col)).Date))
                If g.Value = "日" Then
                    keys.Add(New KeyValuePair(Of String, Func(Of SD.DataRow, Object))(col, day))
                    result.Columns.Add(col, GetType(Date))
                    periodOf = Function(r) r(col)
                    previous = Function(d) d.AddDays(-1)
                Else
                    keys.Add(New KeyValuePair(Of String, Func(Of SD.DataRow, Object))("年", Function(r) If(r.IsNull(col), DBNull.Value, CObj(CDate(r(col)).Year))))
                    result.Columns.Add("年", GetType(Integer))
                    periodOf = Function(r) New Date(r("年"), If(r.Table.Columns.Contains("月"), r("月"), 1), 1)
                    previous = Function(d) d.AddYears(-1)
                    If g.Value = "月" Then
                        keys.Add(New KeyValuePair(Of String, Func(Of SD.DataRow, Object))("月", Function(r) If(r.IsNull(col), DBNull.Value, CObj(CDate(r(col)).Month))))
                        result.Columns.Add("月", GetType(Integer))
                        previous = Function(d) d.AddMonths(-1)
                    End If
                End If
            Next
            For Each t In Totals.Defs
                result.Columns.Add(t.Name, GetType(Double))
            Next
            For Each grp In source.Base.Select().GroupBy(Function(r) String.Join(ChrW(1), keys.Select(Function(k) Convert.ToString(k.Value(r)))))
                Dim row = result.NewRow()
                For Each k In keys
                    row(k.Key) = k.Value(grp.First())
                Next
                For Each t In Totals.Defs
                    row(t.Name) = grp.Sum(Function(r) If(r.IsNull(t.Col), 0, CDbl(r(t.Col))))
                Next
                result.Rows.Add(row)
            Next
            result.DefaultView.Sort = String.Join(",", keys.Select(Function(k) "[" & k.Key & "]"))
            result = result.DefaultView.ToTable()
            AddShareAndGrowth(result, keys.Select(Function(k) k.Key).ToList(), periodOf, previous)
            Return New fxDataSource(result)
        End Function

        Private Sub AddShareAndGrowth(result As SD.DataTable, keys As List(Of String), periodOf As Func(Of SD.DataRow, Date), previous As Func(Of Date, Date))
            Dim rows = result.Select()
            Dim first = keys.First()
            Dim others = If(periodOf Is Nothing, keys, keys.Where(Function(k) k <> "年" AndAlso k <> "月" AndAlso result.Columns(k).DataType IsNot GetType(Date)).ToList())
            Dim place As Func(Of SD.DataRow, Date, String) = Function(r, d) String.Join(ChrW(1), others.Select(Function(k) Convert.ToString(r(k)))) & ChrW(1) & d.ToString("s")
            Dim byPlace = If(periodOf Is Nothing, Nothing, rows.Where(Function(r) Not r.IsNull(keys.Last())).ToDictionary(Function(r) place(r, periodOf(r))))
            For Each t In Totals.Defs.Where(Function(d) d.Growth)
                Dim col = t.Name
                Dim growth = Sub(suffix As String, before As Func(Of Date, Date))
                                 result.Columns.Add(col & suffix, GetType(Double))
                                 For Each r In rows.Where(Function(x) Not x.IsNull(keys.Last()))
                                     Dim prev As SD.DataRow = Nothing
                                     If byPlace.TryGetValue(place(r, before(periodOf(r))), prev) AndAlso CDbl(prev(col)) <> 0 Then r(col & suffix) = (CDbl(r(col)) - prev(col)) / prev(col)
                                 Next
                             End Sub
                If GroupProportion Then
                    result.Columns.Add(col & "_占比", GetType(Double))
                    For Each r In rows
                        Dim total = rows.Where(Function(x) Equals(x(first), r(first))).Sum(Function(x) CDbl(x(col)))
                        If total <> 0 Then r(col & "_占比") = r(col) / total
                    Next
                End If
                If SamePeriodGrowth AndAlso periodOf IsNot Nothing Then growth("_同比", Function(d) d.AddYears(-1))
                If CircleGrowth AndAlso periodOf IsNot Nothing Then growth("_环比", previous)
            Next
        End Sub
    End Class

    Public Class GroupDefs
        Friend ReadOnly Defs As New List(Of KeyValuePair(Of String, String))

        ''' <summary>Groups by the column; a date column by day unless told "年" or "月".</summary>
        Public Sub AddDef(col As String, Optional dateGroup As String = "日")
            Defs.Add(New KeyValuePair(Of String, String)(col, dateGroup))
        End Sub
    End Class

    Public Class TotalDefs
        Friend ReadOnly Defs As New List(Of (Col As String, Name As String, Growth As Boolean))

        Public Sub AddDef(col As String, Optional newName As String = Nothing)
            Defs.Add((col, If(newName, col), False))
        End Sub

        ''' <summary>A sum that also gets the share and growth columns.</summary>
        Public Sub AddDef(col As String, withGrowth As Boolean)
            Defs.Add((col, col, withGrowth))
        End Sub
    End Class

End Namespace
