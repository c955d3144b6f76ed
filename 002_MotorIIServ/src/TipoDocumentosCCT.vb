Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Lists current-account document types from documentosCCT and their series from seriescct in
''' p.Empresa's database. Every method first requires the "Consulta" action on DocumentosCCT in
''' "Categorias de Informação". Filters come from nature, document type and the Clientes and
''' OutrosDevedores flags, or from a CDU_UEDCC value. GetAllCCCPendentes and
''' GetAllSeriesTipoDocumentosCCT return the DataSet as an untyped Object.
''' </summary>
Public Class TipoDocumentosCCT
    Inherits MotorIIServ.GlobalConfig
    Public Function GetAll(ByVal p As Permissao, Natureza As String, TipoDocumento As String, Clientes As Boolean, OutrosDevedores As Boolean) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCCT", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Dim query As String
        ' Only "F" is translated, to "4"; any other TipoDocumento is passed on unchanged.
        Select Case TipoDocumento
            Case "F"
                TipoDocumento = "4"
        End Select
        ' IIf turns each Boolean into a 1 or 0 literal. Clientes True and OutrosDevedores False
        ' give "Clientes=1 and OutrosDevedores=0", and only rows with serieInactiva=0 are kept.
        query = String.Format("SELECT Documento, Descricao FROM documentosCCT WHERE serieInactiva=0 and Natureza=@Natureza and TipoDocumento=@TipoDocumento and Clientes={0} and OutrosDevedores={1}", IIf(Clientes, 1, 0), IIf(OutrosDevedores, 1, 0))

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@Natureza", If(Natureza, String.Empty)), New SqlParameter("@TipoDocumento", TipoDocumento))
    End Function
    Public Function GetAll(ByVal unidadeExploracao As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCCT", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim query As String = "select documento, descricao from documentosCCT "

        ' With a value, the filter needs an exact CDU_UEDCC match, excludes TipoDocumento 1 and 2,
        ' and requires Clientes=1. Empty or Nothing returns every document.
        If (String.IsNullOrEmpty(unidadeExploracao) = False) Then
            query = query & String.Format("WHERE     (CDU_UEDCC = @UnidadeExploracao) AND (TipoDocumento <> 2) AND (TipoDocumento <> 1) AND (Clientes = 1)")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@UnidadeExploracao", If(unidadeExploracao, String.Empty)))
    End Function

    Public Function GetAllCCCPendentes(ByVal UnidadeExploracao As String, ByVal p As Permissao)
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCCT", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' CDU_UEDCC is matched by substring, and only client documents with LimiteCredito=1 and
        ' Fornecedores=0 qualify.
        Dim query As String = "SELECT     Documento, Descricao FROM DocumentosCCT WHERE     (Clientes = 1) AND (Fornecedores = 0) AND (LimiteCredito = 1) AND (CDU_UEDCC like '%' + @UnidadeExploracao + '%')"
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@UnidadeExploracao", If(UnidadeExploracao, String.Empty)))
    End Function

    Public Function GetAllSeriesTipoDocumentosCCT(ByVal Documento As String, ByVal p As Permissao)
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCCT", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' Returns the active series of one document type in Ordem order.
        Dim query As String = "select serie,Descricao from seriescct where TipoDoc=@TipoDoc and SerieInactiva=0 order by Ordem"
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(Documento, String.Empty)))
    End Function
End Class
