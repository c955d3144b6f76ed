Namespace Flag
    ''' <summary>
    ''' Flag client: the base client with its ledger account and credit limit.
    ''' </summary>
    Public Class Cliente
        Inherits _Cliente

        ''' <summary>
        ''' Kept here only: the services write it to CnfTabLigCBL, not to the ERP client.
        ''' </summary>
        Private _contaCBL As String

        Public Property ContaCBL() As String
            Get
                Return _contaCBL
            End Get
            Set(ByVal value As String)
                _contaCBL = value
            End Set
        End Property

        Public Property LimiteCredito() As Double
            Get
                Return _obj.Limitecredito
            End Get
            Set(ByVal value As Double)
                _obj.Limitecredito = value
            End Set
        End Property

    End Class
End Namespace
