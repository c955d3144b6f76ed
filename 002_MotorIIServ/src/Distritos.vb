Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
''' <summary>
''' Handles district records. Writes go through MotorPRI.RecursosHumanos.Distritos, while reads
''' query the Distritos table directly. Every method checks the caller's Distritos permission before
''' anything else.
''' </summary>
Public Class Distritos
    Inherits GlobalConfig

    ''' <summary>
    ''' Creates or updates a district. When the code already exists the stored record is loaded
    ''' first, so only Distrito and Descricao are overwritten. Len treats Nothing as zero, so
    ''' missing and empty fields are rejected alike.
    ''' </summary>
    Public Sub Add(ByVal obj As MotorIIObj.Distrito, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Distritos", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        If Len(obj.Distrito) = 0 Then
            Throw New Exception("O campo Distrito não está preenchido")
        End If
        If Len(obj.Descricao) = 0 Then
            Throw New Exception("A Descrição não está preenchida")
        End If

        Dim objDistrito As New RhpBE100.RhpBEDistrito
        If MotorPRI.RecursosHumanos.Distritos.Existe(obj.Distrito) Then objDistrito = MotorPRI.RecursosHumanos.Distritos.Edita(obj.Distrito)

        objDistrito.Distrito = obj.Distrito
        objDistrito.Descricao = obj.Descricao

        MotorPRI.RecursosHumanos.Distritos.Actualiza(objDistrito)
    End Sub

    Public Sub Delete(ByVal chave As String, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Distritos", "Apagar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' An empty key fails here before the engine is called.
        If Len(chave) = 0 Then
            Throw New Exception("O campo Distrito não está preenchido")
        End If

        MotorPRI.RecursosHumanos.Distritos.Remove(chave)
    End Sub

    Public Function GetOne(ByVal chave As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Distritos", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Descricao is returned as DistritoDescricao, the same column name DistritosConcelho uses.
        ' An unknown code yields an empty table rather than an error, and a Nothing key is sent as
        ' an empty string.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select Distrito,Descricao DistritoDescricao from Distritos Where Distrito=@Distrito", New SqlParameter("@Distrito", If(chave, "")))
    End Function

    Public Function GetAll(ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Distritos", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Returns every district unfiltered. String.Format has no arguments here, so the text
        ' passes through as written.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select Distrito,Descricao DistritoDescricao from Distritos "))
    End Function
End Class
