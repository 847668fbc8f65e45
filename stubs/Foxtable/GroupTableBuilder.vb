' Stand-in for the Foxtable host's grouped statistics: GroupTableBuilder and fxDataSource.
Imports SD = System.Data

Namespace Foxtable

    Public Class fxDataSource
        Friend ReadOnly Base As SD.DataTable

        Friend Sub New(base As SD.DataTable)
            Me.Base = base
        End Sub

        Public Sub Combine(key As String, other As fxDataSource, otherKey As String)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class GroupTableBuilder
        Public ReadOnly Property Groups As New GroupDefs()
        Public ReadOnly Property Totals As New TotalDefs()
        Public Property GroupProportion As Boolean
        Public Property SamePeriodGrowth As Boolean
        Public Property CircleGrowth As Boolean

        Public Sub New(name As String, source As DataTable)
        End Sub

        Public Sub Build()
            Throw New NotImplementedException()
        End Sub

        Public Function BuildDataSource() As fxDataSource
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class GroupDefs
        Public Sub AddDef(col As String, Optional dateGroup As String = "日")
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class TotalDefs
        Public Sub AddDef(col As String, Optional newName As String = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub AddDef(col As String, withGrowth As Boolean)
            Throw New NotImplementedException()
        End Sub
    End Class

End Namespace
