' Zalrodor variant of _CentroCusto; its getObj750 override returns the base conversion unchanged.
Imports CblBE100

Namespace Zalrodor
    Public Class CentroCusto
        Inherits _CentroCusto

        Public Overrides Function getObj750() As CblBECentroCusto
            Return MyBase.getObj750()
        End Function
    End Class
End Namespace
