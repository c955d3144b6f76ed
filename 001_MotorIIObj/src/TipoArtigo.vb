' Wraps a BasBETipoArtigo built in the constructor and forwards the article type code, its line
' type and its description unchanged. Nulls and empty strings reach the wrapped object as given.
' There is no accessor for the wrapped object itself.
Imports BasBE100

Public Class TipoArtigo
    Dim _obj As BasBETipoArtigo

    Sub New()
        _obj = New BasBETipoArtigo()
    End Sub

    Public Property TipoArtigo() As String
        Get
            Return _obj.TipoArtigo
        End Get
        Set(ByVal Value As String)
            _obj.TipoArtigo = Value
        End Set
    End Property

    Public Property TipoLinha() As String
        Get
            Return _obj.TipoLinha
        End Get
        Set(ByVal Value As String)
            _obj.TipoLinha = Value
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
End Class
