Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

Public Class Nacionalidades
    Inherits GlobalConfig

    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet

        ' The caller needs the Visualizar right on Nacionalidades. The method then returns the
        ' code and description of every nationality; the format string has no placeholders, so it
        ' passes through unchanged.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Nacionalidades", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select nacionalidade,descricao from Nacionalidades "))

    End Function
End Class
