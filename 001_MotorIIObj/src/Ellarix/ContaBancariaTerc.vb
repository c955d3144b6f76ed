Namespace Ellarix
    ''' <summary>
    ''' Ellarix third-party bank account. It adds nothing to the base account.
    ''' </summary>
    Public Class ContaBancariaTerc
        Inherits _ContaBancariaTerc
    End Class
End Namespace
