' Maintains district, municipality and parish records. Add and Delete check the
' "DistritoConcFreguesia" permission ("Criar" or "Apagar"), require every key field, and pass the
' work to MotorPRI's human-resources DistritoConcFreguesias. The reads check "Visualizar" and
' query Concelhos joined to Distritos and Freguesias directly through SqlHelper. Add works as an
' upsert: an existing parish is loaded and overwritten, and a missing one is created.
Imports System.Data.SqlClient
Public Class DistritosConcFreguesia
    Inherits GlobalConfig


    Public Overloads Sub Add(ByVal obj As MotorIIObj.DistritoConcFreguesia, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcFreguesia", "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")

        ' Len of Nothing is 0, so both null and empty fields are rejected here.
        If Len(obj.Distrito) = 0 Then Throw New Exception("O campo Distrito não está preenchido")
        If Len(obj.Concelho) = 0 Then Throw New Exception("O campo Concelho não está preenchido")
        If Len(obj.Freguesia) = 0 Then Throw New Exception("A Freguesia não está preenchida")
        If Len(obj.Descricao) = 0 Then Throw New Exception("A Descrição não está preenchida")

        Dim _motorObj = New RhpBE100.RhpBEDistritoConcFreguesia

        ' The platform keys take parish, municipality and district in that order, the reverse of
        ' this class's parameter lists. Actualiza saves either the loaded record or the new one.
        If MotorPRI.RecursosHumanos.DistritoConcFreguesias.Existe(obj.Freguesia, obj.Concelho, obj.Distrito) Then
            _motorObj = MotorPRI.RecursosHumanos.DistritoConcFreguesias.Edita(obj.Freguesia, obj.Concelho, obj.Distrito)

        End If

        _motorObj.Concelho = obj.Concelho
        _motorObj.Distrito = obj.Distrito
        _motorObj.Freguesia = obj.Freguesia
        _motorObj.Descricao = obj.Descricao

        MotorPRI.RecursosHumanos.DistritoConcFreguesias.Actualiza(_motorObj)

    End Sub

    Public Overloads Sub Delete(ByVal Distrito As String, ByVal Concelho As String, ByVal Freguesia As String, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcFreguesia", "Apagar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        If Len(Distrito) = 0 Then Throw New Exception("O campo Distrito não está preenchido")
        If Len(Concelho) = 0 Then Throw New Exception("O campo Concelho não está preenchido")
        If Len(Freguesia) = 0 Then Throw New Exception("A Freguesia não está preenchida")

        ' Arguments are reordered to the platform's parish, municipality, district key order.
        MotorPRI.RecursosHumanos.DistritoConcFreguesias.Remove(Freguesia, Concelho, Distrito)
    End Sub

    ''' <summary>
    ''' The WHERE clause filters on Freguesias columns, so municipalities without a matching parish
    ''' give no row and an empty DataSet is returned. Values are sent as parameters, with Nothing
    ''' turned into "".
    ''' </summary>
    Public Overloads Function GetOne(ByVal Distrito As String, ByVal Concelho As String, ByVal Freguesia As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcFreguesia", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Dim strsql As String = "select Concelhos.Distrito,Distritos.Descricao DistritoDescricao,Concelhos.Concelho,Concelhos.Descricao ConcelhoDescricao, Freguesias.Freguesia, Freguesias.Descricao FreguesiaDescricao" &
                        " from Concelhos" &
                        " left join Distritos on Concelhos.Distrito=Distritos.Distrito" &
                        " left join Freguesias on Freguesias.Concelho=Concelhos.Concelho and Freguesias.Distrito=Distritos.Distrito" &
                        " Where Freguesias.Distrito=@Distrito and Freguesias.Concelho=@Concelho and Freguesia=@Freguesia"


        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strsql,
                                                                          New SqlParameter("@Distrito", If(Distrito, "")),
                                                                          New SqlParameter("@Concelho", If(Concelho, "")),
                                                                          New SqlParameter("@Freguesia", If(Freguesia, "")))
    End Function

    ''' <summary>
    ''' Returns one row per parish for every municipality. A municipality with no parish still gives
    ''' one row with NULL parish columns, and a missing district gives a NULL district description.
    ''' </summary>
    Public Overloads Function GetAll(ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "DistritoConcFreguesia", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Dim sql As String = String.Format("select Concelhos.Distrito,Distritos.Descricao DistritoDescricao,Concelhos.Concelho,Concelhos.Descricao ConcelhoDescricao, Freguesias.Freguesia, Freguesias.Descricao FreguesiaDescricao" &
                      " from Concelhos" &
                      " left join Distritos on Concelhos.Distrito=Distritos.Distrito" &
                      " left join Freguesias on Freguesias.Concelho=Concelhos.Concelho and Freguesias.Distrito=Distritos.Distrito")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function
End Class
