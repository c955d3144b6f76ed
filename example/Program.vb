Imports System.Configuration
Imports Microsoft.Data.Sqlite
Imports MotorIIObj
Imports MotorIIServ

''' <summary>
''' The caller's part, as the web-service layer plays it: databases made from the stubs/ scripts,
''' the engine opened on the company, then a few services called with a Permissao.
''' </summary>
Module Program

    ''' <summary>
    ''' The two databases are rebuilt before the engine is opened. This way the company DEMO and the
    ''' user adm that AbreEmpresa and the Permissao name are already present.
    ''' </summary>
    Sub Main()
        ' The settings name files relative to the program's folder.
        Environment.CurrentDirectory = AppContext.BaseDirectory
        CriaBase("DEMO", "sql/empresa.sql", "INSERT INTO Paises (Pais, Descricao) VALUES ('PT', 'Portugal'), ('ES', 'Espanha'), ('FR', 'França')")
        CriaBase("Empre", "sql/empre.sql", "INSERT INTO Utilizadores (Codigo, Administrador) VALUES ('adm', 1)")

        Dim motor As New ErpBS100.ErpBS
        motor.AbreEmpresa("DEMO", "adm", "")
        Dim p As New Permissao("adm", "DEMO", True)

        Dim clientes As New Clientes.Flag With {.MotorPRI = motor}
        clientes.Add(New Flag.Cliente With {.Cliente = "C001", .Nome = "Alfa, Lda", .NumContribuinte = "500100200", .LocalOperacao = "0", .ContaCBL = "2111001"}, p)
        ' This client is given Pais ES, one of the three countries inserted above. C001 is added
        ' with no country set.
        clientes.Add(New Flag.Cliente With {.Cliente = "C002", .Nome = "Beta, SA", .NumContribuinte = "500300400", .LocalOperacao = "0", .Pais = "ES", .ContaCBL = "2112001"}, p)

        Dim c = clientes.GetOneObj("C002", p)
        Console.WriteLine("Cliente {0}: {1}, NIF {2}, país {3}, mercado {4}, conta {5}", c.Cliente, c.Nome, c.NumContribuinte, c.Pais, c.TipoMercado, c.ContaCBL)

        Console.WriteLine("Países:")
        ' GetAll hands back a DataSet, and only its first table is walked. The description is read
        ' from a column named PaisDescricao, not Descricao as in the Paises insert.
        For Each linha As DataRow In New Paises With {.MotorPRI = motor}.GetAll(p).Tables(0).Rows
            Console.WriteLine("  {0} - {1}", linha("Pais"), linha("PaisDescricao"))
        Next
    End Sub

    Private Sub CriaBase(ByVal nome As String, ByVal script As String, ByVal linhas As String)
        Dim ligacao = ConfigurationManager.ConnectionStrings(nome).ConnectionString
        ' Each run starts from a fresh file. File.Delete does nothing when the file is absent, so
        ' the first run works too.
        IO.File.Delete(New SqliteConnectionStringBuilder(ligacao).DataSource)
        Using con As New SqliteConnection(ligacao)
            con.Open()
            Using cmd = con.CreateCommand()
                ' The script and the extra rows go into one command text. The semicolon keeps the
                ' insert a separate statement even if the script does not end with one.
                cmd.CommandText = IO.File.ReadAllText(script) & ";" & linhas
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
