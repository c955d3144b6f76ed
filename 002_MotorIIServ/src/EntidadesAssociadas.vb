Imports MotorIIObj
Imports Microsoft.ApplicationBlocks.Data

Public Class EntidadesAssociadas
    Inherits GlobalConfig

#Region "Add"

    ''' <summary>
    ''' Saves one association and returns True, or throws. Only TipoEntidade "C" (the Clientes
    ''' permission) and "F" (the Fornecedores permission) get a "Criar" check, so any other
    ''' non-empty type skips the permission check. The permission check runs before the other field
    ''' checks, so a user without rights sees the permission error even if other fields are blank.
    ''' </summary>
    Public Function Add(ByVal obj As MotorIIObj.EntidadesAssociadas, ByVal p As Permissao) As Boolean

        ' Len of a Nothing string is 0, so a missing type and an empty one both raise this error.
        If Len(obj.TipoEntidade) = 0 Then Throw New Exception("O campo Tipo Entidade não está preenchido")
        If obj.TipoEntidade = "C" Then
            'Clientes
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Criar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If
        End If
        If obj.TipoEntidade = "F" Then
            'Fornecedor
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Criar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If
        End If


        ' All three remaining key fields are required before the save. Together with TipoEntidade
        ' they make up the four-part key that Edit later uses to find the record.
        If Len(obj.Entidade) = 0 Then Throw New Exception("O campo Entidade não está preenchido")
        If Len(obj.TipoEntidadeAssociada) = 0 Then Throw New Exception("O campo TipoEntidadeAssociada não está preenchido")
        If Len(obj.EntidadeAssociada) = 0 Then Throw New Exception("O campo EntidadeAssociada não está preenchido")


        ' The object from obj.getObj() goes to the ERP engine held in MotorPRI, with an empty
        ' string as the second argument.
        MotorPRI.Base.EntidadesAssociadas.Actualiza(obj.getObj(), "")
        Return True

    End Function

#End Region

#Region "Edit"
    ''' <summary>
    ''' Changes the associated side of an existing association by removing it and adding it again.
    ''' The four key fields of obj locate the stored record. The record and its mirror are then
    ''' removed, obj's associated entity and type are replaced by the new values, and Add saves the
    ''' result. The caller's obj is changed by this call. Add checks "Criar" again, so the user
    ''' needs both "Modificar" and "Criar".
    ''' </summary>
    Public Sub Edit(ByVal obj As MotorIIObj.EntidadesAssociadas, ByVal novaEntidade As String, ByVal novoTipoEntidade As String, ByVal p As Permissao)

        If Len(obj.TipoEntidade) = 0 Then Throw New Exception("O campo Tipo Entidade não está preenchido")
        If obj.TipoEntidade = "C" Then
            'Clientes
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Modificar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If
        End If
        If obj.TipoEntidade = "F" Then
            'Fornecedor
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Modificar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If
        End If


        If Len(obj.Entidade) = 0 Then Throw New Exception("O campo Entidade não está preenchido")
        If Len(obj.TipoEntidadeAssociada) = 0 Then Throw New Exception("O campo TipoEntidadeAssociada não está preenchido")
        If Len(obj.EntidadeAssociada) = 0 Then Throw New Exception("O campo EntidadeAssociada não está preenchido")
        ' novaEntidade replaces EntidadeAssociada, not Entidade, so the main entity of the
        ' association stays the same.
        If Len(novaEntidade) = 0 Then Throw New Exception("O campo Nova Entidade não está preenchido")
        If Len(novoTipoEntidade) = 0 Then Throw New Exception("O campo Novo Tipo Entidade não está preenchido")


        'eliminar registo existente(Delete and Add)
        Dim objOrig As BasBE100.BasBEEntidadeAssociada = MotorPRI.Base.EntidadesAssociadas.Edita(obj.TipoEntidade, obj.Entidade, obj.TipoEntidadeAssociada, obj.EntidadeAssociada)
        ' Edita acts as the lookup here: a Nothing result means no record has this four-part key.
        If objOrig Is Nothing Then Throw New Exception("A Entidade Associada não existe")

        'eliminar ambos os registos
        MotorPRI.Base.EntidadesAssociadas.Remove(objOrig.TipoEntidade, objOrig.Entidade, objOrig.TipoEntidadeAssociada, objOrig.EntidadeAssociada)
        MotorPRI.Base.EntidadesAssociadas.Remove(objOrig.TipoEntidadeAssociada, objOrig.EntidadeAssociada, objOrig.TipoEntidade, objOrig.Entidade)


        'preparar objeto nova entidade
        obj.EntidadeAssociada = novaEntidade
        obj.TipoEntidadeAssociada = novoTipoEntidade


        'Adicionar nova entidade associada
        Add(obj, p)

    End Sub
#End Region

#Region "GetAll"
    ''' <summary>
    ''' Requires "Consultar" on all four categories. The first category that is missing throws its
    ''' own message. Returns every row of EntidadesAssociadas from the connection string named by
    ''' p.Empresa.
    ''' </summary>
    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Clientes!")
        End If
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Fornecedores!")
        End If
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Funcionarios", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Funcionários!")
        End If
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Outros Terceiros!")
        End If


        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select * from EntidadesAssociadas "))
    End Function
#End Region

#Region "GetAllByEntidade"
    ''' <summary>
    ''' Uses the same four permission checks as GetAll. It filters on Entidade only, so rows where
    ''' the code appears only as EntidadeAssociada are not returned. A Nothing code is sent as "".
    ''' </summary>
    Public Function GetAllByEntidade(ByVal Entidade As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Clientes!")
        End If
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Fornecedores!")
        End If
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Funcionarios", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Funcionários!")
        End If
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para visualizar Outros Terceiros!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT TipoEntidade, Entidade, TipoEntidadeAssociada, EntidadeAssociada FROM EntidadesAssociadas WHERE (Entidade = @Entidade)", New SqlClient.SqlParameter("@Entidade", If(Entidade, "")))
    End Function
#End Region

End Class
