' Wraps an RhpBEDistrito created in the constructor and forwards Distrito and Descricao to it
' unchanged, keeping no copy of either value.
Imports RhpBE100

Public Class Distrito
    Private _obj As RhpBEDistrito

    Public Sub New()
        _obj = New RhpBEDistrito
    End Sub

    Public Property Distrito() As String
        Get
            Return _obj.Distrito
        End Get
        Set(ByVal value As String)
            _obj.Distrito = value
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

End Class
