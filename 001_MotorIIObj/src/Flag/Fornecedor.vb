Namespace Flag
    ''' <summary>
    ''' Flag supplier. It adds nothing to the base supplier.
    ''' </summary>
    Public Class Fornecedor
        Inherits _Fornecedor
    End Class
End Namespace
