''' <summary>
''' A file to attach to a document: its name inside the AnexoPath folder and the document's key.
''' Plain value holder with no ERP object behind it.
''' </summary>
Public Class Anexo
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Private _FileName As String

    Public Property Modulo() As String
        Get
            Return _Modulo
        End Get
        Set(ByVal value As String)
            _Modulo = value
        End Set
    End Property
    Private _Modulo As String

    Public Property TipoDoc() As String
        Get
            Return _TipoDoc
        End Get
        Set(ByVal value As String)
            _TipoDoc = value
        End Set
    End Property
    Private _TipoDoc As String

    Public Property Serie() As String
        Get
            Return _Serie
        End Get
        Set(ByVal value As String)
            _Serie = value
        End Set
    End Property
    Private _Serie As String

    Public Property NumDoc() As Integer
        Get
            Return _NumDoc
        End Get
        Set(ByVal value As Integer)
            _NumDoc = value
        End Set
    End Property
    Private _NumDoc As Integer
End Class
