''' <summary>
''' Wraps a VndBE100.VndBEDocumentoVenda created in the constructor and exposes the sales document's
''' header fields as properties, each but one tagged with a Decoration string. Most properties write
''' straight through to a same-named field. A few map to differently named ones, such as CodPostal
''' to CodigoPostal, DataVencimento to DataVenc and NumDocOriginal to RefDocOrig. The four CDU
''' properties read and write entries of the object's CamposUtil collection by key. The Data getter
''' drops the time of day, and getObj returns the wrapped object for use with the library.
''' </summary>
Public Class _DocumentoVenda

    ''' <summary>
    ''' Protected, so derived classes can reach fields of the document that have no property here.
    ''' </summary>
    Protected _obj As VndBE100.VndBEDocumentoVenda

    Public Sub New()
        Me._obj = New VndBE100.VndBEDocumentoVenda
    End Sub

    <Decoration("Tipodoc")>
    Property Tipodoc() As String
        Get
            Return Me._obj.Tipodoc
        End Get
        Set(ByVal Value As String)
            Me._obj.Tipodoc = Value
        End Set
    End Property

    <Decoration("NumDoc")>
    Property NumDoc() As Integer
        Get
            Return Me._obj.NumDoc
        End Get
        Set(ByVal Value As Integer)
            Me._obj.NumDoc = Value
        End Set
    End Property

    <Decoration("Serie")>
    Property Serie() As String
        Get
            Return Me._obj.Serie
        End Get
        Set(ByVal Value As String)
            Me._obj.Serie = Value
        End Set
    End Property

    <Decoration("Data")>
    Property Data() As Date
        Get
            ' Converts the stored date to the current culture's short date text and parses it
            ' back, which drops the time of day: a value stored at 15:30 comes back at 00:00 of
            ' the same day. The setter keeps whatever time it is given.
            Return CType(Me._obj.DataDoc.ToShortDateString(), Date)
        End Get
        Set(ByVal Value As Date)
            Me._obj.DataDoc = Value
        End Set
    End Property

    <Decoration("CondPag")>
    Property CondPag() As String
        Get
            Return Me._obj.CondPag
        End Get
        Set(ByVal Value As String)
            Me._obj.CondPag = Value
        End Set
    End Property

    <Decoration("ModoPag")>
    Property ModoPag() As String
        Get
            Return Me._obj.ModoPag
        End Get
        Set(ByVal Value As String)
            Me._obj.ModoPag = Value
        End Set
    End Property

    <Decoration("Entidade")>
    Property Entidade() As String
        Get
            Return Me._obj.Entidade
        End Get
        Set(ByVal Value As String)
            Me._obj.Entidade = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Double and passed through without any range check.
    ''' </summary>
    <Decoration("DescEntidade")>
    Property DescEntidade() As Double
        Get
            Return Me._obj.DescEntidade
        End Get
        Set(ByVal Value As Double)
            Me._obj.DescEntidade = Value
        End Set
    End Property

    <Decoration("Moeda")>
    Property Moeda() As String
        Get
            Return Me._obj.Moeda
        End Get
        Set(ByVal Value As String)
            Me._obj.Moeda = Value
        End Set
    End Property

    <Decoration("Nome")>
    Property Nome() As String
        Get
            Return Me._obj.Nome
        End Get
        Set(ByVal Value As String)
            Me._obj.Nome = Value
        End Set
    End Property

    <Decoration("Morada")>
    Property Morada() As String
        Get
            Return Me._obj.Morada
        End Get
        Set(ByVal Value As String)
            Me._obj.Morada = Value
        End Set
    End Property

    <Decoration("Morada2")>
    Property Morada2() As String
        Get
            Return Me._obj.Morada2
        End Get
        Set(ByVal Value As String)
            Me._obj.Morada2 = Value
        End Set
    End Property

    <Decoration("Localidade")>
    Property Localidade() As String
        Get
            Return Me._obj.Localidade
        End Get
        Set(ByVal Value As String)
            Me._obj.Localidade = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as CodPostal but stored in the wrapped object's CodigoPostal; CodPostalLocalidade
    ''' likewise maps to LocalidadeCodigoPostal.
    ''' </summary>
    <Decoration("CodPostal")>
    Property CodPostal() As String
        Get
            Return Me._obj.CodigoPostal
        End Get
        Set(ByVal Value As String)
            Me._obj.CodigoPostal = Value
        End Set
    End Property

    <Decoration("CodPostalLocalidade")>
    Property CodPostalLocalidade() As String
        Get
            Return Me._obj.LocalidadeCodigoPostal
        End Get
        Set(ByVal Value As String)
            Me._obj.LocalidadeCodigoPostal = Value
        End Set
    End Property

    <Decoration("NumContribuinte")>
    Property NumContribuinte() As String
        Get
            Return Me._obj.NumContribuinte
        End Get
        Set(ByVal Value As String)
            Me._obj.NumContribuinte = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the wrapped object's DataVenc field and, unlike Data, keeps the time of day on read.
    ''' </summary>
    <Decoration("DataVencimento")>
    Property DataVencimento() As Date
        Get
            Return Me._obj.DataVenc
        End Get
        Set(ByVal Value As Date)
            Me._obj.DataVenc = Value
        End Set
    End Property

    ''' <summary>
    ''' In this Decoration string, the part before " as " is the CamposUtil key the property uses
    ''' and the part after is the property's own name.
    ''' </summary>
    <Decoration("CDU_NumJob as NumJob")>
    Public Property NumJob() As String
        Get
            ' Reads the Valor of the CamposUtil entry keyed CDU_NumJob; the setter writes into
            ' that same entry's Valor.
            Return Me._obj.CamposUtil("CDU_NumJob").Valor
        End Get
        Set(ByVal Value As String)
            Me._obj.CamposUtil("CDU_NumJob").Valor = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Integer?, so callers can write Nothing into the CDU_JobId entry to leave it without a
    ''' value; DocOrigemId below works the same way with its own key.
    ''' </summary>
    <Decoration("CDU_JobId as JobId")>
    Public Property JobId() As Integer?
        Get
            Return Me._obj.CamposUtil("CDU_JobId").Valor
        End Get
        Set(ByVal Value As Integer?)
            Me._obj.CamposUtil("CDU_JobId").Valor = Value
        End Set
    End Property

    <Decoration("CDU_NumDocOrigem as NumDocOrigem")>
    Public Property NumDocOrigem() As String
        Get
            Return Me._obj.CamposUtil("CDU_NumDocOrigem").Valor
        End Get
        Set(ByVal Value As String)
            Me._obj.CamposUtil("CDU_NumDocOrigem").Valor = Value
        End Set
    End Property

    <Decoration("CDU_DocOrigemId as DocOrigemId")>
    Public Property DocOrigemId() As Integer?
        Get
            Return Me._obj.CamposUtil("CDU_DocOrigemId").Valor
        End Get
        Set(ByVal Value As Integer?)
            Me._obj.CamposUtil("CDU_DocOrigemId").Valor = Value
        End Set
    End Property

    <Decoration("Cambio")>
    Property Cambio() As Double
        Get
            Return Me._obj.Cambio
        End Get
        Set(ByVal Value As Double)
            Me._obj.Cambio = Value
        End Set
    End Property

    ''' <summary>
    ''' The only property here without a Decoration attribute; it passes the reason text straight to
    ''' MotivoEmissao.
    ''' </summary>
    Property MotivoEmissao As String
        Get
            Return Me._obj.MotivoEmissao
        End Get
        Set(ByVal Value As String)
            Me._obj.MotivoEmissao = Value
        End Set
    End Property

    ''' <summary>
    ''' The three Original properties map onto RefDocOrig, RefSerieDocOrig and RefTipoDocOrig, which
    ''' hold the referenced document's number, series and type.
    ''' </summary>
    <Decoration("RefDocOrig as NumDocOriginal")>
    Property NumDocOriginal() As String
        Get
            Return Me._obj.RefDocOrig
        End Get
        Set(ByVal Value As String)
            Me._obj.RefDocOrig = Value
        End Set
    End Property

    <Decoration("RefSerieDocOrig as SerieOriginal")>
    Property SerieOriginal() As String
        Get
            Return Me._obj.RefSerieDocOrig
        End Get
        Set(ByVal Value As String)
            Me._obj.RefSerieDocOrig = Value
        End Set
    End Property

    <Decoration("refTipoDocOrig as TipoDocOriginal")>
    Property TipoDocOriginal() As String
        Get
            Return Me._obj.RefTipoDocOrig
        End Get
        Set(ByVal Value As String)
            Me._obj.RefTipoDocOrig = Value
        End Set
    End Property

    <Decoration("Requisicao")>
    Property Requisicao() As String
        Get
            Return Me._obj.Requisicao
        End Get
        Set(ByVal Value As String)
            Me._obj.Requisicao = Value
        End Set
    End Property

    Function getObj() As VndBE100.VndBEDocumentoVenda
        Return Me._obj
    End Function

End Class
