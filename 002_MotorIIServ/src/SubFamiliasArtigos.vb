Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads item subfamilies from SubFamilias in p.Empresa's database. Both methods require Consultar
''' on the Familias attribute of "Categorias de Informação". GetAll returns a DataSet matched by
''' partial family text, and GetOneObj maps one exact row into a SubFamilia object.
''' </summary>
Public Class SubFamiliasArtigos
    Inherits MotorIIServ.GlobalConfig
    Public Function GetAll(ByVal Familia As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "Familias", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' The LIKE pattern matches any family containing the text. Familia "A" matches "A1" and
        ' "BA", and an empty or Nothing Familia gives '%%', which matches every non-NULL family.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select [Familia],[SubFamilia] ,[Descricao] from SubFamilias where Familia like '%' + @Familia + '%'", New SqlParameter("@Familia", If(Familia, String.Empty)))
    End Function
    Public Function GetOneObj(ByVal Familia As String, ByVal Subfamilia As String, ByVal p As Permissao) As SubFamilia
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "Familias", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If


        ' Both Familia and SubFamilia must match exactly.
        Dim dstSF = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT     SubFamilia, Descricao FROM  SubFamilias WHERE  Familia= @Familia and SubFamilia=@SubFamilia", New SqlParameter("@Familia", If(Familia, String.Empty)), New SqlParameter("@SubFamilia", If(Subfamilia, String.Empty)))

        Dim sf As SubFamilia
        ' No matching row gives Nothing instead of an exception. Otherwise only the first row is
        ' mapped.
        If dstSF.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else
            sf = New SubFamilia()
            sf.SubFamilia = CStr(dstSF.Tables(0).Rows(0)("SubFamilia"))
            sf.Descricao = CStr(dstSF.Tables(0).Rows(0)("Descricao"))

            Return sf
        End If
    End Function
End Class
