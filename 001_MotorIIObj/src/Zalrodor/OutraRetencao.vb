' Zalrodor variant of _OutraRetencao whose getObj750 override returns the base-built object
' unchanged.
Imports BasBE100

Namespace Zalrodor
    Public Class OutraRetencao
        Inherits _OutraRetencao

        Public Overrides Function getObj750() As BasBEOutraRetencao
            Return MyBase.getObj750()
        End Function
    End Class
End Namespace
