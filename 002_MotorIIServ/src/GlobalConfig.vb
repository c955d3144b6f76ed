Imports MotorIIObj

''' <summary>
''' Base class of the service classes. It holds the ERP engine, a platform object opened and closed
''' around single calls, and helpers for connection strings, column lists built by reflection and
''' plain SQL commands.
''' </summary>
Public Class GlobalConfig
    ''' <summary>
    ''' One platform instance per object, shared by AbrePlataforma, FechaPlataforma,
    ''' GetAnoContabilistico and RegisterLog.
    ''' </summary>
    Dim plat As New StdPlatBS100.StdPlatBS

    ''' <summary>
    ''' The shared constructor runs once per AppDomain, before the first use of GlobalConfig or a
    ''' subclass, so the resolve handler is added only once.
    ''' </summary>
    Shared Sub New()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
    End Sub


    ''' <summary>
    ''' Called when normal assembly loading fails. The PRIMAVERA_FOLDER setting is joined directly
    ''' to the simple assembly name and ".dll", so the setting must end with a path separator.
    ''' Returning Nothing lets the runtime report the failure. A missing setting throws on ToString.
    ''' </summary>
    Public Shared Function CurrentDomain_AssemblyResolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As System.Reflection.Assembly

        ' Try to load by filename from the configured PRIMAVERA folder

        Dim paramSearchFilename As String
        Dim objAssemblyName As New System.Reflection.AssemblyName(args.Name)
        paramSearchFilename = System.Configuration.ConfigurationManager.AppSettings. _
            Item("PRIMAVERA_FOLDER").ToString & objAssemblyName.Name & ".dll"
        If System.IO.File.Exists(paramSearchFilename) Then
            Return System.Reflection.Assembly.LoadFile(paramSearchFilename)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Nothing here assigns it. Callers must set it before using subclass methods that reach the
    ''' ERP engine.
    ''' </summary>
    Public Property MotorPRI As ErpBS100.ErpBS

    ''' <summary>
    ''' Empresa is the name of a connectionStrings entry. An unknown name returns Nothing, and
    ''' reading ConnectionString on it throws.
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal Empresa As String) As String
        Return System.Configuration.ConfigurationManager.ConnectionStrings(Empresa).ConnectionString
    End Function

    ''' <summary>
    ''' Joins all public property names with commas. The comparison with the length leaves out the
    ''' comma after the last name.
    ''' </summary>
    Protected Function GetProperties(ByVal tp As Type) As String
        Dim resp As String = ""
        Dim num As Integer = 0
        For Each pi As System.Reflection.PropertyInfo In tp.GetProperties
            num = num + 1
            resp = resp & pi.Name
            If tp.GetProperties.Length <> num Then
                resp = resp & ","
            End If
        Next

        Return resp
    End Function

    ''' <summary>
    ''' Lists only the properties carrying a DecorationAttribute. first means a name is already
    ''' written, so commas go before every later name. A property with two such attributes appears
    ''' twice.
    ''' </summary>
    Protected Function GetPropertiesDecorated(ByVal tp As Type) As String
        Dim resp As String = ""

        Dim first As Boolean = False
        For Each pi As System.Reflection.PropertyInfo In tp.GetProperties
            For Each attr As Attribute In pi.GetCustomAttributes(False)
                If TypeOf (attr) Is DecorationAttribute Then
                    If first Then
                        resp = resp & ","
                    End If
                    resp = resp & pi.Name
                    first = True
                End If
            Next
        Next

        Return resp
    End Function

    ''' <summary>
    ''' Using closes the connection even when the command throws. The result is the number of rows
    ''' affected.
    ''' </summary>
    Protected Function executeCommandNonQuery(ByVal commandString As String, ByVal p As Permissao) As Integer
        Dim con As New SqlClient.SqlConnection(GetConnectionString(p.Empresa))

        Using con
            con.Open()

            Dim cmd As New SqlClient.SqlCommand(commandString, con)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Protected Function executeReader(ByVal commandString As String, ByVal p As Permissao) As SqlClient.SqlDataReader
        ' The reader owns its connection: closing it closes the connection.
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(GetConnectionString(p.Empresa), CommandType.Text, commandString)
    End Function


    ''' <summary>
    ''' Like GetPropertiesDecorated, but emits each attribute's Description instead of the property
    ''' name. It is Shared, so it needs no instance.
    ''' </summary>
    Protected Shared Function GetPropertiesDecoratedValue(ByVal tp As Type) As String
        Dim resp As String = ""

        Dim first As Boolean = False
        For Each pi As System.Reflection.PropertyInfo In tp.GetProperties
            For Each attr As Attribute In pi.GetCustomAttributes(False)
                If TypeOf (attr) Is DecorationAttribute Then
                    Dim decorValue As String
                    decorValue = CType(attr, DecorationAttribute).Description

                    If first Then
                        resp = resp & ","
                    End If
                    resp = resp & decorValue
                    first = True
                End If
            Next
        Next

        Return resp
    End Function

    Protected Function Getfile(ByVal path As String) As Byte()
        Dim fs As System.IO.BinaryReader = New System.IO.BinaryReader( _
            System.IO.File.Open(path, System.IO.FileMode.Open, IO.FileAccess.Read))
        fs.BaseStream.Position = 0
        ' The length is converted to Int32, so a file longer than Int32.MaxValue bytes makes
        ' Convert.ToInt32 throw.
        Dim conteudo As Byte() = fs.ReadBytes(Convert.ToInt32(fs.BaseStream.Length))
        fs.Close()
        Return conteudo
    End Function


