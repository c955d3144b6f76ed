' Wraps a BasBEOutroTerceiro and exposes its fields as properties. Each getter reads the wrapped
' object and each setter writes straight into it, so this class keeps no data of its own. The
' constructor must run first because every accessor dereferences _obj. Only Terceiro and Nome
' check their input; the other properties pass any value through. Once filled, getObj hands the
' wrapped object to code that works with the BasBE type.
Imports BasBE100

Public Class OutrosTerceiros
    ''' <summary>
    ''' Created in New and shared by every property, so all reads and writes land on this one
    ''' instance.
    ''' </summary>
    Dim _obj As BasBEOutroTerceiro

    Sub New()
        _obj = New BasBEOutroTerceiro()
    End Sub

    <Decoration("Terceiro")> _
    Public Property Terceiro As String
        Get
            Return _obj.Terceiro
        End Get
        Set(value As String)
            ' Null or empty codes are rejected before the assignment, so a failed set leaves the
            ' earlier value in place. Nothing forces Terceiro to be set at all, so an object built
            ' by New keeps whatever the wrapped type starts with.
            If String.IsNullOrEmpty(value) Then Throw New Exception(" Terceiro Inválido")
            _obj.Terceiro = value
        End Set
    End Property


    <Decoration("Nome")> _
    Public Property Nome As String
        Get
            Return _obj.Nome
        End Get
        Set(value As String)
            ' Uses the same guard as Terceiro with nearly the same message text, so the caller
            ' must know which property it was setting to tell the two failures apart.
            If String.IsNullOrEmpty(value) Then Throw New Exception("Terceiro Inválido")
            _obj.Nome = value
        End Set
    End Property


    <Decoration("Morada")> _
    Public Property Morada As String
        Get
            Return _obj.Morada
        End Get
        Set(value As String)
            _obj.Morada = value
        End Set
    End Property


    ''' <summary>
    ''' Where the attribute text has the form "X as Y", the left part differs from the property it
    ''' is attached to, here Local against Localidade.
    ''' </summary>
    <Decoration("Local as Localidade")> _
    Public Property Localidade As String
        Get
            Return _obj.Localidade
        End Get
        Set(value As String)
            _obj.Localidade = value
        End Set
    End Property


    <Decoration("CpLoc as LocalidadeCodigoPostal")> _
    Public Property LocalidadeCodigoPostal As String
        Get
            Return _obj.LocalidadeCodigoPostal
        End Get
        Set(value As String)
            _obj.LocalidadeCodigoPostal = value
        End Set
    End Property


    <Decoration("Cp as CodigoPostal")> _
    Public Property CodigoPostal As String
        Get
            Return _obj.CodigoPostal
        End Get
        Set(value As String)
            _obj.CodigoPostal = value
        End Set
    End Property


    <Decoration("Tel as Telefone")> _
    Public Property Telefone As String
        Get
            Return _obj.Telefone
        End Get
        Set(value As String)
            _obj.Telefone = value
        End Set
    End Property


    <Decoration("Fax")> _
    Public Property Fax As String
        Get
            Return _obj.Fax
        End Get
        Set(value As String)
            _obj.Fax = value
        End Set
    End Property


    <Decoration("Pais")> _
    Public Property Pais As String
        Get
            Return _obj.Pais
        End Get
        Set(value As String)
            _obj.Pais = value
        End Set
    End Property


    <Decoration("NumContrib as NumContribuinte")> _
    Public Property NumContribuinte As String
        Get
            Return _obj.NumContribuinte
        End Get
        Set(value As String)
            _obj.NumContribuinte = value
        End Set
    End Property


    <Decoration("EfectuaRetencao as EfectuaRetencao")> _
    Public Property EfectuaRetencao As Boolean
        Get
            Return _obj.EfectuaRetencao
        End Get
        Set(value As Boolean)
            _obj.EfectuaRetencao = value
        End Set
    End Property


    <Decoration("EfectuaOutrasRetencoes as EfectuaOutrasRetencoes")> _
    Public Property EfectuaOutrasRetencoes As Boolean
        Get
            Return _obj.EfectuaOutrasRetencoes
        End Get
        Set(value As Boolean)
            _obj.EfectuaOutrasRetencoes = value
        End Set
    End Property

    ''' <summary>
    ''' Values set through the object returned here skip the checks in the Terceiro and Nome
    ''' setters.
    ''' </summary>
    Public Function getObj() As BasBEOutroTerceiro
        Return _obj
    End Function

End Class
