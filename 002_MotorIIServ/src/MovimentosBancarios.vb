Imports MotorIIObj
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports TesBE100

Public Class MovimentosBancarios
    Inherits GlobalConfig
    ''' <summary>
    ''' Accepts the Ellarix movement type, converts it with getObj, and defers to the base Add, so
    ''' the permission check and the user stamp still apply.
    ''' </summary>
    Public Class Ellarix
        Inherits MovimentosBancarios

        Public Overloads Sub Add(obj As MotorIIObj.Ellarix.MovimentoBancario, p As Permissao)
            MyBase.Add(obj.getObj, p)
        End Sub

    End Class

    Public Overloads Sub Add(obj As TesBEMovimentoBancario, p As Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "MovimentosBancarios", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Overwrites any user already on the movement with the authenticated user before
        ' MovimentoBancario.Actualiza saves it.
        obj.Utilizador = p.Utilizador

        MotorPRI.Tesouraria.MovimentoBancario.Actualiza(obj)
    End Sub
End Class
