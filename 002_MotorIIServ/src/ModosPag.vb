Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

Public Class ModosPag
    Inherits GlobalConfig

    ''' <summary>
    ''' Obtem Todos os Modos de Pagamento
    ''' </summary>
    ''' <returns>DataSet</returns> 
    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet

        ' The caller needs the Visualizar right on CondPag, or the method throws before any query
        ' runs. It then returns Movim and Descricao of every DocumentosBancos row with modorec=1,
        ' using the connection of p.Empresa.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "CondPag", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim sql As String = "SELECT Movim, Descricao from DocumentosBancos WHERE modorec=1"
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)

    End Function

End Class
