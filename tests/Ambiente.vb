Imports System.Configuration
Imports Microsoft.ApplicationBlocks.Data
Imports Microsoft.Data.Sqlite

' The tests share the databases and folders named in App.config, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What a caller sets up before using the services: the company and system databases made anew
''' from the stubs/ scripts, the folders the settings name, and the ERP engine opened on the
''' company. Each test builds its own.
''' </summary>
Public Class Ambiente
    Public Const Empresa As String = "DEMO"
    Public ReadOnly Motor As New ErpBS100.ErpBS
    Public ReadOnly Admin As New MotorIIObj.Permissao("adm", Empresa, True)

    Public Sub New()
        SqliteConnection.ClearAllPools()
        CriaBase(Empresa, "sql/empresa.sql")
        CriaBase("Empre", "sql/empre.sql")
        For Each pasta In {"pdf", "anexos", "logs"}
            IO.Directory.CreateDirectory(pasta)
        Next
        Motor.AbreEmpresa(Empresa, "adm", "")
    End Sub

    Private Shared Sub CriaBase(ByVal nome As String, ByVal script As String)
        Dim ligacao = ConfigurationManager.ConnectionStrings(nome).ConnectionString
        IO.File.Delete(New SqliteConnectionStringBuilder(ligacao).DataSource)
        Using con As New SqliteConnection(ligacao)
            con.Open()
            Using cmd = con.CreateCommand()
                cmd.CommandText = IO.File.ReadAllText(script)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Runs SQL on the company database (or another, by connection name) with @p0, @p1... as the values.</summary>
    Public Shared Sub Executa(ByVal sql As String, ByVal ParamArray valores As Object())
        ExecutaEm(Empresa, sql, valores)
    End Sub

    Public Shared Sub ExecutaEm(ByVal nome As String, ByVal sql As String, ByVal ParamArray valores As Object())
        Dim parametros = valores.Select(Function(v, i) New SqlClient.SqlParameter("@p" & i, v)).ToArray()
        SqlHelper.ExecuteNonQuery(ConfigurationManager.ConnectionStrings(nome).ConnectionString, CommandType.Text, sql, parametros)
    End Sub

    ''' <summary>A user of the system database with a profile that grants the listed entity/attribute/operation triples.</summary>
    Public Shared Function Utilizador(ByVal codigo As String, ByVal ParamArray direitos As String()) As MotorIIObj.Permissao
        ExecutaEm("Empre", "INSERT INTO Utilizadores (Codigo, Administrador) VALUES (@p0, 0)", codigo)
        ExecutaEm("Empre", "INSERT INTO Permissoes (Utilizador, Empresa, Perfil) VALUES (@p0, @p1, @p0)", codigo, Empresa)
        For i = 0 To direitos.Length - 1 Step 3
            ExecutaEm("Empre", "INSERT INTO PermissoesVarPerfis (Perfil, Empresa, Entidade, Atributo, Operacao) VALUES (@p0, @p1, @p2, @p3, @p4)", codigo, Empresa, direitos(i), direitos(i + 1), direitos(i + 2))
        Next
        Return New MotorIIObj.Permissao(codigo, Empresa, False)
    End Function

    ''' <summary>A service of type T joined to the opened engine, as the caller joins it.</summary>
    Public Function Servico(Of T As {MotorIIServ.GlobalConfig, New})() As T
        Dim s As New T
        s.MotorPRI = Motor
        Return s
    End Function
End Class
