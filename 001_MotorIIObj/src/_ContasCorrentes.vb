' Wraps a CctBEPendente created in the constructor and forwards its fields to it, reaching four
' more through the CamposUtil user fields CDU_NumJob, CDU_JobId, CDU_DocOrigemId and
' CDU_NumDocOrig. Only DataIntroducao changes a value on the way, because its getter drops the
' time part. getObj is Overridable and returns the wrapped object itself; the Zalrodor subclass
' overrides it only to return the base result.
Imports CctBE100

Public Class _ContasCorrentes

    ''' <summary>
    ''' Numbered from 1, so the default value 0 of an EnumModulo variable matches no named member.
    ''' </summary>
    Public Enum EnumModulo
        ContasCorrentes = 1
        Vendas = 2
        Compras = 3
        Tesouraria = 4
    End Enum

    ''' <summary>
    ''' Protected so subclasses can reach the wrapped pendente directly; it is set once in the
    ''' constructor.
    ''' </summary>
    Protected _obj As CctBEPendente

    Public Sub New()
        _obj = New CctBEPendente
    End Sub

    <Decoration("NumDoc")>
    Public Property NumDoc() As String
        Get
            Return _obj.NumDoc
        End Get
        Set(ByVal value As String)
            _obj.NumDoc = value
        End Set
    End Property

    <Decoration("TipoDoc")>
    Public Property TipoDoc() As String
        Get
            Return _obj.Tipodoc
        End Get
        Set(ByVal value As String)
            _obj.Tipodoc = value
        End Set
    End Property

    <Decoration("Serie")>
    Public Property Serie() As String
        Get
            Return _obj.Serie
        End Get
        Set(ByVal value As String)
            _obj.Serie = value
        End Set
    End Property

    <Decoration("DataIntroducao")>
    Public Property DataIntroducao() As Date
        Get
            ' ToShortDateString yields a String that is converted back to Date on return, so the
            ' time is lost. A stored 14:30 comes back as 00:00 of the same day, and the round trip
            ' depends on the current culture's short date format.
            Return _obj.DataIntroducao.ToShortDateString
        End Get
        Set(ByVal value As Date)
            _obj.DataIntroducao = value
        End Set
    End Property

    <Decoration("DataDoc")>
    Public Property DataDoc() As Date
        Get
            Return _obj.DataDoc
        End Get
        Set(ByVal value As Date)
            _obj.DataDoc = value
        End Set
    End Property
    ''' <summary>
    ''' TipoEntidade, DataVenc, ModoPag, CodIva and the three Valor properties have no Decoration,
    ''' unlike the properties around them.
    ''' </summary>
    Public Property TipoEntidade() As String
        Get
            Return _obj.TipoEntidade
        End Get
        Set(ByVal value As String)
            _obj.TipoEntidade = value
        End Set
    End Property

    <Decoration("Entidade")>
    Public Property Entidade() As String
        Get
            Return _obj.Entidade
        End Get
        Set(ByVal value As String)
            _obj.Entidade = value
        End Set
    End Property

    Public Property DataVenc() As Date
        Get
            Return _obj.DataVenc
        End Get
        Set(ByVal value As Date)
            _obj.DataVenc = value
        End Set
    End Property

    Public Property ModoPag() As String
        Get
            Return _obj.ModoPag
        End Get
        Set(ByVal value As String)
            _obj.ModoPag = value
        End Set
    End Property

    Public Property CodIva() As String
        Get
            Return _obj.CodIva
        End Get
        Set(ByVal value As String)
            _obj.CodIva = value
        End Set
    End Property

    ''' <summary>
    ''' ValorOrig, ValorPendente and ValorTotal are stored independently. Nothing here derives one
    ''' from another or checks that the pending value stays within the total.
    ''' </summary>
    Public Property ValorOrig() As Double
        Get
            Return _obj.ValorOrig
        End Get
        Set(ByVal value As Double)
            _obj.ValorOrig = value
        End Set
    End Property

    Public Property ValorPendente() As Double
        Get
            Return _obj.ValorPendente
        End Get
        Set(ByVal value As Double)
            _obj.ValorPendente = value
        End Set
    End Property

    Public Property ValorTotal() As Double
        Get
            Return _obj.ValorTotal
        End Get
        Set(ByVal value As Double)
            _obj.ValorTotal = value
        End Set
    End Property

    <Decoration("CDU_NumJob as NumJob")>
    Public Property NumJob() As String
        Get
            ' Valor from CamposUtil is converted to String implicitly, and the getter and setter
            ' must use the same key text, here CDU_NumJob.
            Return _obj.CamposUtil.Item("CDU_NumJob").Valor
        End Get
        Set(ByVal value As String)
            _obj.CamposUtil.Item("CDU_NumJob").Valor = value
        End Set
    End Property

    <Decoration("CDU_JobId as JobId")>
    Public Property JobId() As Integer
        Get
            ' Valor is converted implicitly to a plain Integer, unlike the Nullable(Of Integer)
            ' JobId in _DocumentoCompra, so an empty or non-numeric text value makes the
            ' conversion throw InvalidCastException.
            Return _obj.CamposUtil.Item("CDU_JobId").Valor
        End Get
        Set(ByVal value As Integer)
            _obj.CamposUtil.Item("CDU_JobId").Valor = value
        End Set
    End Property

    <Decoration("CDU_DocOrigemId as DocOrigemId")>
    Public Property DocOrigemId() As Integer
        Get
            Return _obj.CamposUtil.Item("CDU_DocOrigemId").Valor
        End Get
        Set(ByVal value As Integer)
            _obj.CamposUtil.Item("CDU_DocOrigemId").Valor = value
        End Set
    End Property

    <Decoration("CDU_NumDocOrig as NumDocOrig")>
    Public Property NumDocOrig() As String
        Get
            ' The key here is CDU_NumDocOrig, while _DocumentoCompra uses CDU_NumDocOrigem for its
            ' NumDocOrigem, so the two are different user fields.
            Return _obj.CamposUtil.Item("CDU_NumDocOrig").Valor
        End Get
        Set(ByVal value As String)
            _obj.CamposUtil.Item("CDU_NumDocOrig").Valor = value
        End Set
    End Property

    <Decoration("Moeda")>
    Public Property Moeda() As String
        Get
            Return _obj.Moeda
        End Get
        Set(ByVal value As String)
            _obj.Moeda = value
        End Set
    End Property

    <Decoration("Cambio")>
    Public Property Cambio() As Double
        Get
            ' Cambio is stored as given; nothing here applies it to the Valor amounts.
            Return _obj.Cambio
        End Get
        Set(ByVal value As Double)
            _obj.Cambio = value
        End Set
    End Property

    Public Overridable Function getObj() As CctBEPendente
        Return _obj
    End Function

End Class
