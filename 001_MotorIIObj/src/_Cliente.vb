' Wraps a BasBECliente created in the constructor and forwards most properties to it. A few are
' translated on the way: PessoaSingular between Boolean and an enum, TipoMercado between enum and
' text, and EmailFaturacao to a CamposUtil user field. Only Cliente and Nome check their input.
' Decoration texts of the form "Fac_Mor as Morada" put another name before "as" and the property
' name after it. getObj and getObj750 both return the same wrapped object.
Imports BasBE100
Imports CctBE100

Public Class _Cliente

    ''' <summary>
    ''' Protected so subclasses can reach the wrapped client; it is set once in the constructor.
    ''' </summary>
    Protected _obj As BasBECliente
    Protected _objRet As CctBEResumoRetencao

    Public Sub New()
        _obj = New BasBECliente
        _objRet = New CctBEResumoRetencao
    End Sub

    ''' <summary>
    ''' The numeric values matter because TipoMercado stores them as text: Nacional is kept as "0",
    ''' Intracomunitario as "1" and Externo as "2".
    ''' </summary>
    Public Enum enumTipoMercado
        Nacional = 0
        Intracomunitario = 1
        Externo = 2
    End Enum

    ''' <summary>
    ''' When converted to the wrapped Boolean, pessoaSingular = 1 maps to True and PessoaColectiva =
    ''' 0 maps to False.
    ''' </summary>
    Public Enum EnumPessoaSingular
        pessoaSingular = 1
        PessoaColectiva = 0
    End Enum

    ''' <summary>
    ''' The values are not contiguous. Isento is 5, so converting a stored value of 2 to 4 gives an
    ''' enum value with no named member.
    ''' </summary>
    Public Enum EnumRegimeIvaReembolsos
        Normal = 0
        InversaoSujeitoPassivo = 1
        Isento = 5
    End Enum

    <Decoration("Cliente")>
    Public Property Cliente() As String
        Get
            Return _obj.Cliente
        End Get

        Set(value As String)
            ' An empty string throws before the assignment and leaves the previous code in place;
            ' only a non-empty code is stored.
            If (value.Length > 0) Then
                _obj.Cliente = value
            Else
                Throw New Exception("Código cliente inválido")
            End If
        End Set
    End Property

    <Decoration("Nome")>
    Public Property Nome() As String
        Get
            Return _obj.Nome
        End Get
        Set(value As String)
            ' IsNullOrEmpty rejects both Nothing and ""; text made only of spaces still passes and
            ' is stored.
            If (String.IsNullOrEmpty(value)) Then
                Throw New Exception("Nome do cliente inválido")
            End If

            _obj.Nome = value
        End Set

    End Property

    <Decoration("Fac_Mor as Morada")>
    Public Property Morada() As String
        Get
            Return _obj.Morada
        End Get
        Set(value As String)
            _obj.Morada = value
        End Set
    End Property

    <Decoration("Fac_Mor2 as Morada2")>
    Public Property Morada2() As String
        Get
            Return _obj.Morada2
        End Get
        Set(value As String)
            _obj.Morada2 = value
        End Set
    End Property

    <Decoration("Fac_Local as Localidade")>
    Public Property Localidade() As String
        Get
            Return _obj.Localidade
        End Get
        Set(value As String)
            _obj.Localidade = value
        End Set
    End Property

    <Decoration("Fac_Cploc as LocalidadeCodigoPostal")>
    Public Property LocalidadeCodigoPostal() As String
        Get
            Return _obj.LocalidadeCodigoPostal
        End Get
        Set(value As String)
            _obj.LocalidadeCodigoPostal = value
        End Set
    End Property

    <Decoration("Fac_Cp as CodigoPostal")>
    Public Property CodigoPostal() As String
        Get
            Return _obj.CodigoPostal
        End Get
        Set(value As String)
            _obj.CodigoPostal = value
        End Set
    End Property

    <Decoration("Fac_Tel as Telefone")>
    Public Property Telefone() As String
        Get
            Return _obj.Telefone
        End Get
        Set(value As String)
            _obj.Telefone = value
        End Set
    End Property

    <Decoration("Fac_Fax as Fax")>
    Public Property Fax() As String
        Get
            Return _obj.Fax
        End Get
        Set(value As String)
            _obj.Fax = value
        End Set
    End Property

    <Decoration("NumContrib as NumContribuinte")>
    Public Property NumContribuinte() As String
        Get
            Return _obj.NumContribuinte
        End Get
        Set(value As String)
            _obj.NumContribuinte = value
        End Set
    End Property

    <Decoration("Pais")>
    Public Property Pais() As String
        Get
            Return _obj.Pais
        End Get
        Set(value As String)
            _obj.Pais = value
        End Set
    End Property

    <Decoration("ModoPag")>
    Public Property ModoPag() As String
        Get
            Return _obj.ModoPag
        End Get
        Set(value As String)
            _obj.ModoPag = value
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

    <Decoration("Moeda")>
    Public Property Moeda() As String
        Get
            Return _obj.Moeda
        End Get
        Set(value As String)
            _obj.Moeda = value
        End Set
    End Property

    <Decoration("PessoaSingular")>
    Public Property PessoaSingular() As EnumPessoaSingular
        Get
            ' Maps the wrapped Boolean to the enum: True gives pessoaSingular (1) and False gives
            ' PessoaColectiva (0).
            Return If(_obj.PessoaSingular, EnumPessoaSingular.pessoaSingular, EnumPessoaSingular.PessoaColectiva)
        End Get
        Set(ByVal value As EnumPessoaSingular)
            ' The enum is converted implicitly to Boolean: pessoaSingular (1) becomes True and
            ' PessoaColectiva (0) becomes False. Any other nonzero value also becomes True.
            _obj.PessoaSingular = value
        End Set
    End Property

    <Decoration("DataCriacao")>
    Public Property DataCriacao() As Date
        Get
            Return _obj.DataCriacao
        End Get
        Set(ByVal value As Date)
            _obj.DataCriacao = value
        End Set
    End Property

    <Decoration("LocalOperacao")>
    Public Property LocalOperacao() As String
        Get
            Return _obj.LocalOperacao
        End Get
        Set(ByVal value As String)
            _obj.LocalOperacao = value
        End Set
    End Property

    Public Property TipoMercado() As enumTipoMercado
        Get
            ' The setter stores text, so CInt turns "1" into 1, which comes back as
            ' Intracomunitario. Non-numeric text throws InvalidCastException.
            Return CInt(_obj.TipoMercado)
        End Get
        Set(ByVal value As enumTipoMercado)
            ' Writes the enum as its number in text: Externo becomes CInt 2 and then "2".
            _obj.TipoMercado = CStr(CInt(value))
        End Set
    End Property

    Public Property RegimeIvaReembolsos() As EnumRegimeIvaReembolsos
        Get
            ' Passed through as a number with no mapping, so Isento is stored as 5.
            Return _obj.RegimeIvaReembolsos
        End Get
        Set(ByVal value As EnumRegimeIvaReembolsos)
            _obj.RegimeIvaReembolsos = value
        End Set
    End Property

    Public Property EfectuaRetencao() As Boolean
        Get
            Return _obj.EfectuaRetencao
        End Get
        Set(ByVal value As Boolean)
            _obj.EfectuaRetencao = value
        End Set
    End Property

    <Decoration("CDU_EmailFaturacao as EmailFaturacao")>
    Public Property EmailFaturacao() As String
        Get
            ' Goes through CamposUtil by the key CDU_EmailFaturacao, so the getter and setter must
            ' use the same key text. The value is converted to and from String implicitly.
            Return _obj.CamposUtil.Item("CDU_EmailFaturacao").Valor
        End Get
        Set(ByVal value As String)
            _obj.CamposUtil.Item("CDU_EmailFaturacao").Valor = value
        End Set
    End Property

    ''' <summary>
    ''' getObj and getObj750 return the same wrapped instance, so changes made through either are
    ''' seen by both and by these properties.
    ''' </summary>
    Public Function getObj() As BasBECliente
        Return _obj
    End Function

    Public Function getObj750() As BasBECliente
        Return _obj
    End Function


End Class
