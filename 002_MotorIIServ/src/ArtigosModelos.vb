''' <summary>
''' Returns every Modelos row, with columns from GetPropertiesDecorated on MotorIIObj.Modelo, after
''' the "Consultar" check on "MarcasModelos".
''' </summary>
Public Class ArtigosModelos
    Inherits GlobalConfig

    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "MarcasModelos", "Consultar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Dim strSQL As String
        strSQL = String.Format("select {0} from Modelos", GetPropertiesDecorated(GetType(MotorIIObj.Modelo)))
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSQL)
    End Function

End Class
