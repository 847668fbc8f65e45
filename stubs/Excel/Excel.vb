' Stand-in for Microsoft Excel's interop assembly: there is no Excel and no COM here. It opens the
' .xls with NPOI, and its print preview writes the sheet's cells, row by row, to standard output.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    Public Interface Application
        Property Visible As Boolean
        ReadOnly Property Workbooks As Workbooks
        Sub Quit()
    End Interface

    Public Class ApplicationClass
        Implements Application
        Public Property Visible As Boolean Implements Application.Visible
        Public ReadOnly Property Workbooks As New Workbooks() Implements Application.Workbooks

        Public Sub Quit() Implements Application.Quit
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(path As String) As Workbook
            Using stream = File.OpenRead(path.Replace("\"c, IO.Path.DirectorySeparatorChar))
                Return New Workbook(New HSSFWorkbook(stream))
            End Using
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly book As IWorkbook

        Friend Sub New(book As IWorkbook)
            Me.book = book
        End Sub

        ''' <summary>The sheet at that position, counted from 1.</summary>
        Public Function Worksheets(index As Integer) As Worksheet
            Return New Worksheet(book.GetSheetAt(index - 1))
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly sheet As ISheet

        Friend Sub New(sheet As ISheet)
            Me.sheet = sheet
        End Sub

        Public Sub PrintPreview()
            For i = 0 To sheet.LastRowNum
                Dim row = sheet.GetRow(i)
                If row IsNot Nothing Then Console.WriteLine(String.Join(vbTab, row.Cells.Select(Function(c) c.ToString())))
            Next
        End Sub
    End Class

End Namespace
