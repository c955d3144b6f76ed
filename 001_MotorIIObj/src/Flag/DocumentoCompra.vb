Namespace Flag
    ''' <summary>
    ''' Flag purchase document: the base header with its lines as an array. The service inserts
    ''' the lines into the ERP document itself.
    ''' </summary>
    Public Class DocumentoCompra
        Inherits _DocumentoCompra

        Private _linhas As LinhaDocumentoCompra()

        Public Property Linhas() As LinhaDocumentoCompra()
            Get
                Return _linhas
            End Get
            Set(ByVal value As LinhaDocumentoCompra())
                _linhas = value
            End Set
        End Property

    End Class
End Namespace
