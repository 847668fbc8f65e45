' Stand-in for the Foxtable host's Excel report: XLS.Book fills an .xls template from the tables.
Imports System.IO
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Foxtable.Printing
    ''' <summary>Fills a report template, the work behind XLS.Book: a row whose first cell is
    ''' &lt;TableName&gt; repeats for each visible row of that table, and a cell holding [column]
    ''' takes that row's value.</summary>
    Public Class TemplateBook
        Private ReadOnly template As String
        Private book As HSSFWorkbook

        Public Sub New(template As String)
            Me.template = LocalPath(template)
        End Sub

        Private Shared Function LocalPath(name As String) As String
            Return name.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        Public Sub Build()
            Using stream = File.OpenRead(template)
                book = New HSSFWorkbook(stream)
            End Using
            For s = 0 To book.NumberOfSheets - 1
                Dim sheet = book.GetSheetAt(s)
                For i = sheet.LastRowNum To 0 Step -1
                    Dim marker = sheet.GetRow(i)?.GetCell(0)?.ToString()
                    If marker IsNot Nothing AndAlso marker.StartsWith("<") AndAlso marker.EndsWith(">") Then Repeat(sheet, i, Program.Tables(marker.Trim("<"c, ">"c)))
                Next
            Next
        End Sub

        Private Shared Sub Repeat(sheet As ISheet, index As Integer, table As Table)
            Dim template = sheet.GetRow(index)
            Dim texts = template.Cells.ToDictionary(Function(c) c.ColumnIndex, Function(c) c.ToString())
            Dim count = table.Rows.Count
            If count > 1 AndAlso index < sheet.LastRowNum Then sheet.ShiftRows(index + 1, sheet.LastRowNum, count - 1)
            If count = 0 Then sheet.RemoveRow(template)
            For k = 0 To count - 1
                Dim target = If(k = 0, template, sheet.CreateRow(index + k))
                Dim data = table.Rows(k)
                For Each t In texts
                    Dim cell = If(target.GetCell(t.Key), target.CreateCell(t.Key))
                    Dim field = Regex.Match(t.Value, "^\[(.+)\]$")
                    Dim value = If(t.Key = 0, "", If(field.Success, data(field.Groups(1).Value), t.Value))
                    If TypeOf value Is Double OrElse TypeOf value Is Integer Then cell.SetCellValue(CDbl(value)) Else cell.SetCellValue(Convert.ToString(value))
                Next
            Next
        End Sub

        Public Sub Save(path As String)
            path = LocalPath(path)
            Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            Using stream = File.Create(path)
                book.Write(stream)
            End Using
        End Sub
    End Class
End Namespace

Namespace Foxtable.XLS
    Public Class Book
        Inherits Printing.TemplateBook

        Public Sub New(template As String)
            MyBase.New(template)
        End Sub
    End Class
End Namespace
