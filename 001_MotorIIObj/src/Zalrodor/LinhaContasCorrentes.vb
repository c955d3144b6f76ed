Namespace Zalrodor
    ''' <summary>
    ''' Zalrodor variant of the current-account line. It adds nothing to the base.
    ''' </summary>
    Public Class LinhaContasCorrentes
        Inherits _LinhaContasCorrentes
    End Class
End Namespace
