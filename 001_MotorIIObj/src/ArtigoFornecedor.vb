' Wraps a BasBEArtigoFornecedor created in the constructor and forwards nine properties to it one
' to one, with no checks or conversions on the way.
Imports BasBE100

Public Class ArtigoFornecedor
    ''' <summary>
    ''' Private and never handed out, so the only access to the wrapped object is through these
    ''' properties.
    ''' </summary>
    Private _obj As BasBEArtigoFornecedor

    Public Sub New()
        _obj = New BasBEArtigoFornecedor
    End Sub

    Public Property Artigo() As String
        Get
            Return _obj.Artigo
        End Get
        Set(ByVal value As String)
            _obj.Artigo = value
        End Set
    End Property

    Public Property Fornecedor() As String
        Get
            Return _obj.Fornecedor
        End Get
        Set(ByVal value As String)
            _obj.Fornecedor = value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return _obj.Descricao
        End Get
        Set(ByVal value As String)
            _obj.Descricao = value
        End Set
    End Property

    Public Property Referencia() As String
        Get
            Return _obj.Referencia
        End Get
        Set(ByVal value As String)
            _obj.Referencia = value
        End Set
    End Property

    ''' <summary>
    ''' IvaIncluido, CodIva and TaxaIva are stored independently. Nothing here keeps TaxaIva
    ''' consistent with CodIva or with the IvaIncluido flag, so callers must set them together.
    ''' </summary>
    Public Property IvaIncluido() As Boolean
        Get
            Return _obj.IvaIncluido
        End Get
        Set(ByVal value As Boolean)
            _obj.IvaIncluido = value
        End Set
    End Property

    Public Property CodIva() As String
        Get
            Return _obj.CodIva
        End Get
        Set(ByVal value As String)
            _obj.CodIva = value
        End Set
    End Property

    Public Property TaxaIva() As Double
        Get
            Return _obj.TaxaIva
        End Get
        Set(ByVal value As Double)
            _obj.TaxaIva = value
        End Set
    End Property

    ''' <summary>
    ''' Unidade and Moeda are plain codes passed as given; an empty string is stored like any other
    ''' value.
    ''' </summary>
    Public Property Unidade() As String
        Get
            Return _obj.Unidade
        End Get
        Set(ByVal value As String)
            _obj.Unidade = value
        End Set
    End Property

    Public Property Moeda() As String
        Get
            Return _obj.Moeda
        End Get
        Set(ByVal value As String)
            _obj.Moeda = value
        End Set
    End Property

End Class
