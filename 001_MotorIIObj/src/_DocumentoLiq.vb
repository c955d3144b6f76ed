''' <summary>
''' Wraps a CctBE100.CctBEDocumentoLiq created in the constructor and maps each property one-to-one
''' onto its fields, including document identity, date, received amount, discount, currency and
''' payment mode. The wrapped object is Protected so subclasses can reach it directly, and getObj is
''' Overridable so they can adjust it before handing it over. No setter validates its input.
''' </summary>
Public Class _DocumentoLiq
    Protected _obj As CctBE100.CctBEDocumentoLiq

    Public Sub New() ' Construtor
        Me._obj = New CctBE100.CctBEDocumentoLiq
    End Sub

    Public Property Entidade() As String
        Get
            Return Me._obj.Entidade
        End Get
        Set(ByVal Value As String)
            Me._obj.Entidade = Value
        End Set
    End Property

    ''' <summary>
    ''' The wrapped field is spelled Tipodoc; only the public name differs.
    ''' </summary>
    Public Property TipoDoc() As String
        Get
            Return Me._obj.Tipodoc
        End Get
        Set(ByVal Value As String)
            Me._obj.Tipodoc = Value
        End Set
    End Property

    Public Property NumDoc() As String
        Get
            Return Me._obj.NumDoc
        End Get
        Set(ByVal Value As String)
            Me._obj.NumDoc = Value
        End Set
    End Property

    Public Property Serie() As String
        Get
            Return Me._obj.Serie
        End Get
        Set(ByVal Value As String)
            Me._obj.Serie = Value
        End Set
    End Property

    Public Property DataDoc() As Datetime
        Get
            Return Me._obj.DataDoc
        End Get
        Set(ByVal Value As Datetime)
            Me._obj.DataDoc = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing here ties ValorRec and ValorDesconto together or checks their
    ''' signs.
    ''' </summary>
    Public Property ValorRec() As Double
        Get
            Return Me._obj.ValorRec
        End Get
        Set(ByVal Value As Double)
            Me._obj.ValorRec = Value
        End Set
    End Property

    Public Property ValorDesconto() As Double
        Get
            Return Me._obj.ValorDesconto
        End Get
        Set(ByVal Value As Double)
            Me._obj.ValorDesconto = Value
        End Set
    End Property

    Public Property Moeda() As String
        Get
            Return Me._obj.Moeda
        End Get
        Set(ByVal Value As String)
            Me._obj.Moeda = Value
        End Set
    End Property

    Public Property ModoPag() As String
        Get
            Return Me._obj.ModoPag
        End Get
        Set(ByVal Value As String)
            Me._obj.ModoPag = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped object as held; overriding classes can replace this to fill fields
    ''' before it is handed on.
    ''' </summary>
    Public Overridable Function getObj() As CctBE100.CctBEDocumentoLiq
        Return Me._obj

    End Function


End Class
