''' <summary>
''' Plain data holder that keeps CentroCusto, a Double Reparticao and an Index in its own fields,
''' with no wrapped object and no checks on any value.
''' </summary>
Public Class ChavesReparticao
    Private _centroCusto As String
    Private _reparticao As Double
    Private _index As Integer

    Public Property CentroCusto() As String
        Get
            Return _centroCusto
        End Get
        Set(ByVal value As String)
            _centroCusto = value
        End Set
    End Property

    Public Property Reparticao() As Double
        Get
            Return _reparticao
        End Get
        Set(ByVal value As Double)
            _reparticao = value
        End Set
    End Property

    ''' <summary>
    ''' Index is only stored; nothing in this class reads it or ties it to a position.
    ''' </summary>
    Public Property Index() As Integer
        Get
            Return _index
        End Get
        Set(ByVal value As Integer)
            _index = value
        End Set
    End Property

End Class
