' Stand-in for the ERP's base entity classes (BasBE100): plain property holders with the members
' the project calls. The ERP itself cannot be had here; this is not it.

Namespace BasBE100

    Public Class BasBECliente
        Public Property Cliente As String
        Public Property Nome As String
        Public Property NomeFiscal As String
        Public Property Morada As String
        Public Property Morada2 As String
        Public Property Localidade As String
        Public Property LocalidadeCodigoPostal As String
        Public Property CodigoPostal As String
        Public Property Telefone As String
        Public Property Fax As String
        Public Property NumContribuinte As String
        Public Property Pais As String
        Public Property ModoPag As String
        Public Property CondPag As String
        Public Property Moeda As String
        Public Property LocalOperacao As String
        Public Property TipoMercado As String
        Public Property TipoTerceiro As String
        Public Property PessoaSingular As Boolean
        Public Property DataCriacao As Date
        Public Property RegimeIvaReembolsos As Integer
        Public Property EfectuaRetencao As Boolean
        Public Property Limitecredito As Double
        Public Property CamposUtil As New StdBE100.StdBECampos
    End Class

    Public Class BasBEFornecedor
        Public Property Fornecedor As String
        Public Property Nome As String
        Public Property Morada As String
        Public Property Localidade As String
        Public Property CodigoPostal As String
        Public Property LocalidadeCodigoPostal As String
        Public Property Telefone As String
        Public Property Fax As String
        Public Property Pais As String
        Public Property NumContribuinte As String
        Public Property CondPag As String
        Public Property ModoPag As String
        Public Property Moeda As String
        Public Property TipoMercado As String
        Public Property LocalOperacao As String
        Public Property PessoaSingular As Boolean
        Public Property DataCriacao As Date
    End Class

    Public Class BasBEOutroTerceiro
        Public Property Terceiro As String
        Public Property Nome As String
        Public Property Morada As String
        Public Property Localidade As String
        Public Property LocalidadeCodigoPostal As String
        Public Property CodigoPostal As String
        Public Property Telefone As String
        Public Property Fax As String
        Public Property Pais As String
        Public Property NumContribuinte As String
        Public Property TipoEntidade As String
        Public Property NaturezaTerceiro As String
        Public Property Moeda As String
        Public Property EfectuaRetencao As Boolean
        Public Property EfectuaOutrasRetencoes As Boolean
    End Class

    Public Class BasBEOutraRetencao
        Public Property TipoEntidade As String
        Public Property Entidade As String
        Public Property TipoRendimento As String
        Public Property TipoEntidadeRetencao As String
        Public Property EntidadeRetencao As String
        Public Property PendenteAGerar As String
        Public Property PendenteAGerarEstorno As String
        Public Property Valor As Double
        Public Property TipoValor As Integer
        Public Property TipoPrazo As Integer
    End Class

    Public Class BasBEEntidadeAssociada
        Public Property TipoEntidade As String
        Public Property Entidade As String
        Public Property TipoEntidadeAssociada As String
        Public Property EntidadeAssociada As String
    End Class

    Public Class BasBEContaBancariaTerc
        Public Property Entidade As String
        Public Property TipoEntidade As String
        Public Property Conta As String
        Public Property Banco As String
        Public Property Balcao As String
        Public Property NumConta As String
        Public Property NIB As String
        Public Property IBAN As String
        Public Property SWIFT As String
        Public Property BIC As String
        Public Property [Default] As Boolean
    End Class

    Public Class BasBEArtigo
        Public Property Artigo As String
        Public Property Descricao As String
        Public Property UnidadeBase As String
        Public Property IVA As String
        Public Property TipoArtigo As String
        Public Property Marca As String
        Public Property Familia As String
        Public Property ArmazemSugestao As String
        Public Property SubFamilia As String
        Public Property Modelo As String
        Public Property CodBarras As String
        Public Property MovStock As String
        Public Property PercIncidenciaIVA As Double
        Public Property PercIvaDedutivel As Double
        Public Property Desconto As Double
        Public Property Anulado As Boolean
        Public Property DeduzIVA As Boolean
        Public Property SujeitoProRata As Boolean
        Public Property SujeitoDevolucao As Boolean
        Public Property SujeitoEcotaxa As Boolean
        Public Property SujeitoRetencao As Boolean
        Public Property TrataDimensao As Boolean
        Public Property TrataLotes As Boolean
        Public Property TrataNumerosSerie As Boolean
    End Class

    Public Class BasBEArtigoMoeda
        Public Property Artigo As String
        Public Property Moeda As String
        Public Property Unidade As String
        Public Property PVP1 As Double
        Public Property PVP2 As Double
        Public Property PVP3 As Double
        Public Property PVP4 As Double
        Public Property PVP5 As Double
        Public Property PVP6 As Double
    End Class

    Public Class BasBEMoeda
        Public Property Moeda As String
        Public Property Descricao As String
        Public Property Simbolo As String
        Public Property DataCambio As Date
        Public Property Compra As Double
        Public Property Venda As Double
    End Class

    Public Class BasBEPais
        Public Property Pais As String
        Public Property Descricao As String
    End Class

    Public Class BasBEIva
        Public Property IVA As String
        Public Property Descricao As String
        Public Property Taxa As Single
    End Class

    Public Class BasBEUnidade
        Public Property Unidade As String
        Public Property Descricao As String
        Public Property Arredondamento As Double
    End Class

    Public Class BasBETipoArtigo
        Public Property TipoArtigo As String
        Public Property TipoLinha As String
        Public Property Descricao As String
    End Class

    Public Class BasBEFamilia
        Public Property Familia As String
        Public Property Descricao As String
    End Class

    Public Class BasBESubFamilia
        Public Property SubFamilia As String
        Public Property Descricao As String
    End Class

    Public Class BasBEMarca
        Public Property Marca As String
        Public Property Descricao As String
    End Class

    Public Class BasBEModelo
        Public Property Modelo As String
        Public Property Descricao As String
        Public Property Marca As String
    End Class

    Public Class BasBELocalOperacao
        Public Property LocalOperacao As String
        Public Property Descricao As String
    End Class

    Public Class BasBETipoTerceiro
        Public Property TipoTerceiro As String
        Public Property Descricao As String
        Public Property Clientes As Boolean
        Public Property Fornecedores As Boolean
    End Class

    Public Class BasBECondPagamento
        Public Property CondPag As String
        Public Property Descricao As String
    End Class

    Public Class BasBEArtigoCliente
        Public Property Artigo As String
        Public Property Cliente As String
        Public Property DescricaoCli As String
    End Class

    Public Class BasBEArtigoFornecedor
        Public Property Artigo As String
        Public Property Fornecedor As String
        Public Property Descricao As String
        Public Property Referencia As String
        Public Property CodIva As String
        Public Property Unidade As String
        Public Property Moeda As String
        Public Property IvaIncluido As Boolean
        Public Property TaxaIva As Double
    End Class

    Public Class BasBEArtigoComponente
        Public Property Artigo As String
        Public Property Componente As String
        Public Property Armazem As String
        Public Property Localizacao As String
        Public Property Quantidade As Double
        Public Property Ordem As Integer
    End Class

    Public Class BasBENumeroSerie
        Public Property NumeroSerie As String
        Public Property Modulo As String
    End Class

End Namespace
