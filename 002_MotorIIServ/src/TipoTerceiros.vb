Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads third-party types from TipoTerceiros in p.Empresa's database. Both methods require
''' Consultar on TipoTerceiros in "Categorias de Informação". The column list is not written out
''' here but produced by GetPropertiesDecoratedValue from the TipoTerceiro type, so the selected
''' columns follow that type.
''' </summary>
Public Class TipoTerceiros
    Inherits MotorIIServ.GlobalConfig

    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "TipoTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' One row per TipoTerceiro key; a Nothing chave becomes an empty key.
        Dim query = String.Format("Select {0} from TipoTerceiros where TipoTerceiro =@TipoTerceiro", GetPropertiesDecoratedValue(GetType(TipoTerceiro)))

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoTerceiro", If(chave, String.Empty)))
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "TipoTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Same column list as GetOne but with no filter, so every type is returned.
        Dim query = String.Format("Select {0} from TipoTerceiros", GetPropertiesDecoratedValue(GetType(TipoTerceiro)))

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query)

    End Function

End Class
