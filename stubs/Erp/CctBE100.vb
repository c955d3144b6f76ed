' Stand-in for the ERP's current-account entity classes (CctBE100): plain property holders with
' the members the project calls. The ERP itself cannot be had here; this is not it.

Namespace CctBE100

    Public Class CctBEPendente
        Public Property Tipodoc As String
        Public Property Serie As String
        Public Property TipoEntidade As String
        Public Property Entidade As String
        Public Property ModoPag As String
        Public Property CodIva As String
        Public Property Moeda As String
        Public Property TipoEntidadeComercial As String
        Public Property EntidadeComercial As String
        Public Property Modulo As String
        Public Property TipoConta As String
        Public Property TipoLancamento As String
        Public Property Estado As String
        Public Property ContaCBL As String
        Public Property IDHistorico As String
        Public Property NumDoc As Integer
        Public Property DataIntroducao As Date
        Public Property DataDoc As Date
        Public Property DataVenc As Date
        Public Property ValorOrig As Double
        Public Property ValorPendente As Double
        Public Property ValorTotal As Double
        Public Property TotalIva As Double
        Public Property Cambio As Double
        Public Property CambioMAlt As Double
        Public Property CambioMBase As Double
        Public Property CamposUtil As New StdBE100.StdBECampos
        Public Property Linhas As New StdBE100.StdBEColeccao(Of CctBELinhaPendente)
        Public Property Retencoes As New CctBEResumoRetencoes
    End Class

    Public Class CctBELinhaPendente
        Public Property ItemCod As String
        Public Property Descricao As String
        Public Property CodIva As String
        Public Property CBLContaLigacaoCentrosCusto As String
        Public Property CBLContaLigacaoAnalitica As String
        Public Property CBLContaLigacaoEconomica As String
        Public Property CBLContaLigacaoFuncional As String
        Public Property CBLContaLigacaoGeral As String
        Public Property CBLContaLigacaoOrganica As String
        Public Property Incidencia As Double
        Public Property Total As Double
        Public Property ValorIva As Double
        Public Property TaxaProRata As Double
        Public Property PercIvaDedutivel As Double
        Public Property CamposUtil As New StdBE100.StdBECampos

        ''' <summary>A copy of the line with its own user fields.</summary>
        Public Function Clone() As CctBELinhaPendente
            Return StdBE100.Copia.Duplica(Me)
        End Function
    End Class

    Public Class CctBEDocumentoLiq
        Public Property Entidade As String
        Public Property Tipodoc As String
        Public Property Serie As String
        Public Property Moeda As String
        Public Property ModoPag As String
        Public Property TipoEntidade As String
        Public Property Utilizador As String
        Public Property NumDoc As Integer
        Public Property DataDoc As Date
        Public Property ValorRec As Double
        Public Property ValorDesconto As Double
        Public Property LinhasLiquidacao As New StdBE100.StdBEColeccao(Of CctBELinhaLiq)
    End Class

    Public Class CctBELinhaLiq
        Public Property NumDocOrig As String
        Public Property SerieOrig As String
        Public Property TipoDocOrig As String
        Public Property ModuloOrig As String
        Public Property FilialOrig As String
        Public Property Entidade As String
        Public Property MoedaDocOrig As String
        Public Property TipoEntidade As String
        Public Property TipoConta As String
        Public Property Estado As String
        Public Property IDHistorico As String
        Public Property DataDoc As Date
        Public Property NumPrestacao As Integer
        Public Property NumDocOrigInt As Integer
        Public Property MoedaDaUEMDocOrig As Boolean
        Public Property ValorRec As Double
        Public Property ValorDesconto As Double
        Public Property ValorRecMoedaOrig As Double
        Public Property CambioDocOrig As Double
        Public Property CambioMBaseDocOrig As Double
        Public Property CambioMAltDocOrig As Double
        Public Property ValorOrig As Double
        Public Property ValorPend As Double
        Public Property ValorDescMoedaOrig As Double
    End Class

    ''' <summary>One withholding worked out for a document: its income type, base and amount.</summary>
    Public Class CctBEResumoRetencao
        Public Property TipoRendimento As String
        Public Property Incidencia As Double
        Public Property Valor As Double
    End Class

    Public Class CctBEResumoRetencoes
        Inherits StdBE100.StdBEColeccao(Of CctBEResumoRetencao)
    End Class

    ''' <summary>The state a settlement line takes for one account type.</summary>
    Public Class CctBEContaEstadoCCT
        Public Property TipoConta As String
        Public Property Estado As String
    End Class

    Public Class CctBEContasEstadosCCT
        Inherits StdBE100.StdBEColeccao(Of CctBEContaEstadoCCT)
    End Class

    ''' <summary>A current-account document type with the states of its accounts.</summary>
    Public Class CctBETabCCorrente
        Public Property Documento As String
        Public Property ContasEstado As New CctBEContasEstadosCCT
    End Class

End Namespace
