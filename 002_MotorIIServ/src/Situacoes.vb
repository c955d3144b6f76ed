Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Lists the Situacao codes and descriptions in p.Empresa's database after ValidaUtilizador grants
''' Visualizar on the Situacoes attribute of "Categorias de Informação". Otherwise it throws before
''' querying.
''' </summary>
Public Class Situacoes
    Inherits MotorIIServ.GlobalConfig
    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "Situacoes", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("SELECT     Situacao, Descricao FROM         Situacoes"))
    End Function
End Class
