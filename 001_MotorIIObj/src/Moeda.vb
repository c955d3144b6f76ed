''' <summary>
''' Wraps a BasBE100.BasBEMoeda created in the constructor, which also stamps its exchange date with
''' the current moment. Code, description and symbol pass straight through, and getObj returns the
''' wrapped object for use with the library.
''' </summary>
Public Class Moeda

		Private _obj As BasBE100.BasBEMoeda

		<Decoration("Selectable")>
    Property Moeda() As String
			Get
				Return Me._obj.Moeda

			End Get
			Set(ByVal Value As String)
				Me._obj.Moeda = Value

			End Set
		End Property

		<Decoration("Selectable")>
    Property Descricao() As String
			Get
				Return Me._obj.Descricao

			End Get
			Set(ByVal Value As String)
				Me._obj.Descricao = Value

			End Set
		End Property

		<Decoration("Selectable")>
    Property Simbolo() As String
			Get
				Return Me._obj.Simbolo

			End Get
			Set(ByVal Value As String)
				Me._obj.Simbolo = Value

			End Set
		End Property

		Public Sub New()
			Me._obj = New BasBE100.BasBEMoeda
        Me._obj.DataCambio = Now

    End Sub

		Public Function getObj() As BasBE100.BasBEMoeda
			Return Me._obj
		End Function

	End Class
