Namespace Flag
    ''' <summary>
    ''' Flag purchase line. It adds nothing to the base line.
    ''' </summary>
    Public Class LinhaDocumentoCompra
        Inherits _LinhaDocumentoCompra
    End Class
End Namespace
