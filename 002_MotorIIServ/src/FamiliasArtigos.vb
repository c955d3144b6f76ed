Imports MotorIIObj
Imports Microsoft.ApplicationBlocks.Data


Public Class FamiliasArtigos
    Inherits GlobalConfig


    ''' <summary>
    ''' Returns all columns of the Familias rows whose familia equals the code, after a "Consultar"
    ''' check. A Nothing code is sent as "".
    ''' </summary>
    Public Function GetOne(ByVal familia As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Familias", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from Familias Where familia=@familia", New SqlClient.SqlParameter("@familia", If(familia, "")))
    End Function

    ''' <summary>
    ''' Same permission check as GetOne, but returns every row of Familias.
    ''' </summary>
    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Familias", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select * from Familias"))
    End Function


    ''' <summary>
    ''' Builds a Familia from the first matching row, or returns Nothing when no row matches. Only
    ''' the Familia and Descricao columns are read.
    ''' </summary>
    Public Function GetOneObj(ByVal familia As String, ByVal p As Permissao) As Familia

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Familias", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim ds As DataSet = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT     Familia, Descricao FROM         Familias WHERE     (Familia = @familia)", New SqlClient.SqlParameter("@familia", If(familia, "")))

        If ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else

            Dim obj As New Familia

            ' Values come from the DataRow as Object and are converted implicitly into the Familia
            ' properties.
            obj.Familia = ds.Tables(0).Rows(0)("Familia")
            obj.Descricao = ds.Tables(0).Rows(0)("Descricao")

            Return obj

        End If
    End Function

End Class
