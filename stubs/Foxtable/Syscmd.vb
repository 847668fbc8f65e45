' Stand-in for the Foxtable host's built-in commands (Syscmd), acting on the main window's grid.
Namespace Foxtable

    Public Class Syscmd
        Public Class Sort
            Public Shared Sub Ascending()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub Descending()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub UnSort()
                Throw New NotImplementedException()
            End Sub
        End Class

        Public Class Filter
            Public Shared Sub Equal(exclude As Boolean)
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub Contains()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub StartsWith()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub EndsWith()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub Between()
                Throw New NotImplementedException()
            End Sub
        End Class

        Public Class Table
            Public Shared Sub ToggleSortAndFilter()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub ToggleSubtotalMode()
                Throw New NotImplementedException()
            End Sub
        End Class

        Public Class Project
            Public Shared Sub Save()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub [Exit]()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub Initialize()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub SwitchUser()
                Throw New NotImplementedException()
            End Sub

            Public Shared Sub Users()
                Throw New NotImplementedException()
            End Sub
        End Class
    End Class

End Namespace
