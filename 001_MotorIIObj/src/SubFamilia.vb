Imports BasBE100

Public Class SubFamilia
    ''' <summary>
    ''' Every property reads and writes straight through to this object, so the class holds no other
    ''' state.
    ''' </summary>
    Private _obj As BasBESubFamilia

    Public Sub New()
        ' Created in the constructor, so the properties can be used as soon as the instance
        ' exists.
        _obj = New BasBESubFamilia
    End Sub

    Public Property SubFamilia() As String
        Get
            Return _obj.SubFamilia
        End Get
        Set(ByVal value As String)
            _obj.SubFamilia = value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return _obj.Descricao
        End Get
        Set(ByVal value As String)
            _obj.Descricao = value
        End Set
    End Property

End Class
