' Wraps an RhpBEDistritoConcFreguesia created in the constructor and forwards Freguesia,
' Descricao, Distrito and Concelho to it directly.
Imports RhpBE100

Public Class DistritoConcFreguesia
    Private _obj As RhpBEDistritoConcFreguesia

    Public Sub New()
        _obj = New RhpBEDistritoConcFreguesia
    End Sub

    Public Property Freguesia() As String
        Get
            Return _obj.Freguesia
        End Get
        Set(ByVal value As String)
            _obj.Freguesia = value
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

    ''' <summary>
    ''' Distrito and Concelho are stored as given. Nothing here checks that they match an existing
    ''' Distrito or DistritoConcelho pair, so the caller must set all codes consistently.
    ''' </summary>
    Public Property Distrito() As String
        Get
            Return _obj.Distrito
        End Get
        Set(ByVal value As String)
            _obj.Distrito = value
        End Set
    End Property

    Public Property Concelho() As String
        Get
            Return _obj.Concelho
        End Get
        Set(ByVal value As String)
            _obj.Concelho = value
        End Set
    End Property

End Class
