Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads sales document series from SeriesVendas in p.Empresa's database. Each method first
''' requires Visualizar on "Documentos de Venda" with the document type as the attribute, and throws
''' otherwise. Depending on the overload, series are selected by type, by active or inactive state
''' through the serieInactiva column, or by type and series.
''' </summary>
Public Class SeriesVendas
    Inherits MotorIIServ.GlobalConfig

    ''' <summary>
    ''' Always filters on TipoDoc and returns every column of every series of that type, active or
    ''' not.
    ''' </summary>
    Public Function GetOne(ByVal tipoDoc As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Venda", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from SeriesVendas Where TipoDoc=@TipoDoc", New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)))
    End Function
    ''' <summary>
    ''' Returns only active series (serieInactiva=0), always filtered by TipoDoc, so an empty
    ''' TipoDoc matches only rows with an empty type.
    ''' </summary>
    Public Function GetAll(ByVal TipoDoc As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Venda", TipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Dim query As String = "SELECT     TipoDoc, Serie, Descricao, Numerador, DataUltimoDocumento, DataInicial, DataFinal,SeriePorDefeito" & _
                  " FROM  SeriesVendas where serieInactiva=0 and TipoDoc = @TipoDoc"

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(TipoDoc, String.Empty)))
    End Function

    Public Function GetAll(ByVal TipoDoc As String, ByVal VerActivas As Boolean, ByVal VerInactivas As Boolean, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Venda", TipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Dim query As String = "SELECT     TipoDoc, Serie, Descricao, Numerador, DataUltimoDocumento, DataInicial, DataFinal,SeriePorDefeito" & _
                  " FROM  SeriesVendas "
        If ((VerActivas And VerInactivas)) Then
            If (String.IsNullOrEmpty(TipoDoc) = False) Then
                query = query & " WHERE TipoDoc = @TipoDoc"
            End If
        Else
            ' With both flags False, neither branch below adds a condition, so the result is the
            ' same as with both True.
            If String.IsNullOrEmpty(TipoDoc) = False Then
                query = query & " WHERE TipoDoc = @TipoDoc"
                ' Comparison binds tighter than And, so this reads VerActivas And (VerInactivas =
                ' False).
                If VerActivas And VerInactivas = False Then
                    query = query & " and serieInactiva=0"
                End If
                ' Not binds tighter than And, so this reads (Not VerActivas) And VerInactivas.
                If Not VerActivas And VerInactivas Then
                    query = query & " and serieInactiva=1"
                End If
            Else
                ' Without a type the state condition must open the WHERE clause itself, hence
                ' "where" here and "and" above.
                If VerActivas And VerInactivas = False Then
                    query = query & " where serieInactiva=0"
                End If
                If Not VerActivas And VerInactivas Then
                    query = query & " where serieInactiva=1"
                End If
            End If
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(TipoDoc, String.Empty)))
    End Function

    ''' <summary>
    ''' Returns all columns of the series matching both TipoDoc and Serie.
    ''' </summary>
    Public Function GetNumViasDoc(tipoDoc As String, serie As String, p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Venda", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim query As String

        query = "Select * From SeriesVendas Where TipoDoc=@TipoDoc and Serie=@Serie"

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)), New SqlParameter("@Serie", If(serie, String.Empty)))
    End Function
End Class
