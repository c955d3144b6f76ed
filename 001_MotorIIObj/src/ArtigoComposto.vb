' Wraps a BasBEArtigoComponente created in the constructor and passes each property straight
' through to it, so the values set here are the ones the wrapped component holds.
Imports BasBE100

Public Class ArtigoComposto
    ''' <summary>
    ''' Protected so a subclass can work on the wrapped component directly; the constructor assigns
    ''' it, so it is set once New returns.
    ''' </summary>
    Protected _obj As BasBEArtigoComponente

    Public Sub New()
        _obj = New BasBE100.BasBEArtigoComponente
    End Sub

    Public Property Artigo() As String
        Get
            Return _obj.Artigo
        End Get
        Set(ByVal value As String)
            _obj.Artigo = value
        End Set
    End Property

    Public Property Componente() As String
        Get
            Return _obj.Componente
        End Get
        Set(ByVal value As String)
            _obj.Componente = value
        End Set
    End Property

    ''' <summary>
    ''' Double, so fractional quantities pass through unchanged. There is no range check, so zero or
    ''' negative values are stored as given.
    ''' </summary>
    Public Property Quantidade() As Double
        Get
            Return _obj.Quantidade
        End Get
        Set(ByVal value As Double)
            _obj.Quantidade = value
        End Set
    End Property

    Public Property Armazem() As String
        Get
            Return _obj.Armazem
        End Get
        Set(ByVal value As String)
            _obj.Armazem = value
        End Set
    End Property

    Public Property Localizacao() As String
        Get
            Return _obj.Localizacao
        End Get
        Set(ByVal value As String)
            _obj.Localizacao = value
        End Set
    End Property

    Public Property Ordem() As Integer
        Get
            Return _obj.Ordem
        End Get
        Set(ByVal value As Integer)
            _obj.Ordem = value
        End Set
    End Property

End Class
