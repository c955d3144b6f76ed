''' <summary>
''' Wraps a CctBE100.CctBELinhaPendente created in the constructor. Item code, description, tax code
''' and amounts pass straight through. Two properties map to the wrapped object's accounting link
''' fields, and four CDU properties read and write CamposUtil entries by key. getObj returns the
''' wrapped line for use with the library.
''' </summary>
Public Class _LinhaContasCorrentes
    Protected _objLinha As CctBE100.CctBELinhaPendente

    Public Sub New()
        Me._objLinha = New CctBE100.CctBELinhaPendente
    End Sub

    ''' <summary>
    ''' Exposed as Rubrica but stored in the wrapped object's ItemCod field.
    ''' </summary>
    Public Property Rubrica() As String
        Get
            Return Me._objLinha.ItemCod
        End Get
        Set(ByVal Value As String)
            Me._objLinha.ItemCod = Value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return Me._objLinha.Descricao
        End Get
        Set(ByVal Value As String)
            Me._objLinha.Descricao = Value
        End Set
    End Property

    Public Property CodIva() As String
        Get
            Return Me._objLinha.CodIva
        End Get
        Set(ByVal Value As String)
            Me._objLinha.CodIva = Value
        End Set
    End Property

    ''' <summary>
    ''' Incidencia, ValorIva and Total are stored independently and nothing here derives one from
    ''' the others: setting Incidencia 100 and ValorIva 23 leaves Total at whatever it was.
    ''' </summary>
    Public Property Incidencia() As Double
        Get
            Return Me._objLinha.Incidencia
        End Get
        Set(ByVal Value As Double)
            Me._objLinha.Incidencia = Value
        End Set
    End Property

    Public Property Total() As Double
        Get
            Return Me._objLinha.Total
        End Get
        Set(ByVal Value As Double)
            Me._objLinha.Total = Value
        End Set
    End Property

    Public Property ValorIva() As Double
        Get
            Return Me._objLinha.ValorIva
        End Get
        Set(ByVal Value As Double)
            Me._objLinha.ValorIva = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as CentroCusto but backed by the CBLContaLigacaoCentrosCusto field;
    ''' CBLContaLigacaoAnalitica below keeps its field name.
    ''' </summary>
    Property CentroCusto As String
        Get
            Return _objLinha.CBLContaLigacaoCentrosCusto
        End Get
        Set(value As String)
            _objLinha.CBLContaLigacaoCentrosCusto = value
        End Set
    End Property

    Property CBLContaLigacaoAnalitica As String
        Get
            Return Me._objLinha.CBLContaLigacaoAnalitica
        End Get
        Set(value As String)
            Me._objLinha.CBLContaLigacaoAnalitica = value
        End Set
    End Property

    <Decoration("CDU_LinhaOrigemId as LinhaOrigemId")>
    Public Property LinhaOrigemId() As Integer
        Get
            ' Typed Integer, unlike JobId and DocOrigemId, so it cannot be set to Nothing through
            ' this property.
            Return Me._objLinha.CamposUtil("CDU_LinhaOrigemId").Valor
        End Get
        Set(ByVal Value As Integer)
            Me._objLinha.CamposUtil("CDU_LinhaOrigemId").Valor = Value
        End Set
    End Property

    <Decoration("CDU_JobId as JobId")>
    Public Property JobId() As Integer?
        Get
            ' Integer? lets callers store Nothing in the CDU_JobId entry; DocOrigemId works the
            ' same way with its own key.
            Return Me._objLinha.CamposUtil("CDU_JobId").Valor
        End Get
        Set(ByVal Value As Integer?)
            Me._objLinha.CamposUtil("CDU_JobId").Valor = Value
        End Set
    End Property

    <Decoration("CDU_NumDocOrigem as NumDocOrigem")>
    Public Property NumDocOrigem() As String
        Get
            Return Me._objLinha.CamposUtil("CDU_NumDocOrigem").Valor
        End Get
        Set(ByVal Value As String)
            Me._objLinha.CamposUtil("CDU_NumDocOrigem").Valor = Value
        End Set
    End Property

    <Decoration("CDU_DocOrigemId as DocOrigemId")>
    Public Property DocOrigemId() As Integer?
        Get
            Return Me._objLinha.CamposUtil("CDU_DocOrigemId").Valor
        End Get
        Set(ByVal Value As Integer?)
            Me._objLinha.CamposUtil("CDU_DocOrigemId").Valor = Value
        End Set
    End Property

    Public Function getObj() As CctBE100.CctBELinhaPendente
        Return Me._objLinha
    End Function
End Class
