' Stand-in for the ERP's platform (StdPlatBS100.StdPlatBS: opening a company, accounting year,
' log, report printing, attachments) and its administration engine (AdmEngine100). The ERP is a
' whole host program that cannot be had here and is not rebuilt. The report renderer writes a
' small text file naming the report, the selection formula and the formulas set; attachments are
' recorded in memory. User and password are taken as given (sign-in is not rebuilt).
Imports StdPlatBS100.StdBSTipos

Namespace StdPlatBS100

    Public Class StdBSConfApl
        Public Property AbvtApl As String
        Public Property Instancia As String
        Public Property Utilizador As String
        Public Property PwdUtilizador As String
        Public Property LicVersaoMinima As String
        Public Property VersaoPrincipal As String
    End Class

    Public Class StdBSTipos
        Public Enum CRPEExportDestino
            edImpressora = 0
            edFicheiro = 1
        End Enum

        Public Enum CRPEExportFormat
            efPDF = 0
            efCrystal = 1
        End Enum

        Public Enum CRPESentidoOrdenacao
            crAscendente = 0
        End Enum
    End Class

    Public Class StdPlatBS
        Private _empresa As String

        Public ReadOnly Property FuncoesGlobais As New StdBSFuncoesGlobais
        Public ReadOnly Property Log As New StdBSLog
        Public ReadOnly Property Mapas As New StdBSMapas
        Public ReadOnly Property Anexos As New StdBSAnexos

        ''' <summary>Opens the platform on a company that has a connection string.</summary>
        Public Function AbrePlataformaEmpresa(ByVal empresa As String, ByVal transaccao As StdBE100.StdBETransaccao, ByVal conf As StdBSConfApl, ByVal tipo As StdBE100.StdBETipos.EnumTipoPlataforma) As Object
            If System.Configuration.ConfigurationManager.ConnectionStrings(empresa) Is Nothing Then
                Throw New Exception("A empresa " & empresa & " não existe.")
            End If
            _empresa = empresa
            Return Me
        End Function

        Public Sub FechaPlataforma()
            _empresa = Nothing
        End Sub

        Public Sub FechaPlataformaEmpresa()
            _empresa = Nothing
        End Sub
    End Class

    Public Class StdBSFuncoesGlobais
        ''' <summary>The accounting year of a month: the calendar year, as the company keeps it.</summary>
        Public Function DaAnoContabilistico(ByVal empresa As String, ByVal mes As Integer, ByVal ano As Integer) As Short
            Return CShort(ano)
        End Function
    End Class

    Public Class StdBSLog
        Public ReadOnly Property Linhas As New List(Of String)

        Public Sub ActualizaLinha(ByVal apl As String, ByVal entidade As String, ByVal operacao As StdBE100.StdBETipos.EnumTipoOperLog, ByVal mensagem As String, ByVal chaves() As Object)
            Linhas.Add(apl & " " & entidade & " " & operacao.ToString() & " " & mensagem)
        End Sub
    End Class

    ''' <summary>
    ''' The report renderer. ImprimeListagem writes, to the file set by SetFileProp, the report's
    ''' name, the format, the selection formula, then each formula and parameter set.
    ''' </summary>
    Public Class StdBSMapas
        Private ReadOnly _definicoes As New List(Of String)
        Private _formato As CRPEExportFormat
        Private _ficheiro As String

        Public Property Destino As CRPEExportDestino

        Public Sub Inicializar(ByVal apl As String)
            _definicoes.Clear()
        End Sub

        Public Sub AddFormula(ByVal nome As String, ByVal valor As String)
            _definicoes.Add("Formula " & nome & "=" & valor)
        End Sub

        Public Sub AddParametro(ByVal nome As String, ByVal valor As String)
            _definicoes.Add("Parametro " & nome & "=" & valor)
        End Sub

        Public Sub SetFileProp(ByVal formato As CRPEExportFormat, ByVal ficheiro As String)
            _formato = formato
            _ficheiro = ficheiro
        End Sub

        Public Function ImprimeListagem(ByVal mapa As String, ByVal titulo As String, ByVal destino As String, ByVal copias As Integer, ByVal documento As String, ByVal formulaSeleccao As String, ByVal sentido As CRPESentidoOrdenacao, ByVal a As Boolean, ByVal b As Boolean, ByVal c As String, ByVal d As Boolean, ByVal cultura As StdBE100.StdBETipos.EnumGlobalCultures, ByVal e As Boolean, ByVal f As String) As Boolean
            If Me.Destino <> CRPEExportDestino.edFicheiro Then Return False
            Dim linhas As New List(Of String) From {"Mapa: " & mapa, "Formato: " & _formato.ToString(), "Seleccao: " & formulaSeleccao}
            linhas.AddRange(_definicoes)
            IO.File.WriteAllLines(_ficheiro, linhas)
            Return True
        End Function
    End Class

    ''' <summary>An attachment the platform took: the table, the document's id, the file's name and bytes.</summary>
    Public Class StdBSAnexo
        Public Property Tabela As Integer
        Public Property Chave As String
        Public Property Ficheiro As String
        Public Property Conteudo As Byte()
    End Class

    Public Class StdBSAnexos
        ''' <summary>Every attachment taken in this process, in order.</summary>
        Public Shared ReadOnly Property Registados As New List(Of StdBSAnexo)

        ''' <summary>
        ''' Takes the file as the ERP's home system reads a path: backslashes, single or doubled,
        ''' separate folders. The file must exist.
        ''' </summary>
        Public Sub AdicionaAnexoSemDescricao(ByVal tabela As StdPlatBE100.StdBETipos.EnumTabelaAnexos, ByVal ficheiro As String, ByVal chave As String)
            Dim caminho = Text.RegularExpressions.Regex.Replace(ficheiro, "[\\/]+", IO.Path.DirectorySeparatorChar)
            SyncLock Registados
                Registados.Add(New StdBSAnexo With {.Tabela = tabela, .Chave = chave, .Ficheiro = IO.Path.GetFileName(caminho), .Conteudo = IO.File.ReadAllBytes(caminho)})
            End SyncLock
        End Sub
    End Class

End Namespace

Namespace AdmEngine100

    Public Class clsCriaMotorAdm
        Public Function CriaMotorADM(ByVal tipo As StdBE100.StdBETipos.EnumTipoPlataforma, ByVal plataforma As Object, ByVal instancia As String) As clsMotorAdm
            Return New clsMotorAdm
        End Function
    End Class

    Public Class clsMotorAdm
        Public ReadOnly Property Empresas As New clsEmpresas
    End Class

    Public Class clsEmpresas
        ''' <summary>The company's record: its code as its name; the other identification fields are not kept here.</summary>
        Public Function Edita(ByVal codigo As String) As clsFichaEmpresa
            Return New clsFichaEmpresa With {.IDNome = codigo}
        End Function
    End Class

    Public Class clsFichaEmpresa
        Public Property IDNome As String = ""
        Public Property IDMorada As String = ""
        Public Property IDLocalidade As String = ""
        Public Property IDCodPostal As String = ""
        Public Property IDTelefone As String = ""
        Public Property IDFax As String = ""
        Public Property IFNIF As String = ""
        Public Property ICCapitalSocial As String = ""
        Public Property ICConservatoria As String = ""
        Public Property ICMatricula As String = ""
        Public Property ICMoedaCapSocial As String = ""
    End Class

End Namespace
