' Wraps a BasBEUnidade holding a unit code, a description and a rounding value, forwarding each
' one unchanged.
Imports BasBE100

Public Class Unidade
    Dim _obj As BasBEUnidade

    Public Property Unidade() As String
        Get
            Return _obj.Unidade
        End Get
        Set(ByVal Value As String)
            _obj.Unidade = Value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return _obj.Descricao
        End Get
        Set(ByVal Value As String)
            _obj.Descricao = Value
        End Set
    End Property

    Public Property Arredondamento() As Double
        Get
            Return _obj.Arredondamento
        End Get
        Set(ByVal Value As Double)
            _obj.Arredondamento = Value
        End Set
    End Property

    ''' <summary>
    ''' Arredondamento is set to 0 explicitly, so a new unit starts with zero rounding whatever the
    ''' wrapped type defaults to. The properties above depend on this constructor having created
    ''' _obj.
    ''' </summary>
    Public Sub New()
        _obj = New BasBEUnidade()
        _obj.Arredondamento = 0
    End Sub
End Class
