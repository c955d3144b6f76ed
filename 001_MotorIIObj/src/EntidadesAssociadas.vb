''' <summary>
''' Wraps one BasBE100.BasBEEntidadeAssociada, created with the instance, and exposes its four key
''' fields as properties that write straight through to it. Every setter throws a plain Exception
''' when given Nothing or an empty string, and the stored value is left unchanged. Getters do no
''' checks. getObj hands back the wrapped object so it can be passed on to the library.
''' </summary>
Public Class EntidadesAssociadas
   Private _obj As BasBE100.BasBEEntidadeAssociada = New BasBE100.BasBEEntidadeAssociada()

   Public Property TipoEntidade() As String
     Get
       Return _obj.TipoEntidade
     End Get
     Set(ByVal value As String)
       ' A whitespace-only string such as " " passes this check; only Nothing and "" are rejected.
       If String.IsNullOrEmpty(value) Then Throw New Exception("TipoEntidade Inválido")
       _obj.TipoEntidade = value
     End Set
   End Property

 Public Property Entidade() As String
   Get
     Return _obj.Entidade
   End Get
   Set(ByVal value As String)
     If String.IsNullOrEmpty(value) Then
       Throw New Exception(" Entidade Inválida")
     Else
       _obj.Entidade = value
     End If
   End Set
 End Property

 Public Property TipoEntidadeAssociada() As String
   Get
     Return _obj.TipoEntidadeAssociada
   End Get
   Set(ByVal value As String)
     If String.IsNullOrEmpty(value) Then
       Throw New Exception(" TipoEntidadeAssociada Inválida")
     Else
       _obj.TipoEntidadeAssociada = value
     End If
   End Set
 End Property


 Public Property EntidadeAssociada() As String
   Get
     Return _obj.EntidadeAssociada
   End Get
   Set(ByVal value As String)
     If String.IsNullOrEmpty(value) Then
       Throw New Exception(" EntidadeAssociada Inválida")
     Else
       _obj.EntidadeAssociada = value
     End If
   End Set
 End Property


 Public Function getObj() As BasBE100.BasBEEntidadeAssociada
   Return Me._obj
 End Function

End Class
