Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
''' <summary>
''' Handles municipality records grouped under a district. Writes go through
''' MotorPRI.RecursosHumanos.DistritoConcelhos, which takes the concelho before the district. Reads
''' join Concelhos with Distritos directly, and each method checks the DistritoConcelho permission
''' first.
''' </summary>
Public Class DistritosConcelho
    Inherits GlobalConfig

    ''' <summary>
    ''' Creates or updates the municipality identified by the district and concelho pair. An
    ''' existing record is loaded first so its other fields survive, and all three input fields must
    ''' be non-empty.
    ''' </summary>
    Public Sub Add(ByVal obj As MotorIIObj.DistritoConcelho, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcelho", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        If Len(obj.Distrito) = 0 Then
            Throw New Exception("O campo Distrito não está preenchido")
        End If
        If Len(obj.Concelho) = 0 Then
            Throw New Exception("O campo Concelho não está preenchido")
        End If
        If Len(obj.Descricao) = 0 Then
            Throw New Exception("A Descrição não está preenchida")
        End If

        ' Declared as Object, so the property assignments below are late-bound and checked only at
        ' run time.
        Dim objConcelho As Object = New RhpBE100.RhpBEDistritoConcelho
        If MotorPRI.RecursosHumanos.DistritoConcelhos.Existe(obj.Concelho, obj.Distrito) Then objConcelho = MotorPRI.RecursosHumanos.DistritoConcelhos.Edita(obj.Concelho, obj.Distrito)

        objConcelho.Concelho = obj.Concelho
        objConcelho.Descricao = obj.Descricao
        objConcelho.Distrito = obj.Distrito

        MotorPRI.RecursosHumanos.DistritoConcelhos.Actualiza(objConcelho)
    End Sub

    ''' <summary>
    ''' Takes Distrito then Concelho, but the engine call below receives them in reverse order. Keep
    ''' that mapping when changing either signature.
    ''' </summary>
    Public Sub Delete(ByVal Distrito As String, ByVal Concelho As String, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcelho", "Apagar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        If Len(Distrito) = 0 Then
            Throw New Exception("O campo Distrito não está preenchido")
        End If
        If Len(Concelho) = 0 Then
            Throw New Exception("O campo Concelho não está preenchido")
        End If

        MotorPRI.RecursosHumanos.DistritoConcelhos.Remove(Concelho, Distrito)
    End Sub

    ''' <summary>
    ''' Returns the row for the given pair, or an empty table. The left join keeps a concelho whose
    ''' district code has no row in Distritos, with DistritoDescricao then null.
    ''' </summary>
    Public Function GetOne(ByVal Distrito As String, ByVal Concelho As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcelho", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "select Concelhos.Distrito,Distritos.Descricao DistritoDescricao,Concelhos.Concelho,Concelhos.Descricao ConcelhoDescricao from Concelhos left join Distritos on Concelhos.Distrito=Distritos.Distrito Where Concelhos.Distrito=@Distrito and Concelho=@Concelho",
                                        New SqlParameter("@Distrito", If(Distrito, "")),
                                        New SqlParameter("@Concelho", If(Concelho, "")))
    End Function

    ''' <summary>
    ''' Uses the same columns and join as GetOne, for every municipality of every district,
    ''' unfiltered.
    ''' </summary>
    Public Function GetAll(ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcelho", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("select Concelhos.Distrito,Distritos.Descricao DistritoDescricao,Concelhos.Concelho,Concelhos.Descricao ConcelhoDescricao from Concelhos left join Distritos on Concelhos.Distrito=Distritos.Distrito"))
    End Function
End Class
