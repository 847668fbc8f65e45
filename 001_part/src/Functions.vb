Public Module ProjectFunctions
    ''' <summary>The project's function net20sp1: whether the running .NET is 2.0 SP1 (2.0.50727.1433) or later.</summary>
    Public Function net20sp1() As Boolean
        Return Environment.Version >= New Version(2, 0, 50727, 1433)
    End Function
End Module
