Namespace Ellarix
    ''' <summary>
    ''' Ellarix purchase document: the base header with its due date and exchange rate.
    ''' </summary>
    Public Class DocumentoCompra
        Inherits _DocumentoCompra

        Public Property DataVenc() As Date
            Get
                Return _obj.DataVenc
            End Get
            Set(ByVal value As Date)
                _obj.DataVenc = value
            End Set
        End Property

        Public Property Cambio() As Double
            Get
                Return _obj.Cambio
            End Get
            Set(ByVal value As Double)
                _obj.Cambio = value
            End Set
        End Property

    End Class
End Namespace
