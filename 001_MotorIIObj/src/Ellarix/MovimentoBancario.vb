' Ellarix bank movement whose getObj hands out the inherited _obj, typed as
' TesBEMovimentoBancario.
Imports TesBE100

Namespace Ellarix

    Public Class MovimentoBancario
        Inherits _MovimentoBancario

        Public Function getObj() As TesBEMovimentoBancario
            Return _obj
        End Function
    End Class

End Namespace
