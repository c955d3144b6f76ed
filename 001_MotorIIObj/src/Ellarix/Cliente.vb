Namespace Ellarix
    ''' <summary>
    ''' Ellarix client: the base client with its third-party type, a code of TipoTerceiros.
    ''' </summary>
    Public Class Cliente
        Inherits _Cliente

        <Decoration("TipoTerceiro")>
        Public Property TipoTerceiro() As String
            Get
                Return _obj.TipoTerceiro
            End Get
            Set(ByVal value As String)
                _obj.TipoTerceiro = value
            End Set
        End Property

    End Class
End Namespace
