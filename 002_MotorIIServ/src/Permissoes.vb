Imports System.Data.SqlClient
Imports System.Configuration
Imports Microsoft.VisualBasic
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj
''' <summary>
''' Answers access questions against the "Empre" database. ValidaUtilizador decides whether the
''' caller in a Permissao may perform one action on one attribute of an entity, and VerifyAdmin
''' reads a user's Administrador flag. The two PermissoesDocumentos methods list the Atributo values
''' granted for viewing sales or purchase documents, or every document type for administrators.
''' Rights come from joining a user's profile rows in Permissoes with that profile's grants in
''' PermissoesVarPerfis. Most data classes call ValidaUtilizador first and throw when it returns
''' False. Readers opened here are closed in Finally blocks, so early returns and exceptions do not
''' leave them open.
''' </summary>
Public Class Permissoes
    Public Shared Function ValidaUtilizador(ByVal entidade As String, ByVal atributo As String, ByVal accao As String, ByVal p As Permissao) As Boolean
        Dim reader As SqlDataReader = Nothing
        Try
            Dim user As String = p.Utilizador
            ' A missing user is an error rather than a denial, so callers get an exception instead
            ' of False.
            If user Is Nothing Then
                Throw New Exception("O utilizador não se encontra autenticado !")
            End If

            ' Administrators return True before any database access.
            If (p.IsAdministrator = True) Then
                Return True
            End If

            Dim empresa As String = p.Empresa

            ' The profile assignment may be for this company or for '***', but the grant itself
            ' must be for this company. A grant whose Operacao is '---' matches any requested
            ' action. Arguments that are Nothing become String.Empty so that every parameter
            ' carries a value.
            reader = SqlHelper.ExecuteReader(GlobalConfig.GetConnectionString("Empre"), CommandType.Text, "Select PermissoesVarPerfis.Operacao FROM Permissoes INNER JOIN PermissoesVarPerfis ON Permissoes.Perfil = PermissoesVarPerfis.Perfil and  (Permissoes.Empresa = @Empresa or Permissoes.Empresa ='***')  WHERE (PermissoesVarPerfis.Atributo = @Atributo) AND (Permissoes.Utilizador = @Utilizador) and PermissoesVarPerfis.Empresa = @Empresa  and Entidade = @Entidade and  ( Operacao=@Operacao or Operacao = '---') ", New SqlParameter("@Empresa", If(empresa, String.Empty)), New SqlParameter("@Atributo", If(atributo, String.Empty)), New SqlParameter("@Utilizador", user), New SqlParameter("@Entidade", If(entidade, String.Empty)), New SqlParameter("@Operacao", If(accao, String.Empty)))

            ' Only the first matching row is read, because one grant is enough.
            If (reader.Read()) Then
                Dim operacao As String = ""
                If (Not reader.IsDBNull(0)) Then
                    operacao = reader.GetString(0)
                End If

                If (String.IsNullOrEmpty(operacao) = False) Then
                    ' The operation is checked again in code, so a NULL or empty Operacao yields
                    ' False even when a row matched. For example, accao "Visualizar" against a row
                    ' with "---" returns True.
                    If (operacao = "---" Or operacao = accao) Then
                        Return True
                    End If
                End If
            End If

            Return False

        Finally
            ' reader is still Nothing when the administrator shortcut or the missing-user
            ' exception exits before the query runs, which is why it is tested.
            If (reader IsNot Nothing) Then
                reader.Close()
            End If
        End Try
    End Function

    Public Shared Function VerifyAdmin(ByVal user As String) As Boolean
        ' Reads the "Empre" connection string straight from configuration instead of through
        ' GlobalConfig.GetConnectionString.
        Dim connection As String = ConfigurationManager.ConnectionStrings("Empre").ConnectionString
        ' Stays False when no user row exists or Administrador is NULL.
        Dim admin As Boolean
        Dim querystring As String = "Select Administrador From Utilizadores Where Codigo = @Codigo"
        ' ExecuteReader runs before the Try, so if it throws there is no reader to close.
        Dim reader As SqlDataReader = SqlHelper.ExecuteReader(connection, CommandType.Text, querystring, New SqlParameter("@Codigo", If(user, String.Empty)))
        Try
            If reader.Read() Then
                If Not reader.IsDBNull(0) Then
                    admin = reader.GetBoolean(0)
                End If
            End If
        Finally
            reader.Close()
        End Try
        Return admin
    End Function

    Public Shared Function PermissoesDocumentosVenda(ByVal user As String, p As Permissao) As DataTable
        Dim querystring As String

        ' Administrator status comes from the user argument and not from p.IsAdministrator; the
        ' company still comes from p.
        If VerifyAdmin(user) Then
            Dim obj As New TipoDocumentosVenda()
            Dim ds As DataTable = obj.GetAll(p).Tables(0)
            ' Removing Descricao leaves a single column, the same count as the one-column Atributo
            ' table that the non-admin path returns.
            ds.Columns.Remove("Descricao")
            Return ds
        End If

        ' The entity and the operation are fixed literals formatted into the text, while the
        ' company and the user go in as parameters. The result is the Atributo of each grant to
        ' view, or '---', sales documents.
        querystring = String.Format("Select PermissoesVarPerfis.Atributo FROM Permissoes INNER JOIN PermissoesVarPerfis ON Permissoes.Perfil = PermissoesVarPerfis.Perfil and  (Permissoes.Empresa = @Empresa or Permissoes.Empresa ='***')  WHERE  (Permissoes.Utilizador = @Utilizador) and PermissoesVarPerfis.Empresa = @Empresa  and Entidade = '{0}' and  ( Operacao='{1}' or Operacao = '---')", "Documentos de Venda", "Visualizar")

        Return SqlHelper.ExecuteDataset(GlobalConfig.GetConnectionString("Empre"), CommandType.Text, querystring, New SqlParameter("@Empresa", If(p.Empresa, String.Empty)), New SqlParameter("@Utilizador", If(user, String.Empty))).Tables(0)
    End Function

    Public Shared Function PermissoesDocumentosCompra(ByVal user As String, p As Permissao) As DataTable
        Dim querystring As String

        ' Same split as the sales version, but the administrator list comes from
        ' TipoDocumentosCompra.GetAll(p), which runs its own permission check with p.
        If VerifyAdmin(user) Then
            Dim obj As New TipoDocumentosCompra()
            Dim ds As DataTable = obj.GetAll(p).Tables(0)
            ds.Columns.Remove("Descricao")
            Return ds
        End If

        querystring = String.Format("Select PermissoesVarPerfis.Atributo FROM Permissoes INNER JOIN PermissoesVarPerfis ON Permissoes.Perfil = PermissoesVarPerfis.Perfil and  (Permissoes.Empresa = @Empresa or Permissoes.Empresa ='***')  WHERE  (Permissoes.Utilizador = @Utilizador) and PermissoesVarPerfis.Empresa = @Empresa  and Entidade = '{0}' and  ( Operacao='{1}' or Operacao = '---')", "Documentos de Compra", "Visualizar")

        Return SqlHelper.ExecuteDataset(GlobalConfig.GetConnectionString("Empre"), CommandType.Text, querystring, New SqlParameter("@Empresa", If(p.Empresa, String.Empty)), New SqlParameter("@Utilizador", If(user, String.Empty))).Tables(0)
    End Function
End Class
