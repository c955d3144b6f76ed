Imports MotorIIObj
Imports Microsoft.ApplicationBlocks.Data

Public Class Instrumentos
    Inherits GlobalConfig


    ''' <summary>
    ''' Requires "Visualizar" rather than the "Consultar" used elsewhere. Returns Instrumento and
    ''' Descricao for every row.
    ''' </summary>
    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Instrumentos", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("SELECT     Instrumento, Descricao FROM         Instrumentos"))
    End Function

End Class