#Region "Gerir Plataforma"
    ''' <summary>
    ''' Logs in with the Utilizador and Password app settings and opens the platform for p.Empresa.
    ''' It returns the shared plat typed as Object. StdConfApli is declared as Object, so its
    ''' property names are resolved only at run time.
    ''' </summary>
    Protected Function AbrePlataforma(ByVal p As Permissao) As Object

        Dim StdConfApli As Object = New StdPlatBS100.StdBSConfApl
        StdConfApli.AbvtApl = "ERP"
        StdConfApli.Instancia = "Default"
        StdConfApli.Utilizador = System.Configuration.ConfigurationManager.AppSettings("Utilizador")
        StdConfApli.PwdUtilizador = System.Configuration.ConfigurationManager.AppSettings("Password")
        StdConfApli.LicVersaoMinima = "10.00"
        StdConfApli.VersaoPrincipal = "10.00"
        plat.AbrePlataformaEmpresa(p.Empresa, New StdBE100.StdBETransaccao, StdConfApli, StdBE100.StdBETipos.EnumTipoPlataforma.tpProfissional)

        Return plat
    End Function


    Protected Sub FechaPlataforma()
        plat.FechaPlataforma()
    End Sub

    ''' <summary>
    ''' Opens the platform, asks for the accounting year matching today's month and year, then
    ''' closes it. Every call therefore opens and closes the platform once.
    ''' </summary>
    Protected Function GetAnoContabilistico(ByVal p As Permissao) As Int16

        AbrePlataforma(p)

        GetAnoContabilistico = plat.FuncoesGlobais.DaAnoContabilistico(p.Empresa, DateTime.Now.Month, DateTime.Now.Year)

        FechaPlataforma()
    End Function

#End Region


#Region "Logs"

    ''' <summary>
    ''' Writes one log line under application "MII", opening and closing the platform around the
    ''' write.
    ''' </summary>
    Protected Sub RegisterLog(ByVal entidade As String, ByVal operacao As StdBE100.StdBETipos.EnumTipoOperLog, ByVal mensagem As String, ByVal chaves() As Object, ByVal p As Permissao)
        AbrePlataforma(p)
        plat.Log.ActualizaLinha("MII", entidade, operacao, mensagem, chaves)
        FechaPlataforma()
    End Sub

    ''' <summary>
    ''' Inserts one LogConfiguracao row per listed entity, eleven in all, each with all four flags
    ''' set to 1. No existence check runs first, and each insert opens its own connection.
    ''' </summary>
    Protected Sub ActivarLogs(ByVal p As Permissao)
        Dim EntidadesSuportadas() As String
        EntidadesSuportadas = {"Cliente", "Fornecedor", "OutrosTerceiros", "EntidadesAssociadas", "DocumentosVenda", "DocumentosCompra", "Vendedores", "Funcionarios", "Ferias", "Faltas", "HorasExtra"}
        Dim i As Integer
        For i = 0 To EntidadesSuportadas.Length - 1
            Dim sql As String = String.Format("INSERT INTO [LogConfiguracao] ([Apl], [Entidade], [Inserir], [Alterar], [Remover], [Outras]) VALUES ('MII','{0}',1,1,1,1)", EntidadesSuportadas(i))
            executeCommandNonQuery(sql, p)
        Next

    End Sub

#End Region

    Public Enum enumTipoEntidade As Integer
        C = 0
        F = 1
        Ambos = 2
    End Enum
End Class
