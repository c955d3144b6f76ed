' Wraps a BasBEPais created in the constructor and passes a country code and its description
' straight through to it, without any checking.
Imports BasBE100

Public Class Pais
    Dim _obj As BasBEPais

    Sub New()
        _obj = New BasBEPais()
    End Sub

    Public Property Pais() As String
        Get
            Return _obj.Pais
        End Get
        Set(ByVal Value As String)
            _obj.Pais = Value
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
