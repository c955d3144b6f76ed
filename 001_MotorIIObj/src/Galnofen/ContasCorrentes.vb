Namespace Galnofen
    ''' <summary>
    ''' Galnofen variant. It inherits the base current-account wrapper unchanged.
    ''' </summary>
    Public Class ContasCorrentes
        Inherits _ContasCorrentes

    End Class
End Namespace
