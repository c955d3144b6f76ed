' Wraps a VndBE100.VndBELinhaDocumentoVenda, created in the constructor, for one sales document
' line. Article, description, units, quantity, price, discounts, dates, stock and cost fields pass
' straight through to the wrapped line. DifPCM and CentroCusto map to the differently named
' DifPCMedio and CCustoCBL fields, and CDU_LinhaOrigemId lives in the line's CamposUtil
' collection. The Imports lets _GetObj name its return type without the namespace.
Imports VndBE100

Public Class _LinhaDocumentoVenda

    ''' <summary>
    ''' Protected, so derived classes can set line fields that have no property here.
    ''' </summary>
    Protected _obj As VndBE100.VndBELinhaDocumentoVenda

    Public Sub New()

        Me._obj = New VndBE100.VndBELinhaDocumentoVenda

    End Sub

    <Decoration("Selectable")>
    Property Artigo() As String
        Get
            Return Me._obj.Artigo

        End Get
        Set(ByVal Value As String)
            Me._obj.Artigo = Value

        End Set
    End Property

    <Decoration("Selectable")>
    Property Descricao() As String
        Get
            Return Me._obj.Descricao

        End Get
        Set(ByVal Value As String)
            Me._obj.Descricao = Value

        End Set
    End Property

    <Decoration("Selectable")>
    Property AnaliticaCBL() As String
        Get
            Return Me._obj.AnaliticaCBL

        End Get
        Set(ByVal Value As String)
            Me._obj.AnaliticaCBL = Value

        End Set
    End Property

    <Decoration("Selectable")>
    Property TipoLinha() As String
        Get
            Return Me._obj.TipoLinha

        End Get
        Set(ByVal Value As String)
            Me._obj.TipoLinha = Value

        End Set
    End Property


    <Decoration("Selectable")>
    Property CodIva() As String
        Get
            Return Me._obj.CodIva

        End Get
        Set(ByVal Value As String)
            Me._obj.CodIva = Value

        End Set
    End Property


    <Decoration("Selectable")>
    Property Unidade() As String
        Get
            Return Me._obj.Unidade

        End Get
        Set(ByVal Value As String)
            Me._obj.Unidade = Value

        End Set
    End Property

    <Decoration("Selectable")>
    Property Quantidade() As Double
        Get
            Return Me._obj.Quantidade

        End Get
        Set(ByVal Value As Double)
            Me._obj.Quantidade = Value

        End Set
    End Property

    <Decoration("Selectable")>
    Property PrecUnit() As Double
        Get
            Return Me._obj.PrecUnit

        End Get
        Set(ByVal Value As Double)
            Me._obj.PrecUnit = Value

        End Set
    End Property

    <Decoration("Selectable")>
    Property Armazem() As String
        Get
            Return Me._obj.Armazem

        End Get
        Set(ByVal Value As String)
            Me._obj.Armazem = Value

        End Set
    End Property

    ''' <summary>
    ''' The three discounts are stored independently; nothing here combines them or applies them to
    ''' PrecUnit, so a line priced 5.0 with Desconto1 10 still holds PrecUnit 5.0.
    ''' </summary>
    <Decoration("Desconto1")>
    Property Desconto1() As Double
        Get
            Return Me._obj.Desconto1

        End Get
        Set(ByVal Value As Double)
            Me._obj.Desconto1 = Value

        End Set
    End Property

    <Decoration("Desconto2")>
    Property Desconto2() As Double
        Get
            Return Me._obj.Desconto2

        End Get
        Set(ByVal Value As Double)
            Me._obj.Desconto2 = Value

        End Set
    End Property

    <Decoration("Desconto3")>
    Property Desconto3() As Double
        Get
            Return Me._obj.Desconto3

        End Get
        Set(ByVal Value As Double)
            Me._obj.Desconto3 = Value

        End Set
    End Property

    Property DataEntrega() As Date
        Get
            Return Me._obj.DataEntrega

        End Get
        Set(ByVal Value As Date)
            Me._obj.DataEntrega = Value

        End Set
    End Property

    Property Vendedor() As String
        Get
            Return Me._obj.Vendedor

        End Get
        Set(ByVal Value As String)
            Me._obj.Vendedor = Value

        End Set
    End Property

    ''' <summary>
    ''' MovStock and DataStock are plain pass-throughs; nothing here ties the stock date to
    ''' DataEntrega or to the document date.
    ''' </summary>
    Property MovStock() As String
        Get
            Return Me._obj.MovStock

        End Get
        Set(ByVal Value As String)
            Me._obj.MovStock = Value

        End Set
    End Property

    Property DataStock() As Date
        Get
            Return Me._obj.DataStock

        End Get
        Set(ByVal Value As Date)
            Me._obj.DataStock = Value

        End Set
    End Property

    ''' <summary>
    ''' Exposed as DifPCM but stored in the wrapped object's DifPCMedio field; PCM below keeps its
    ''' name.
    ''' </summary>
    <Decoration("Selectable")>
    Property DifPCM() As Double
        Get
            Return Me._obj.DifPCMedio
        End Get
        Set(ByVal Value As Double)
            Me._obj.DifPCMedio = Value
        End Set
    End Property

    <Decoration("Selectable")>
    Property PCM() As Double
        Get
            Return Me._obj.PCM
        End Get
        Set(ByVal Value As Double)
            Me._obj.PCM = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the wrapped object's CCustoCBL field; no Decoration attribute is applied.
    ''' </summary>
    Property CentroCusto() As String
        Get
            Return Me._obj.CCustoCBL
        End Get
        Set(value As String)
            Me._obj.CCustoCBL = value
        End Set
    End Property

    Property DescontoComercial() As Double
        Get
            Return Me._obj.DescontoComercial
        End Get
        Set(ByVal Value As Double)
            Me._obj.DescontoComercial = Value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean flag passed straight through; no retention amount is computed here.
    ''' </summary>
    Property SujeitoRetencao() As Boolean
        Get
            Return Me._obj.SujeitoRetencao
        End Get
        Set(ByVal Value As Boolean)
            Me._obj.SujeitoRetencao = Value
        End Set
    End Property

    Property CDU_LinhaOrigemId() As Integer
        Get
            Return Me._obj.CamposUtil("CDU_LinhaOrigemId").Valor
        End Get
        Set(ByVal Value As Integer)
            ' Builds a new StdBECampo named CDU_LinhaOrigemId and stores it under the same key,
            ' replacing the entry as a whole rather than writing into an existing entry's Valor.
            ' The getter reads that entry's Valor back as Integer.
            Dim campo As New StdBE100.StdBECampo
            campo.Nome = "CDU_LinhaOrigemId"
            campo.Valor = Value
            Me._obj.CamposUtil("CDU_LinhaOrigemId") = campo

        End Set
    End Property

    ''' <summary>
    ''' Named with a leading underscore, unlike the getObj methods of the other wrappers; it returns
    ''' the wrapped line for use with the library.
    ''' </summary>
    Public Function _GetObj() As VndBELinhaDocumentoVenda
        Return Me._obj
    End Function

End Class
