' Stand-in for the Foxtable host's Excel report: XLS.Book fills an .xls template from the tables.
Namespace Foxtable.Printing
    ''' <summary>Fills a report template: the work behind XLS.Book.</summary>
    Public Class TemplateBook
        Protected ReadOnly Template As String

        Public Sub New(template As String)
            Me.Template = template
        End Sub

        Public Sub Build()
            Throw New NotImplementedException()
        End Sub

        Public Sub Save(path As String)
            Throw New NotImplementedException()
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
