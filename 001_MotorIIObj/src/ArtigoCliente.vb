' Wraps a BasBEArtigoCliente created in the constructor. Artigo, Cliente and DescricaoCli read and
' write it directly, with no copy kept and no checks on the values.
Imports BasBE100

Public Class ArtigoCliente
    ''' <summary>
    ''' Private with no accessor, so callers reach the wrapped object only through these properties.
    ''' </summary>
    Private _obj As BasBEArtigoCliente

    Public Sub New()
        _obj = New BasBEArtigoCliente
    End Sub

    Public Property Artigo() As String
        Get
            Return _obj.Artigo
        End Get
        Set(ByVal value As String)
            _obj.Artigo = value
        End Set
    End Property

    Public Property Cliente() As String
        Get
            Return _obj.Cliente
        End Get
        Set(ByVal value As String)
            _obj.Cliente = value
        End Set
    End Property

    Public Property DescricaoCli() As String
        Get
            Return _obj.DescricaoCli
        End Get
        Set(ByVal value As String)
            _obj.DescricaoCli = value
        End Set
    End Property

End Class
