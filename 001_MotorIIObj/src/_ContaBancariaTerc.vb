' Wraps a BasBEContaBancariaTerc created in the constructor and forwards each bank-account field
' to it with no checks. NIB, IBAN, SWIFT and BIC are stored independently, and nothing keeps them
' consistent with Banco, Balcao or NumConta. GetObj returns the wrapped object itself and is
' Overridable, so a subclass can change what it returns.
Imports BasBE100

Public Class _ContaBancariaTerc
    ''' <summary>
    ''' Private, so a subclass reaches it only through GetObj; it is assigned once in the
    ''' constructor.
    ''' </summary>
    Private _obj As BasBEContaBancariaTerc

    Public Sub New()
        _obj = New BasBEContaBancariaTerc
    End Sub

    Public Property Entidade() As String
        Get
            Return _obj.Entidade
        End Get
        Set(ByVal value As String)
            _obj.Entidade = value
        End Set
    End Property

    ''' <summary>
    ''' TipoEntidade and Entidade are separate free text; no check ties the entity code to its type.
    ''' </summary>
    Public Property TipoEntidade() As String
        Get
            Return _obj.TipoEntidade
        End Get
        Set(ByVal value As String)
            _obj.TipoEntidade = value
        End Set
    End Property

    Public Property Conta() As String
        Get
            Return _obj.Conta
        End Get
        Set(ByVal value As String)
            _obj.Conta = value
        End Set
    End Property

    Public Property Banco() As String
        Get
            Return _obj.Banco
        End Get
        Set(ByVal value As String)
            _obj.Banco = value
        End Set
    End Property

    Public Property Balcao() As String
        Get
            Return _obj.Balcao
        End Get
        Set(ByVal value As String)
            _obj.Balcao = value
        End Set
    End Property

    Public Property NumConta() As String
        Get
            Return _obj.NumConta
        End Get
        Set(ByVal value As String)
            _obj.NumConta = value
        End Set
    End Property

    Public Property NIB() As String
        Get
            Return _obj.NIB
        End Get
        Set(ByVal value As String)
            _obj.NIB = value
        End Set
    End Property

    Public Property IBAN() As String
        Get
            Return _obj.IBAN
        End Get
        Set(ByVal value As String)
            _obj.IBAN = value
        End Set
    End Property

    Public Property SWIFT() As String
        Get
            Return _obj.SWIFT
        End Get
        Set(ByVal value As String)
            _obj.SWIFT = value
        End Set
    End Property

    Public Property BIC() As String
        Get
            Return _obj.BIC
        End Get
        Set(ByVal value As String)
            _obj.BIC = value
        End Set
    End Property

    ''' <summary>
    ''' Default is a Visual Basic keyword, so the brackets are needed to use it as a property name.
    ''' The getter reaches the wrapped member as _obj.Default.
    ''' </summary>
    Public Property [Default]() As Boolean
        Get
            Return _obj.Default
        End Get
        Set(ByVal value As Boolean)
            _obj.Default = value
        End Set
    End Property


    Public Overridable Function GetObj() As BasBEContaBancariaTerc
        Return _obj
    End Function

End Class
