''' <summary>
''' Wraps a TesBE100.TesBEMovimentoBancario created in the constructor and exposes a bank movement's
''' date, type, number, account, item, amount, remarks, entity and originating document as
''' pass-through properties. Several public names differ from the wrapped fields: DataMovimento maps
''' to DataMov, ContaBancaria to Conta and Balcao to BalcaoCheque. No setter validates its input. It
''' has no method returning the wrapped object; derived classes reach it through the Protected
''' field.
''' </summary>
Public Class _MovimentoBancario

    Protected _obj As TesBE100.TesBEMovimentoBancario

    Public Sub New()
        Me._obj = New TesBE100.TesBEMovimentoBancario
    End Sub

    Public Property DataMovimento() As Date
        Get
            Return Me._obj.DataMov
        End Get
        Set(ByVal Value As Date)
            Me._obj.DataMov = Value
        End Set
    End Property

    Public Property Movimento() As String
        Get
            Return Me._obj.Movimento
        End Get
        Set(ByVal Value As String)
            Me._obj.Movimento = Value
        End Set
    End Property

    Public Property Numero() As String
        Get
            Return Me._obj.Numero
        End Get
        Set(ByVal Value As String)
            Me._obj.Numero = Value
        End Set
    End Property

    Public Property ContaBancaria() As String
        Get
            Return Me._obj.Conta
        End Get
        Set(ByVal Value As String)
            Me._obj.Conta = Value
        End Set
    End Property

    Public Property Rubrica() As String
        Get
            Return Me._obj.Rubrica
        End Get
        Set(ByVal Value As String)
            Me._obj.Rubrica = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; the sign of the amount is not checked or adjusted here.
    ''' </summary>
    Public Property Valor() As Double
        Get
            Return Me._obj.Valor
        End Get
        Set(ByVal Value As Double)
            Me._obj.Valor = Value
        End Set
    End Property

    Public Property SerieOriginal() As String
        Get
            Return Me._obj.SerieOriginal
        End Get
        Set(ByVal Value As String)
            Me._obj.SerieOriginal = Value
        End Set
    End Property

    Public Property Balcao() As String
        Get
            Return Me._obj.BalcaoCheque
        End Get
        Set(ByVal Value As String)
            Me._obj.BalcaoCheque = Value
        End Set
    End Property

    Public Property Observacoes() As String
        Get
            Return Me._obj.Observacoes
        End Get
        Set(ByVal Value As String)
            Me._obj.Observacoes = Value
        End Set
    End Property

    ''' <summary>
    ''' TipoEntidade and Entidade are independent strings; nothing here checks that the entity
    ''' belongs to the given type.
    ''' </summary>
    Public Property TipoEntidade() As String
        Get
            Return Me._obj.TipoEntidade
        End Get
        Set(ByVal Value As String)
            Me._obj.TipoEntidade = Value
        End Set
    End Property

    Public Property Entidade() As String
        Get
            Return Me._obj.Entidade
        End Get
        Set(ByVal Value As String)
            Me._obj.Entidade = Value
        End Set
    End Property

    Public Property TipoDocOriginal() As String
        Get
            Return Me._obj.TipoDocOriginal
        End Get
        Set(ByVal Value As String)
            Me._obj.TipoDocOriginal = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Integer, while the Numero and SerieOriginal properties beside it are text, so an
    ''' original document number that is not numeric cannot be held here.
    ''' </summary>
    Public Property NumDocOriginal() As Integer
        Get
            Return Me._obj.NumDocOriginal
        End Get
        Set(ByVal Value As Integer)
            Me._obj.NumDocOriginal = Value
        End Set
    End Property

End Class
