''' <summary>
''' Keeps third-party bank accounts. The nested Ellarix class converts its own account objects with
''' GetObj, fixes the entity type to 'C' for deletes and lists, and builds the SQL for reads. The
''' outer methods check the user's "Bancos" permission, then pass writes to MotorPRI's
''' ContasBancariasTerceiros and run reads through SqlHelper on the connection string of p.Empresa.
''' Add, Edit and Delete check "Criar", the reads check "Visualizar", and a failed check throws
''' before any data is touched. When an added or edited account has Default set, Default is first
''' cleared on every type 'C' account of that entity, so among those accounts only the one being
''' saved can end up flagged.
''' </summary>
Public Class ContasBancariasTERC
    Inherits GlobalConfig


    ''' <summary>
    ''' Add and Edit pass the converted object straight to the base methods. Delete always passes
    ''' "C" as the entity type, so only type 'C' accounts can be removed through it.
    ''' </summary>
    Public Class Ellarix
        Inherits ContasBancariasTERC

        Public Overloads Sub Add(ByVal obj As MotorIIObj.Ellarix.ContaBancariaTerc, ByVal p As MotorIIObj.Permissao)
            MyBase.Add(obj.GetObj(), p)
        End Sub

        Public Overloads Sub Edit(ByVal obj As MotorIIObj.Ellarix.ContaBancariaTerc, ByVal p As MotorIIObj.Permissao)
            MyBase.Edit(obj.GetObj(), p)
        End Sub

        Public Overloads Sub Delete(ByVal Entidade As String, ByVal Conta As String, ByVal p As MotorIIObj.Permissao)
            MyBase.Delete("C", Entidade, Conta, p)
        End Sub

        ''' <summary>
        ''' Each value has its single quotes doubled before it goes into the text, so a value such
        ''' as A'B stays one literal. The filter is an exact match on entity, entity type and
        ''' account, and the base GetOne does the permission check.
        ''' </summary>
        Public Overloads Function GetOne(ByVal Entidade As String, ByVal Conta As String, ByVal TipoEntidade As String, ByVal p As MotorIIObj.Permissao) As DataSet
            Dim sql As String = "SELECT     Entidade, Conta, Banco, Balcao, NumConta, NIB, IBAN, SWIFT, BIC, [Default]" & _
               " FROM ContasBancariasTERC " & _
               "WHERE     (Entidade = '" & Replace(Entidade, "'", "''") & "') AND (TipoEntidade = '" & Replace(TipoEntidade, "'", "''") & "') and conta='" & Replace(Conta, "'", "''") & "'"
            Return GetOne(sql, p)
        End Function

        ''' <summary>
        ''' The entity is matched as a substring: "12" finds entities such as "A123" and "120". The
        ''' entity type is fixed to 'C'.
        ''' </summary>
        Public Overloads Function GetAll(ByVal Entidade As String, ByVal p As MotorIIObj.Permissao) As DataSet
            Dim sql As String = "SELECT     Entidade, Conta, Banco, Balcao, NumConta, NIB, IBAN, SWIFT, BIC, [Default]" & _
               " FROM ContasBancariasTERC " & _
               "WHERE     (Entidade LIKE '%" & Replace(Entidade, "'", "''") & "%') AND (TipoEntidade = 'C')"
            Return MyBase.GetAll(sql, p)
        End Function

    End Class

    '///////////////////////// BASE
    Public Overloads Sub Add(ByVal obj As BasBE100.BasBEContaBancariaTerc, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Bancos", "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        If obj.Default = True Then
            executeCommandNonQuery("UPDATE ContasBancariasTerc   SET [Default]=0 WHERE entidade='" & Replace(obj.Entidade, "'", "''") & "' and tipoentidade='C'", p)
        End If
        MotorPRI.Base.ContasBancariasTerceiros.Actualiza(obj)
    End Sub

    Public Overloads Sub Edit(ByVal obj As BasBE100.BasBEContaBancariaTerc, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Bancos", "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")

        ' Loads the stored account by type, entity and account code, then copies the eleven
        ' incoming fields onto it. Any other property of the stored entity keeps its saved value
        ' when Actualiza runs.
        Dim newObj As BasBE100.BasBEContaBancariaTerc = MotorPRI.Base.ContasBancariasTerceiros.Edita(obj.TipoEntidade, obj.Entidade, obj.Conta)

        If newObj Is Nothing Then Throw New Exception("Conta não encontrada!!!")
        If obj.Default = True Then
            executeCommandNonQuery("UPDATE ContasBancariasTerc   SET [Default]=0 WHERE entidade='" & Replace(obj.Entidade, "'", "''") & "' and tipoentidade='C'", p)
        End If
        newObj.Balcao = obj.Balcao
        newObj.Banco = obj.Banco
        newObj.BIC = obj.BIC
        newObj.Conta = obj.Conta
        newObj.Default = obj.Default
        newObj.Entidade = obj.Entidade
        newObj.IBAN = obj.IBAN
        newObj.NIB = obj.NIB
        newObj.NumConta = obj.NumConta
        newObj.SWIFT = obj.SWIFT
        newObj.TipoEntidade = obj.TipoEntidade
        MotorPRI.Base.ContasBancariasTerceiros.Actualiza(newObj)
    End Sub

    Public Overloads Sub Delete(ByVal TipoEntidade As String, ByVal Entidade As String, ByVal Conta As String, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Bancos", "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        MotorPRI.Base.ContasBancariasTerceiros.Remove(TipoEntidade, Entidade, Conta)
    End Sub

    ''' <summary>
    ''' GetOne and GetAll run the given SQL text unchanged, so callers must escape any values they
    ''' put into it.
    ''' </summary>
    Public Function GetOne(ByVal sql As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Bancos", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    Public Function GetAll(ByVal sql As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Bancos", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

End Class
