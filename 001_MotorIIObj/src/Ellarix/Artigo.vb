Namespace Ellarix
    ''' <summary>
    ''' Item row of the Ellarix reads. It wraps no ERP object: its Decoration texts are the Artigo
    ''' columns that Artigos.Ellarix selects and groups by, in that order.
    ''' </summary>
    Public Class Artigo
        ''' <summary>
        ''' Each field backs one property and is changed only through it. The Doubles start at 0,
        ''' the Boolean at False and the Strings at Nothing until a value is assigned. Nothing in
        ''' this class passes the values on to any ERP object.
        ''' </summary>
        Private _stkActual As Double
        Private _precoCustoMedio As Double
        Private _modelo As String
        Private _subFamilia As String
        Private _tratamentoSeries As Boolean
        Private _artigo As String
        Private _descricao As String
        Private _unidadeBase As String
        Private _iva As String
        Private _tipoArtigo As String
        Private _marca As String
        Private _familia As String
        Private _armazem As String

        ''' <summary>
        ''' The Decoration text, not the property name, names the column in the query. Where the
        ''' column's name differs from the property's, the text aliases it with "as", as
        ''' PrecoCustoMedio and Armazem do below.
        ''' </summary>
        <Decoration("StkActual")>
        Public Property StkActual() As Double
            Get
                Return _stkActual
            End Get
            Set(ByVal value As Double)
                _stkActual = value
            End Set
        End Property

        ''' <summary>
        ''' PCMedio is aliased to this property's name, so the result column carries the same name
        ''' as the property it belongs to.
        ''' </summary>
        <Decoration("PCMedio as PrecoCustoMedio")>
        Public Property PrecoCustoMedio() As Double
            Get
                Return _precoCustoMedio
            End Get
            Set(ByVal value As Double)
                _precoCustoMedio = value
            End Set
        End Property

        <Decoration("Modelo")>
        Public Property Modelo() As String
            Get
                Return _modelo
            End Get
            Set(ByVal value As String)
                _modelo = value
            End Set
        End Property

        <Decoration("SubFamilia")>
        Public Property SubFamilia() As String
            Get
                Return _subFamilia
            End Get
            Set(ByVal value As String)
                _subFamilia = value
            End Set
        End Property

        ''' <summary>
        ''' This is a plain Boolean. No "S"/"N" conversion is made here, unlike
        ''' Flag.Artigo.MovStock.
        ''' </summary>
        <Decoration("TratamentoSeries")>
        Public Property TratamentoSeries() As Boolean
            Get
                Return _tratamentoSeries
            End Get
            Set(ByVal value As Boolean)
                _tratamentoSeries = value
            End Set
        End Property

        ''' <summary>
        ''' The column is qualified with its table so it stays unambiguous if the query joins
        ''' another table with an Artigo column. It is then aliased back to the bare name.
        ''' </summary>
        <Decoration("Artigo.Artigo as Artigo")>
        Public Property Artigo() As String
            Get
                Return _artigo
            End Get
            Set(ByVal value As String)
                _artigo = value
            End Set
        End Property

        <Decoration("Descricao")>
        Public Property Descricao() As String
            Get
                Return _descricao
            End Get
            Set(ByVal value As String)
                _descricao = value
            End Set
        End Property

        <Decoration("UnidadeBase")>
        Public Property UnidadeBase() As String
            Get
                Return _unidadeBase
            End Get
            Set(ByVal value As String)
                _unidadeBase = value
            End Set
        End Property

        <Decoration("IVA")>
        Public Property IVA() As String
            Get
                Return _iva
            End Get
            Set(ByVal value As String)
                _iva = value
            End Set
        End Property

        <Decoration("TipoArtigo")>
        Public Property TipoArtigo() As String
            Get
                Return _tipoArtigo
            End Get
            Set(ByVal value As String)
                _tipoArtigo = value
            End Set
        End Property

        <Decoration("Marca")>
        Public Property Marca() As String
            Get
                Return _marca
            End Get
            Set(ByVal value As String)
                _marca = value
            End Set
        End Property

        <Decoration("Familia")>
        Public Property Familia() As String
            Get
                Return _familia
            End Get
            Set(ByVal value As String)
                _familia = value
            End Set
        End Property

        ''' <summary>
        ''' ArmazemSugestao is read under the name Armazem. Flag.Artigo uses the same text but
        ''' stores the value on its wrapped item's ArmazemSugestao, while this class keeps it in
        ''' _armazem.
        ''' </summary>
        <Decoration("ArmazemSugestao as Armazem")>
        Public Property Armazem() As String
            Get
                Return _armazem
            End Get
            Set(ByVal value As String)
                _armazem = value
            End Set
        End Property

    End Class
End Namespace
