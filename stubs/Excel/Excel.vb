' Stand-in for Microsoft Excel's interop assembly: there is no Excel and no COM here.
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
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(path As String) As Workbook
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Workbook
        Public Function Worksheets(index As Integer) As Worksheet
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Worksheet
        Public Sub PrintPreview()
            Throw New NotImplementedException()
        End Sub
    End Class

End Namespace
