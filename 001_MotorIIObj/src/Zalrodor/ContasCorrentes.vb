' Zalrodor variant of _ContasCorrentes that adds a public Linhas array. Its getObj returns the
' base object and does not touch Linhas.
Imports CctBE100

Namespace Zalrodor
    Public Class ContasCorrentes
        Inherits _ContasCorrentes

        Public Linhas As LinhaContasCorrentes()

        Public Overrides Function getObj() As CctBEPendente
            Return MyBase.getObj()
        End Function

    End Class
End Namespace
