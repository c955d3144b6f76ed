Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads absence types from the Faltas table in p.Empresa's database. Both methods require
''' Visualizar on the Faltas attribute of "Categorias de Informação" and throw otherwise.
''' </summary>
Public Class TiposFaltas
    Inherits MotorIIServ.GlobalConfig
    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "Faltas", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' Returns every column of the absence whose code equals chave; Nothing becomes an empty
        ' code.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from Faltas Where Falta=@Falta", New SqlParameter("@Falta", If(chave, String.Empty)))
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "Faltas", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Returns only the falta code and Descricao for all rows.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select falta,Descricao from Faltas "))
    End Function
End Class
