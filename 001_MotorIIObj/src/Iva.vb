''' <summary>
''' Wraps a BasBE100.BasBEIva created in the constructor, passing description and rate through
''' unchanged, while the code setter refuses two reserved values.
''' </summary>
Public Class Iva

    Private _obj As BasBE100.BasBEIva

    Public Sub New()
        Me._obj = New BasBE100.BasBEIva 'Inicializar o objecto.
    End Sub


    Public Property IVA() As String
        Get
            Return Me._obj.IVA
        End Get
        Set(ByVal Value As String)
            ' The match is exact: "98" or "99" throw and leave the stored code as it was, while "
            ' 98" or "098" are stored like any other value.
            Select Case Value
                Case "98", "99"
                    Throw New Exception("Código 98 ou 99 não são permitidos.")
                Case Else
                    Me._obj.IVA = Value
            End Select

        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return Me._obj.Descricao
        End Get
        Set(ByVal Value As String)
            Me._obj.Descricao = Value
        End Set
    End Property

    Public Property Taxa() As Single
        Get
            Return Me._obj.Taxa
        End Get
        Set(ByVal Value As Single)
            Me._obj.Taxa = Value
        End Set
    End Property

End Class
