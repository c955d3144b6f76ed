''' <summary>
''' Exposes a BasBE100.BasBELocalOperacao, created with the instance, through two pass-through
''' properties; Local maps to the wrapped object's LocalOperacao field.
''' </summary>
Public Class LocalOperacao
  Private _obj As BasBE100.BasBELocalOperacao = New BasBE100.BasBELocalOperacao()

  <Decoration("Selectable")>
  Public Property Local() As String
    Get
      Return _obj.LocalOperacao
    End Get
    Set(ByVal value As String)
      _obj.LocalOperacao = value
    End Set
  End Property

  <Decoration("Selectable")>
  Public Property Descricao() As String
    Get
      Return _obj.Descricao
    End Get
    Set(ByVal value As String)
      _obj.Descricao = value
    End Set
  End Property

End Class
