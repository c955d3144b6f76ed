Imports MotorIIObj
Imports Microsoft.ApplicationBlocks.Data
''' <summary>
''' Read-only access to payment conditions, guarded by the Visualizar action on CondPag.
''' </summary>
Public Class CondPagamentos
    Inherits GlobalConfig

    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "CondPag", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        ' The column list comes from GetPropertiesDecorated for CondPagamento, and the key has its
        ' quotes doubled.
        Dim sql As String = String.Format("Select {0} From CondPag Where CondPag='{1}'", GetPropertiesDecorated(GetType(CondPagamento)), Replace(chave, "'", "''"))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "CondPag", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        ' Returns a fixed column list, sorted by description.
        Dim sql As String = "Select condPag,descricao,dias,TipoCondicao,entradaInicial,NumPrestacoes,PeriodoPrestacoes From CondPag order by Descricao"
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

End Class
