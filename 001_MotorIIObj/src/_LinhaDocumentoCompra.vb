''' <summary>
''' Wraps a CmpBE100.CmpBELinhaDocumentoCompra created in the constructor and exposes a purchase
''' line's article, unit, tax, quantity, price and warehouse as pass-through properties. CentroCusto
''' maps to the CCustoCBL field, and CDU_LinhaOrigemId is kept in the line's CamposUtil collection.
''' </summary>
Public Class _LinhaDocumentoCompra
    Protected _obj As CmpBE100.CmpBELinhaDocumentoCompra

    Public Sub New()
        Me._obj = New  CmpBE100.CmpBELinhaDocumentoCompra
    End Sub

    Public Property Artigo() As String
        Get
            Return Me._obj.Artigo
        End Get
        Set(ByVal Value As String)
            Me._obj.Artigo = Value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return Me._obj.Descricao
        End Get
        Set(ByVal Value As String)
            Me._obj.Descricao = Value
        End Set
    End Property

    Public Property Unidade() As String
        Get
            Return Me._obj.Unidade
        End Get
        Set(ByVal Value As String)
            Me._obj.Unidade = Value
        End Set
    End Property

    Public Property CodIva() As String
        Get
            Return Me._obj.CodIva
        End Get
        Set(ByVal Value As String)
            Me._obj.CodIva = Value
        End Set
    End Property

    ''' <summary>
    ''' Quantity and unit price are stored as given; no line total is worked out here.
    ''' </summary>
    Public Property Quantidade() As Double
        Get
            Return Me._obj.Quantidade
        End Get
        Set(ByVal Value As Double)
            Me._obj.Quantidade = Value
        End Set
    End Property

    Public Property PrecUnit() As Double
        Get
            Return Me._obj.PrecUnit
        End Get
        Set(ByVal Value As Double)
            Me._obj.PrecUnit = Value
        End Set
    End Property

    Public Property Armazem() As String
        Get
            Return Me._obj.Armazem
        End Get
        Set(ByVal Value As String)
            Me._obj.Armazem = Value
        End Set
    End Property

    Property CentroCusto As String
        Get
            Return _obj.CCustoCBL
        End Get
        Set(value As String)
            _obj.CCustoCBL = value
        End Set
    End Property

    Property CDU_LinhaOrigemId() As Integer
        Get
            Return Me._obj.CamposUtil("CDU_LinhaOrigemId").Valor
        End Get
        Set(ByVal Value As Integer)
            ' The setter builds a new StdBECampo named CDU_LinhaOrigemId holding the value and
            ' stores it under that key, replacing the whole entry instead of writing Valor into an
            ' existing one. The getter reads back that entry's Valor.
            Dim campo As New StdBE100.StdBECampo
            campo.Nome = "CDU_LinhaOrigemId"
            campo.Valor = Value
            Me._obj.CamposUtil("CDU_LinhaOrigemId") = campo
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped line for use with the library.
    ''' </summary>
    Public Function getObj() As CmpBE100.CmpBELinhaDocumentoCompra
        Return Me._obj
    End Function
End Class
