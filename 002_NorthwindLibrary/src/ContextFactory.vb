Public Class ContextFactory

    ''' <summary>
    ''' Returns a context on the connection string named in the application configuration file.
    ''' </summary>
    Public Shared Function ObtainContext() As NorthwindOAEntityDiagrams
        Return New NorthwindOAEntityDiagrams()
    End Function

End Class
