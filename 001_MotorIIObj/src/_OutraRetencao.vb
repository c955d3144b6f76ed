' Keeps its values in its own fields and builds a BasBEOutraRetencao only when getObj750 is
' called, converting TipoValor from Boolean to 1 or 0 on the way. Each call returns a new object,
' so later property changes do not reach objects already returned.
Imports BasBE100

Public Class _OutraRetencao
    Private _tipoEntidade As String
    Private _entidade As String
    ''' <summary>
    ''' Stored as Double while the Valor property is typed String, so every read and write goes
    ''' through an implicit conversion.
    ''' </summary>
    Private _valor As Double
    Private _tipoValor As Boolean
    Private _tipoRendimento As String
    Private _TipoEntidadeRetencao As String
    Private _EntidadeRetencao As String
    Private _PendenteAGerar As String

    Public Property TipoEntidade() As String
        Get
            Return _tipoEntidade
        End Get
        Set(ByVal value As String)
            _tipoEntidade = value
        End Set
    End Property

    Public Property Entidade() As String
        Get
            Return _entidade
        End Get
        Set(ByVal value As String)
            _entidade = value
        End Set
    End Property

    Public Property Valor() As String
        Get
            ' The Double is returned as text: 12.5 comes back as "12.5" under a culture that uses
            ' the point as decimal separator.
            Return _valor
        End Get
        Set(ByVal value As String)
            ' Text is parsed into the Double here: "10" becomes 10, while non-numeric text such as
            ' "abc" throws InvalidCastException and leaves the previous value.
            _valor = value
        End Set
    End Property

    Public Property TipoValor() As Boolean
        Get
            Return _tipoValor
        End Get
        Set(ByVal value As Boolean)
            _tipoValor = value
        End Set
    End Property

    Public Property TipoRendimento() As String
        Get
            Return _tipoRendimento
        End Get
        Set(ByVal value As String)
            _tipoRendimento = value
        End Set
    End Property

    Public Property TipoEntidadeRetencao() As String
        Get
            Return _TipoEntidadeRetencao
        End Get
        Set(ByVal value As String)
            _TipoEntidadeRetencao = value
        End Set
    End Property

    Public Property EntidadeRetencao() As String
        Get
            Return _EntidadeRetencao
        End Get
        Set(ByVal value As String)
            _EntidadeRetencao = value
        End Set
    End Property

    Public Property PendenteAGerar() As String
        Get
            Return _PendenteAGerar
        End Get
        Set(ByVal value As String)
            _PendenteAGerar = value
        End Set
    End Property

    Public Overridable Function getObj750() As BasBEOutraRetencao
        Dim obj As New BasBEOutraRetencao

        obj.TipoEntidade = _tipoEntidade
        obj.Entidade = _entidade
        obj.Valor = _valor

        ' Maps the Boolean to the numeric form the wrapped object takes: True gives 1 and False
        ' gives 0.
        If _tipoValor = True Then
            obj.TipoValor = 1
        Else
            obj.TipoValor = 0
        End If
        obj.TipoRendimento = _tipoRendimento
        obj.TipoEntidadeRetencao = _TipoEntidadeRetencao
        obj.EntidadeRetencao = _EntidadeRetencao
        obj.PendenteAGerar = _PendenteAGerar
        Return obj
    End Function
End Class
