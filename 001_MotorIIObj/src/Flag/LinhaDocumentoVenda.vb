Namespace Flag
    ''' <summary>
    ''' Flag sales line. It adds nothing to the base line.
    ''' </summary>
    Public Class LinhaDocumentoVenda
        Inherits _LinhaDocumentoVenda
    End Class
End Namespace
