''' <summary>
''' Holds an InvBE100.InvBEArtigoArmazem created at construction and exposes its Artigo and Armazem
''' through properties that read and write that object directly.
''' </summary>
Public Class ArtigoArmazem
    Private _obj As InvBE100.InvBEArtigoArmazem
    Public Sub New()
        _obj = New InvBE100.InvBEArtigoArmazem
    End Sub

    Public Property Artigo() As String
        Get
            Return _obj.Artigo
        End Get
        Set(ByVal value As String)
            _obj.Artigo = value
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

End Class
