' Stand-in for the ERP's purchase entity classes (CmpBE100): plain property holders with the
' members the project calls. The ERP itself cannot be had here; this is not it.

Namespace CmpBE100

    Public Class CmpBEDocumentoCompra
        Public Property Tipodoc As String
        Public Property Serie As String
        Public Property CondPag As String
        Public Property ModoPag As String
        Public Property Nome As String
        Public Property Morada As String
        Public Property Localidade As String
        Public Property CodigoPostal As String
        Public Property LocalidadeCodigoPostal As String
        Public Property NumContribuinte As String
        Public Property Entidade As String
        Public Property Moeda As String
        Public Property LocalOperacao As String
        Public Property NumDocExterno As String
        Public Property TipoEntidade As String
        Public Property Utilizador As String
        Public Property ID As String
        Public Property NumDoc As Integer
        Public Property DataDoc As Date
        Public Property DataIntroducao As Date
        Public Property DataVenc As Date
        Public Property DescFornecedor As Single
        Public Property Cambio As Double
        Public Property CambioMAlt As Double
        Public Property CambioMBase As Double
        Public Property CamposUtil As New StdBE100.StdBECampos
        Public Property Linhas As New StdBE100.StdBEColeccao(Of CmpBELinhaDocumentoCompra)
    End Class

    Public Class CmpBELinhaDocumentoCompra
        Public Property Artigo As String
        Public Property Descricao As String
        Public Property Unidade As String
        Public Property CodIva As String
        Public Property Armazem As String
        Public Property CCustoCBL As String
        Public Property TipoLinha As String
        Public Property Quantidade As Double
        Public Property PrecUnit As Double
        Public Property TaxaIva As Double
        Public Property PercIvaDedutivel As Double
        Public Property CamposUtil As New StdBE100.StdBECampos
    End Class

End Namespace
