''' <summary>
''' Attribute carrying one text per property, at most one per property. In this code the text is
''' either a tag such as Selectable or a form like "Fac_Mor as Morada".
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class DecorationAttribute
    Inherits Attribute
    Private _description As String

    Public Sub New(ByVal description As String)
        _description = description
    End Sub

    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

End Class
