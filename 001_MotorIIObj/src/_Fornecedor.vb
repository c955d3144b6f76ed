''' <summary>
''' Wraps a BasBE100.BasBEFornecedor created in the constructor and exposes supplier data as
''' Decoration-tagged properties that mostly write straight through. Two setters reject Nothing or
''' an empty string. The market type is translated between an enum and the string the wrapped object
''' stores. ContaCBL is kept in a field of this class rather than on the wrapped object, so getObj's
''' result does not carry it.
''' </summary>
Public Class _Fornecedor

    Protected _obj As BasBE100.BasBEFornecedor
    ''' <summary>
    ''' Holds the accounting account outside the wrapped object; it has to be read from ContaCBL, as
    ''' getObj returns only the wrapped supplier.
    ''' </summary>
    Private _contaCBL As String

    Public Sub New()

        Me._obj = New BasBE100.BasBEFornecedor

    End Sub

    <Decoration("Fornecedor")>
    Public Property Fornecedor() As String
        Get
            Return Me._obj.Fornecedor
        End Get
        Set(ByVal Value As String)
            Me._obj.Fornecedor = Value
        End Set
    End Property

    <Decoration("Nome")>
    Public Property Nome() As String
        Get
            Return Me._obj.Nome
        End Get
        Set(ByVal Value As String)
            ' Throws before assigning, so a rejected name leaves the previous one in place; a
            ' string of spaces still passes.
            If String.IsNullOrEmpty(Value) Then
                Throw New Exception(" Nome Inválido.")
            End If
            Me._obj.Nome = Value
        End Set
    End Property

    <Decoration("Morada")>
    Public Property Morada() As String
        Get
            Return Me._obj.Morada
        End Get
        Set(ByVal Value As String)
            Me._obj.Morada = Value
        End Set
    End Property

    ''' <summary>
    ''' The Decoration strings on this and several following properties pair a short name before "
    ''' as " with the property's own name after it.
    ''' </summary>
    <Decoration("Local as Localidade")>
    Public Property Localidade() As String
        Get
            Return Me._obj.Localidade
        End Get
        Set(ByVal Value As String)
            Me._obj.Localidade = Value
        End Set
    End Property

    <Decoration("Cp as CodigoPostal")>
    Public Property CodigoPostal() As String
        Get
            Return Me._obj.CodigoPostal
        End Get
        Set(ByVal Value As String)
            Me._obj.CodigoPostal = Value
        End Set
    End Property

    <Decoration("CpLoc as LocalidadeCodigoPostal")>
    Public Property LocalidadeCodigoPostal() As String
        Get
            Return Me._obj.LocalidadeCodigoPostal
        End Get
        Set(ByVal Value As String)
            Me._obj.LocalidadeCodigoPostal = Value
        End Set
    End Property

    <Decoration("Tel as Telefone")>
    Public Property Telefone() As String
        Get
            Return Me._obj.Telefone
        End Get
        Set(ByVal Value As String)
            Me._obj.Telefone = Value
        End Set
    End Property

    <Decoration("Fax")>
    Public Property Fax() As String
        Get
            Return Me._obj.Fax
        End Get
        Set(ByVal Value As String)
            Me._obj.Fax = Value
        End Set
    End Property

    <Decoration("Pais")>
    Public Property Pais() As String
        Get
            Return Me._obj.Pais
        End Get
        Set(ByVal Value As String)
            Me._obj.Pais = Value
        End Set
    End Property

    <Decoration("NumContrib as NumContribuinte")>
    Public Property NumContribuinte() As String
        Get
            Return Me._obj.NumContribuinte
        End Get
        Set(ByVal Value As String)
            Me._obj.NumContribuinte = Value
        End Set
    End Property

    <Decoration("CondPag")>
    Public Property CondPag() As String
        Get
            Return Me._obj.CondPag
        End Get
        Set(ByVal Value As String)
            Me._obj.CondPag = Value
        End Set
    End Property

    <Decoration("ModoPag")>
    Public Property ModoPag() As String
        Get
            Return Me._obj.ModoPag
        End Get
        Set(ByVal Value As String)
            Me._obj.ModoPag = Value
        End Set
    End Property

    <Decoration("Moeda")>
    Public Property Moeda() As String
        Get
            Return Me._obj.Moeda
        End Get
        Set(ByVal Value As String)
            Me._obj.Moeda = Value
        End Set
    End Property

    ''' <summary>
    ''' TipoMercado stores these values 0 to 2 on the wrapped object as their decimal text.
    ''' </summary>
    Public Enum enumTipoMercado
        Nacional = 0
        Intracomunitario = 1
        Externo = 2
    End Enum

    <Decoration("TipoFor as TipoMercado")>
    Public Property TipoMercado() As enumTipoMercado
        Get
            ' CInt parses the stored string back to a number: "1" reads as Intracomunitario and
            ' "2" as Externo. A non-numeric stored value makes CInt throw.
            Return CInt(Me._obj.TipoMercado)
        End Get
        Set(ByVal Value As enumTipoMercado)
            ' CStr of an enum value yields its number as text, so Externo is stored as "2", not as
            ' the member name.
            Me._obj.TipoMercado = CStr(Value)
        End Set
    End Property


    <Decoration("PessoaSingular")>
    Public Property PessoaSingular() As Boolean
        Get
            Return Me._obj.PessoaSingular
        End Get
        Set(ByVal Value As Boolean)
            Me._obj.PessoaSingular = Value
        End Set
    End Property

    Public Property ContaCBL As String
        Get
            ' An empty string is reported as Nothing, so callers only need to test for Nothing; a
            ' stored string of spaces is returned as is.
            If String.IsNullOrEmpty(_contaCBL) Then
                Return Nothing
            Else
                Return _contaCBL
            End If
        End Get
        Set(ByVal Value As String)
            _contaCBL = Value
        End Set
    End Property

    <Decoration("DataCriacao")>
    Public Property DataCriacao() As Date
        Get
            Return Me._obj.DataCriacao
        End Get
        Set(ByVal Value As Date)
            Me._obj.DataCriacao = Value
        End Set
    End Property
   <Decoration("LocalOperacao")>
    Public Property LocalOperacao() As String
        Get
            Return Me._obj.LocalOperacao
        End Get
        Set(ByVal Value As String)
            ' Like Nome, this rejects Nothing and the empty string with an exception and keeps the
            ' old value.
            If String.IsNullOrEmpty(Value) Then
                Throw New Exception("Local Operação Inválido")
            Else
                Me._obj.LocalOperacao = Value
            End If
        End Set
    End Property

    Public Function getObj() As BasBE100.BasBEFornecedor
        Return Me._obj
    End Function

End Class
