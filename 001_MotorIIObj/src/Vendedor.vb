' Wraps a VndBEVendedor and forwards its code, name, address, postal details, phone, fax, e-mail
' and mobile numbers. Each setter writes straight into the wrapped object with no validation. The
' constructor must create that object before any property is used. getObj exposes it once it is
' filled.
Imports VndBE100

Public Class Vendedor
    ''' <summary>
    ''' Single backing instance shared by all properties, so Vendedor keeps no state of its own.
    ''' </summary>
    Dim _obj As VndBEVendedor

    Sub New()
        _obj = New VndBEVendedor()
    End Sub

    <Decoration("Vendedor")>
    Public Property Vendedor() As String
        Get
            Return _obj.Vendedor
        End Get
        Set(ByVal Value As String)
            _obj.Vendedor = Value
        End Set
    End Property

    <Decoration("Nome")>
    Public Property Nome() As String
        Get
            Return _obj.Nome
        End Get
        Set(ByVal Value As String)
            _obj.Nome = Value
        End Set
    End Property

    <Decoration("Morada")>
    Public Property Morada() As String
        Get
            Return _obj.Morada
        End Get
        Set(ByVal Value As String)
            _obj.Morada = Value
        End Set
    End Property

    <Decoration("Localidade")>
    Public Property Localidade() As String
        Get
            Return _obj.Localidade
        End Get
        Set(ByVal Value As String)
            _obj.Localidade = Value
        End Set
    End Property

    ''' <summary>
    ''' The left-hand name in the attribute is CPostal here, while OutrosTerceiros uses Cp for the
    ''' same CodigoPostal property.
    ''' </summary>
    <Decoration("CPostal as CodigoPostal")>
    Public Property CodigoPostal() As String
        Get
            Return _obj.CodigoPostal
        End Get
        Set(ByVal Value As String)
            _obj.CodigoPostal = Value
        End Set
    End Property

    ''' <summary>
    ''' Likewise, CpLocalidade here stands against CpLoc in OutrosTerceiros for
    ''' LocalidadeCodigoPostal.
    ''' </summary>
    <Decoration("CpLocalidade as LocalidadeCodigoPostal")>
    Public Property LocalidadeCodigoPostal() As String
        Get
            Return _obj.LocalidadeCodigoPostal
        End Get
        Set(ByVal Value As String)
            _obj.LocalidadeCodigoPostal = Value
        End Set
    End Property

    <Decoration("Telefone")>
    Public Property Telefone() As String
        Get
            Return _obj.Telefone
        End Get
        Set(ByVal Value As String)
            _obj.Telefone = Value
        End Set
    End Property

    <Decoration("Fax")>
    Public Property Fax() As String
        Get
            Return _obj.Fax
        End Get
        Set(ByVal Value As String)
            _obj.Fax = Value
        End Set
    End Property

    <Decoration("Email")>
    Public Property Email() As String
        Get
            Return _obj.Email
        End Get
        Set(ByVal Value As String)
            _obj.Email = Value
        End Set
    End Property

    <Decoration("Telemovel")>
    Public Property Telemovel() As String
        Get
            Return _obj.Telemovel
        End Get
        Set(ByVal Value As String)
            _obj.Telemovel = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped object with the values written through the setters. None of them
    ''' validate, so empty or Nothing values pass through as given.
    ''' </summary>
    Public Function getObj() As VndBEVendedor
        Return _obj
    End Function

End Class
