''' <summary>
''' Returns all columns and rows of Bancos from p.Empresa's database after the "Consultar" check on
''' "Bancos", with no filter.
''' </summary>
Public Class Bancos
    Inherits GlobalConfig

    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Bancos", "Consultar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Dim strSQL As String
        strSQL = String.Format("select * from Bancos")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSQL)
    End Function

End Class
