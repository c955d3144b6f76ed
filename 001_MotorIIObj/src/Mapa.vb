''' <summary>
''' Defines the copy kinds a printed document can have, numbered one to five, and DocQuota, a plain
''' holder that pairs a document's type, number and series with one of those copies.
''' </summary>
Public Class Mapa
    Public Enum ViaDocumento
        Original = 1
        Duplicado = 2
        Triplicado = 3
        Quadriplicado = 4
        SegundaVia = 5
    End Enum
End Class

Public Class DocQuota
    Public Property TipoDoc() As String
        Get
            Return _TipoDoc
        End Get
        Set(ByVal value As String)
            _TipoDoc = value
        End Set
    End Property
    Private _TipoDoc As String

    Public Property NumDoc() As String
        Get
            Return _NumDoc
        End Get
        Set(ByVal value As String)
            _NumDoc = value
        End Set
    End Property
    Private _NumDoc As String

    Public Property Serie() As String
        Get
            Return _Serie
        End Get
        Set(ByVal value As String)
            _Serie = value
        End Set
    End Property
    Private _Serie As String

    ''' <summary>
    ''' Stored in a local field with no default set, so an unassigned DocQuota reports 0, which
    ''' matches no ViaDocumento member.
    ''' </summary>
    Public Property NumVia() As Mapa.ViaDocumento
        Get
            Return _NumVia
        End Get
        Set(ByVal value As Mapa.ViaDocumento)
            _NumVia = value
        End Set
    End Property
    Private _NumVia As Mapa.ViaDocumento
End Class
