' Wraps a CmpBEDocumentoCompra created in the constructor and forwards header fields to it, plus
' four CamposUtil user fields: CDU_NumJob, CDU_JobId, CDU_NumDocOrigem and CDU_DocOrigemId. Where
' the Decoration text has the form "X as Y", X is another name for the same property, as with
' CodPostal for CodigoPostal. getObj returns the wrapped document itself, so changes made through
' these properties are visible on the returned object.
Imports CmpBE100

Public Class _DocumentoCompra
    ''' <summary>
    ''' Protected so subclasses can reach the wrapped document; it is set once in the constructor.
    ''' </summary>
    Protected _obj As CmpBEDocumentoCompra

    Public Sub New()
        _obj = New CmpBEDocumentoCompra
    End Sub
    <Decoration("TipoDoc")>
    Public Property Tipodoc() As String
        Get
            Return _obj.Tipodoc
        End Get
        Set(value As String)
            _obj.Tipodoc = value
        End Set
    End Property
    ''' <summary>
    ''' NumDoc is an Integer here, while _ContasCorrentes keeps its NumDoc as String, so converting
    ''' between the two needs numeric text.
    ''' </summary>
    <Decoration("NumDoc")>
    Public Property NumDoc() As Integer
        Get
            Return _obj.NumDoc
        End Get
        Set(value As Integer)
            _obj.NumDoc = value
        End Set
    End Property
    <Decoration("DataDoc")>
    Public Property DataDoc() As Date
        Get
            Return _obj.DataDoc
        End Get
        Set(value As Date)
            _obj.DataDoc = value
        End Set
    End Property
    ''' <summary>
    ''' Passes the full Date through, time included, unlike the DataIntroducao getter in
    ''' _ContasCorrentes, which drops the time.
    ''' </summary>
    <Decoration("DataIntroducao")>
    Public Property DataIntroducao() As Date
        Get
            Return _obj.DataIntroducao
        End Get
        Set(value As Date)
            _obj.DataIntroducao = value
        End Set
    End Property
    <Decoration("CondPag")>
    Public Property CondPag() As String
        Get
            Return _obj.CondPag
        End Get
        Set(value As String)
            _obj.CondPag = value
        End Set
    End Property
    ''' <summary>
    ''' CondPag and ModoPag are separate codes; neither is derived from the other or from Entidade.
    ''' </summary>
    <Decoration("ModoPag")>
    Public Property ModoPag() As String
        Get
            Return _obj.ModoPag
        End Get
        Set(value As String)
            _obj.ModoPag = value
        End Set
    End Property
    ''' <summary>
    ''' The column DescEntidade is read as DescFornecedor. The value is
    ''' held as Single, so it carries less precision than the Double values elsewhere.
    ''' </summary>
    <Decoration("DescEntidade as DescFornecedor")>
    Public Property DescFornecedor() As Single
        Get
            Return _obj.DescFornecedor
        End Get
        Set(value As Single)
            _obj.DescFornecedor = value
        End Set
    End Property
    <Decoration("Nome")>
    Public Property Nome() As String
        Get
            Return _obj.Nome
        End Get
        Set(value As String)
            _obj.Nome = value
        End Set
    End Property
    <Decoration("Morada")>
    Public Property Morada() As String
        Get
            Return _obj.Morada
        End Get
        Set(value As String)
            _obj.Morada = value
        End Set
    End Property
    <Decoration("Localidade")>
    Public Property Localidade() As String
        Get
            Return _obj.Localidade
        End Get
        Set(value As String)
            _obj.Localidade = value
        End Set
    End Property
    <Decoration("CodPostal as CodigoPostal")>
    Public Property CodigoPostal() As String
        Get
            Return _obj.CodigoPostal
        End Get
        Set(value As String)
            _obj.CodigoPostal = value
        End Set
    End Property
    <Decoration("CodPostalLocalidade as LocalidadeCodigoPostal")>
    Public Property LocalidadeCodigoPostal() As String
        Get
            Return _obj.LocalidadeCodigoPostal
        End Get
        Set(value As String)
            _obj.LocalidadeCodigoPostal = value
        End Set
    End Property
    <Decoration("NumContribuinte")>
    Public Property NumContribuinte() As String
        Get
            Return _obj.NumContribuinte
        End Get
        Set(value As String)
            _obj.NumContribuinte = value
        End Set
    End Property
    ''' <summary>
    ''' Entidade is stored as given. Nothing here fills Nome, Morada or NumContribuinte from it, so
    ''' the caller must set those fields as well.
    ''' </summary>
    <Decoration("Entidade")>
    Public Property Entidade() As String
        Get
            Return _obj.Entidade
        End Get
        Set(value As String)
            _obj.Entidade = value
        End Set
    End Property
    <Decoration("Moeda")>
    Public Property Moeda() As String
        Get
            Return _obj.Moeda
        End Get
        Set(value As String)
            _obj.Moeda = value
        End Set
    End Property
    <Decoration("Serie")>
    Public Property Serie() As String
        Get
            Return _obj.Serie
        End Get
        Set(value As String)
            _obj.Serie = value
        End Set
    End Property
    <Decoration("CDU_NumJob as NumJob")>
    Public Property NumJob() As String
        Get
            Return _obj.CamposUtil.Item("CDU_NumJob").Valor
        End Get
        Set(value As String)
            _obj.CamposUtil.Item("CDU_NumJob").Valor = value
        End Set
    End Property

    <Decoration("CDU_JobId as JobId")>
    Public Property JobId() As Nullable(Of Integer)
        Get
            ' Declared Nullable(Of Integer), so callers can pass Nothing to the user field, and a
            ' Nothing Valor reads back as a Nullable without a value rather than 0.
            Return _obj.CamposUtil.Item("CDU_JobId").Valor
        End Get
        Set(value As Nullable(Of Integer))
            _obj.CamposUtil.Item("CDU_JobId").Valor = value
        End Set
    End Property

    <Decoration("CDU_NumDocOrigem as NumDocOrigem")>
    Public Property NumDocOrigem() As String
        Get
            ' The key is CDU_NumDocOrigem, not the CDU_NumDocOrig used by _ContasCorrentes, so the
            ' two wrappers read different user fields.
            Return _obj.CamposUtil.Item("CDU_NumDocOrigem").Valor
        End Get
        Set(value As String)
            _obj.CamposUtil.Item("CDU_NumDocOrigem").Valor = value
        End Set
    End Property

    <Decoration("CDU_DocOrigemId as DocOrigemId")>
    Public Property DocOrigemId() As Nullable(Of Integer)
        Get
            ' Like JobId, a Nothing value passes through in both directions instead of being
            ' turned into 0.
            Return _obj.CamposUtil.Item("CDU_DocOrigemId").Valor
        End Get
        Set(value As Nullable(Of Integer))
            _obj.CamposUtil.Item("CDU_DocOrigemId").Valor = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the wrapped document itself; unlike getObj in _ContasCorrentes, it is not
    ''' Overridable.
    ''' </summary>
    Public Function getObj() As CmpBEDocumentoCompra
        Return _obj
    End Function
End Class
