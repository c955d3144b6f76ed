' Stand-in for the ERP's sales entity classes (VndBE100): plain property holders with the members
' the project calls. The ERP itself cannot be had here; this is not it.

Namespace VndBE100

    Public Class VndBEDocumentoVenda
        Public Property Tipodoc As String
        Public Property Serie As String
        Public Property CondPag As String
        Public Property ModoPag As String
        Public Property Entidade As String
        Public Property Moeda As String
        Public Property Nome As String
        Public Property Morada As String
        Public Property Morada2 As String
        Public Property Localidade As String
        Public Property CodigoPostal As String
        Public Property LocalidadeCodigoPostal As String
        Public Property NumContribuinte As String
        Public Property MotivoEmissao As String
        Public Property RefDocOrig As String
        Public Property RefSerieDocOrig As String
        Public Property RefTipoDocOrig As String
        Public Property Requisicao As String
        Public Property TipoEntidade As String
        Public Property Seccao As String
        Public Property Morada2Fac As String
        Public Property CodigoPostalFac As String
        Public Property LocalidadeCodigoPostalFac As String
        Public Property LocalidadeFac As String
        Public Property MoradaFac As String
        Public Property NomeFac As String
        Public Property NumContribuinteFac As String
        Public Property EntidadeFac As String
        Public Property TipoEntidadeFac As String
        Public Property Utilizador As String
        Public Property NumDoc As Integer
        Public Property DataDoc As Date
        Public Property DataVenc As Date
        Public Property DescEntidade As Double
        Public Property Cambio As Double
        Public Property CambioMAlt As Double
        Public Property CambioMBase As Double
        Public Property HoraDefinida As Boolean
        Public Property CamposUtil As New StdBE100.StdBECampos
        Public Property Linhas As New StdBE100.StdBEColeccao(Of VndBELinhaDocumentoVenda)
    End Class

    Public Class VndBELinhaDocumentoVenda
        Public Property Artigo As String
        Public Property Descricao As String
        Public Property AnaliticaCBL As String
        Public Property TipoLinha As String
        Public Property CodIva As String
        Public Property Unidade As String
        Public Property Armazem As String
        Public Property Vendedor As String
        Public Property MovStock As String
        Public Property CCustoCBL As String
        Public Property RegimeIva As String
        Public Property Quantidade As Double
        Public Property PrecUnit As Double
        Public Property Desconto1 As Double
        Public Property Desconto2 As Double
        Public Property Desconto3 As Double
        Public Property DifPCMedio As Double
        Public Property PCM As Double
        Public Property DescontoComercial As Double
        Public Property PrecoLiquido As Double
        Public Property TotalIliquido As Double
        Public Property TotalIva As Double
        Public Property DataEntrega As Date
        Public Property DataStock As Date
        Public Property SujeitoRetencao As Boolean
        Public Property CamposUtil As New StdBE100.StdBECampos
        Public Property NumerosSerie As New StdBE100.StdBEColeccao(Of BasBE100.BasBENumeroSerie)
    End Class

    Public Class VndBEVendedor
        Public Property Vendedor As String
        Public Property Nome As String
        Public Property Morada As String
        Public Property Localidade As String
        Public Property CodigoPostal As String
        Public Property LocalidadeCodigoPostal As String
        Public Property Telefone As String
        Public Property Fax As String
        Public Property Email As String
        Public Property Telemovel As String
    End Class

    ''' <summary>A sales document type: PagarReceber is "P" for documents the company pays, "R" for those it receives.</summary>
    Public Class VndBETabVenda
        Public Property Documento As String
        Public Property PagarReceber As String
    End Class

End Namespace
