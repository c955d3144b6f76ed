Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads purchase document series from SeriesCompras in p.Empresa's database. Every method first
''' requires Visualizar on "Documentos de Compra" with the document type as the attribute. GetOne
''' and GetNumViasDoc return every column, while GetAll returns a fixed column list.
''' </summary>
Public Class SeriesCompras
    Inherits MotorIIServ.GlobalConfig

    ''' <summary>
    ''' Always filters on TipoDoc, so a Nothing or empty tipoDoc matches only rows whose TipoDoc is
    ''' empty. It can return several rows, one per series of the type.
    ''' </summary>
    Public Function GetOne(ByVal tipoDoc As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Compra", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from SeriesCompras Where tipoDoc=@TipoDoc", New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)))
    End Function

    ''' <summary>
    ''' The TipoDoc filter is added only when tipoDoc is non-empty; otherwise every series of every
    ''' purchase type is returned.
    ''' </summary>
    Public Function GetAll(ByVal tipoDoc As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Compra", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim query As String = "SELECT     TipoDoc, Serie, Descricao, Numerador, DataUltimoDocumento, DataInicial, DataFinal" & _
                  " FROM  SeriesCompras"

        If (String.IsNullOrEmpty(tipoDoc) = False) Then
            query = query & " WHERE TipoDoc = @TipoDoc"
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)))
    End Function

    ''' <summary>
    ''' Returns all columns of the series row matching both TipoDoc and Serie. An empty DataTable
    ''' means no such series exists.
    ''' </summary>
    Public Function GetNumViasDoc(tipoDoc As String, serie As String, p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Compra", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim query As String

        query = "Select * From SeriesCompras Where TipoDoc=@TipoDoc and Serie=@Serie"

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)), New SqlParameter("@Serie", If(serie, String.Empty)))
    End Function
End Class
