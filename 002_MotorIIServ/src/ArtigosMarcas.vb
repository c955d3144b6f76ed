''' <summary>
''' Returns every Marcas row, with columns from GetPropertiesDecorated on MotorIIObj.Marca, after
''' the "Consultar" check on "Marcas".
''' </summary>
Public Class ArtigosMarcas
    Inherits GlobalConfig

    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Marcas", "Consultar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Dim strSQL As String
        strSQL = String.Format("select {0} from Marcas", GetPropertiesDecorated(GetType(MotorIIObj.Marca)))
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSQL)
    End Function

End Class
