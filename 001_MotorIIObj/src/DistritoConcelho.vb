' Wraps an RhpBEDistritoConcelho created in the constructor and forwards Concelho, Descricao and
' Distrito to it, so one object holds a Concelho code with its description together with a
' Distrito code.
Imports RhpBE100

Public Class DistritoConcelho
    Private _obj As RhpBEDistritoConcelho

    Public Sub New()
        _obj = New RhpBEDistritoConcelho
    End Sub

    Public Property Concelho() As String
        Get
            Return _obj.Concelho
        End Get
        Set(ByVal value As String)
            _obj.Concelho = value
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

    Public Property Distrito() As String
        Get
            Return _obj.Distrito
        End Get
        Set(ByVal value As String)
            _obj.Distrito = value
        End Set
    End Property

End Class
