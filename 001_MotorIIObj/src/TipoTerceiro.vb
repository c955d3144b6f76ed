''' <summary>
''' Wraps a BasBETipoTerceiro made in the constructor and forwards a code, a description and two
''' flags, Clientes and Fornecedores, to it without checks. Only the code and the description carry
''' a Decoration attribute. Nothing stops both flags from being True or both False.
''' </summary>
Public Class TipoTerceiro
    Dim _obj As BasBE100.BasBETipoTerceiro

    Sub New()
        _obj = New BasBE100.BasBETipoTerceiro()
    End Sub

    <Decoration("TipoTerceiro")> _
    Public Property TipoTerceiro() As String
        Get
            Return _obj.TipoTerceiro
        End Get
        Set(ByVal Value As String)
            _obj.TipoTerceiro = Value
        End Set
    End Property

    <Decoration("Descricao")> _
    Public Property Descricao() As String
        Get
            Return _obj.Descricao
        End Get
        Set(ByVal Value As String)
            _obj.Descricao = Value
        End Set
    End Property

    Public Property Clientes() As Boolean
        Get
            Return _obj.Clientes
        End Get
        Set(ByVal Value As Boolean)
            _obj.Clientes = Value
        End Set
    End Property

    Public Property Fornecedores() As Boolean
        Get
            Return _obj.Fornecedores
        End Get
        Set(ByVal Value As Boolean)
            _obj.Fornecedores = Value
        End Set
    End Property

End Class
