Imports MotorIIObj
Imports AdmEngine100
Imports BasBE100
Imports StdPlatBS100
Imports Microsoft.ApplicationBlocks.Data


Public Class DocCustosIntegracao
    Inherits GlobalConfig

    ''' <summary>
    ''' Throws unless the user has "Consulta" rights on DocumentosCompra. It then returns every row
    ''' of the V_CloudCustos view, read through the connection string for the company in p.Empresa.
    ''' </summary>
    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCompra", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' The format string has no placeholders, so the query text passes through unchanged.
        Dim sSQL As String = String.Format("select * from V_CloudCustos")
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sSQL)

    End Function

    ''' <summary>
    ''' Uses the same permission check as GetAll, but reads the V_CloudCustosArtigos view.
    ''' </summary>
    Public Function GetAllArtigos(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCompra", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim sSQL As String = String.Format("select * from V_CloudCustosArtigos")
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sSQL)

    End Function

End Class
