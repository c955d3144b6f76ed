Imports System.Configuration
Imports MotorIIObj.Ellarix
Imports StdPlatBS100
Imports StdPlatBS100.StdBSTipos
Imports StdBE100
Imports MotorIIObj
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports BasBE100
Imports AdmEngine100

Public Class Mapas
    Inherits GlobalConfig

    ''' <summary>
    ''' Exports one purchase document to the file at caminho, as PDF or, when exportToCrystal is
    ''' True, in the efCrystal format. InicializarMapas opens a GCP session first. A selection
    ''' formula then picks the document by branch '000', series, type and number, and the NumVia
    ''' formula is set. The report name comes from the Config column of the first row from
    ''' SeriesCompras.GetNumViasDoc. FechaPlataformaEmpresa runs in Finally, so the company is
    ''' closed even when printing throws.
    ''' </summary>
    Public Sub DocToPdfCompras(ByVal numDoc As String, tipoDoc As String, serie As String, numVia As Mapa.ViaDocumento, caminho As String, ByVal p As Permissao, exportToCrystal As Boolean)

        If String.IsNullOrEmpty(numVia) Then
            Throw New Exception("O número de via é obrigatório.")
        End If

        Dim cnSoftwareGCP As New StdPlatBS100.StdPlatBS

        InicializarMapas(cnSoftwareGCP, "GCP", p)

        ' Series and type go through TextoFormula, so embedded quotes are doubled. numDoc goes
        ' through NumeroFormula, which throws for non-integer text. Example: serie A'B, tipoDoc
        ' ECF, numDoc " 012" gives {CabecCompras.Serie}='A''B' And {CabecCompras.TipoDoc}='ECF'
        ' And {CabecCompras.NumDoc}=12.
        Dim msSQLList As String = "{CabecCompras.Filial}='000' And {CabecCompras.Serie}=" + TextoFormula(serie) + " And {CabecCompras.TipoDoc}=" + TextoFormula(tipoDoc) + " And {CabecCompras.NumDoc}=" + NumeroFormula(numDoc) + " "

        'Formula de Via
        Dim msViaDoc As String = ""

        ' The via label reaches the report as a quoted formula literal; an enum value not listed
        ' here leaves msViaDoc empty.
        Select Case numVia
            Case Mapa.ViaDocumento.Original
                msViaDoc = "'Original'"
            Case Mapa.ViaDocumento.Duplicado
                msViaDoc = "'Duplicado'"
            Case Mapa.ViaDocumento.Triplicado
                msViaDoc = "'Triplicado'"
            Case Mapa.ViaDocumento.Quadriplicado
                msViaDoc = "'Quadriplicado'"
            Case Mapa.ViaDocumento.SegundaVia
                msViaDoc = "'2ª Via'"
        End Select


        'adiciona formula de via a ser impressa
        cnSoftwareGCP.Mapas.AddFormula("NumVia", msViaDoc)

        'Destino Disco
        cnSoftwareGCP.Mapas.Destino = CRPEExportDestino.edFicheiro

        If exportToCrystal = True Then
            cnSoftwareGCP.Mapas.SetFileProp(CRPEExportFormat.efCrystal, caminho)
        Else
            cnSoftwareGCP.Mapas.SetFileProp(CRPEExportFormat.efPDF, caminho)
        End If



        'tabela que vem da config 
        Try
            ' If GetNumViasDoc returns no rows, Rows(0) throws before printing, and the Finally
            ' block still closes the company.
            cnSoftwareGCP.Mapas.ImprimeListagem(New SeriesCompras().GetNumViasDoc(tipoDoc, serie, p).Tables(0).Rows(0).Item("Config").ToString, "", "W", 1, "S", msSQLList, CRPESentidoOrdenacao.crAscendente, False, True, "", False, StdBETipos.EnumGlobalCultures.gcTodassAssemblys, False, "")
        Finally
            cnSoftwareGCP.FechaPlataformaEmpresa()
        End Try


    End Sub



    ''' <summary>
    ''' Builds the output file name by plain concatenation, so caminho must already end with a path
    ''' separator. Example: caminho "out\", tipoDoc FA, serie A, numdoc 15 gives out\FA_A_15.pdf.
    ''' Printing is delegated to MotorPRI.Vendas.Documentos.ImprimeDocumento with branch "000" and
    ''' numVia passed through unchanged. No platform session is opened or closed in this method.
    ''' </summary>
    Public Sub DocToPdfVendas(ByVal numdoc As String, tipoDoc As String, serie As String, caminho As String, numVia As Integer)


        Dim nomeFicheiro As String = caminho + tipoDoc + "_" + serie + "_" + numdoc + ".pdf"

        Try

            MotorPRI.Vendas.Documentos.ImprimeDocumento(tipoDoc, serie, numdoc, "000", numVia, "", False, nomeFicheiro, 1)

        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Prints the MQuotas report for the document range numdocInicial to numdocFinal in an ERP
    ''' session. The range is passed as report parameters rather than as a selection formula, so
    ''' msSQLList stays empty. SegundaVia has no case here, so that value leaves the NumVia formula
    ''' empty.
    ''' </summary>
    Public Sub DocToPdfQuotasEllarix(ByVal numdocInicial As String, numdocFinal As String, tipoDoc As String, serie As String, numVia As Mapa.ViaDocumento, caminho As String, ByVal p As Permissao)

        If String.IsNullOrEmpty(numVia) Then
            Throw New Exception("O número de via é obrigatório.")
        End If

        Dim cnSoftwareERP As New StdPlatBS100.StdPlatBS


        InicializarMapas(cnSoftwareERP, "ERP", p)

        Dim msSQLList As String = ""

        Dim msViaDoc As String = ""


        Select Case numVia
            Case Mapa.ViaDocumento.Original
                msViaDoc = "'Original'"
            Case Mapa.ViaDocumento.Duplicado
                msViaDoc = "'Duplicado'"
            Case Mapa.ViaDocumento.Triplicado
                msViaDoc = "'Triplicado'"
            Case Mapa.ViaDocumento.Quadriplicado
                msViaDoc = "'Quadriplicado'"
        End Select


        ' The five parameters are registered before ImprimeListagem; Cliente is sent empty, so the
        ' report is not narrowed by customer.
        cnSoftwareERP.Mapas.AddParametro("NumDocInicial", numdocInicial)
        cnSoftwareERP.Mapas.AddParametro("NumDocFinal", numdocFinal)
        cnSoftwareERP.Mapas.AddParametro("Serie", serie)
        cnSoftwareERP.Mapas.AddParametro("TipoDoc", tipoDoc)
        cnSoftwareERP.Mapas.AddParametro("Cliente", "")
        cnSoftwareERP.Mapas.AddFormula("NumVia", msViaDoc)


        'Destino Disco
        cnSoftwareERP.Mapas.Destino = CRPEExportDestino.edFicheiro

        ' This report always goes to PDF at caminho; there is no efCrystal option here.
        cnSoftwareERP.Mapas.SetFileProp(CRPEExportFormat.efPDF, caminho)

        Try
            cnSoftwareERP.Mapas.ImprimeListagem("MQuotas", "", "W", 1, "N", msSQLList, CRPESentidoOrdenacao.crAscendente, False, True, "", False, StdBETipos.EnumGlobalCultures.gcTodassAssemblys, False, "")
        Finally
            cnSoftwareERP.FechaPlataformaEmpresa()
        End Try


    End Sub


    ''' <summary>
    ''' Prints a CabLiq document to PDF. It opens its own GCP session with the same settings that
    ''' InicializarMapas uses, but it does not register the InicializaParametros or DadosEmpresa
    ''' formulas. The report name is the Config column from SeriesCCT.GetOne, and the session is
    ''' closed with FechaPlataforma instead of FechaPlataformaEmpresa.
    ''' </summary>
    Sub DocToRecibo(ByVal Serie As String, ByVal TipoDoc As String, ByVal NumDoc As String, ByVal Caminho As String, ByVal NumVia As Mapa.ViaDocumento, ByVal p As Permissao)

        Dim CnSoftware As New StdPlatBS
        Dim StdAppSr As Object = New StdBSConfApl

        Dim ViaDoc As String

        StdAppSr.AbvtApl = "GCP"
        StdAppSr.Instancia = "default"
        ' The platform login credentials are read from the utilizador and password appSettings
        ' entries.
        StdAppSr.Utilizador = ConfigurationManager.AppSettings("utilizador")
        StdAppSr.PwdUtilizador = ConfigurationManager.AppSettings("password")
        StdAppSr.LicVersaoMinima = "10.00"
        StdAppSr.VersaoPrincipal = "10.00"

        Select Case NumVia
            Case Mapa.ViaDocumento.Original
                ViaDoc = "'Original'"
            Case Mapa.ViaDocumento.Duplicado
                ViaDoc = "'Duplicado'"
            Case Mapa.ViaDocumento.Triplicado
                ViaDoc = "'Triplicado'"
            Case Mapa.ViaDocumento.Quadriplicado
                ViaDoc = "'Quadriplicado'"
            Case Mapa.ViaDocumento.SegundaVia
                ViaDoc = "'2ª Via'"
            Case Else
                ViaDoc = ""
        End Select

        ' The company must be open before Mapas.Inicializar and AddFormula are called on
        ' CnSoftware.Mapas.
        CnSoftware.AbrePlataformaEmpresa(p.Empresa, Nothing, StdAppSr, StdBE100.StdBETipos.EnumTipoPlataforma.tpProfissional)

        CnSoftware.Mapas.Inicializar("GCP")

        CnSoftware.Mapas.AddFormula("NumVia", ViaDoc)

        CnSoftware.Mapas.Destino = CRPEExportDestino.edFicheiro

        Dim strSql As String = " {CabLiq.Filial}='000' and {CabLiq.Serie}=" + TextoFormula(Serie) + " and {CabLiq.tipodoc}=" + TextoFormula(TipoDoc) + " and {CabLiq.numdoc}=" + NumeroFormula(NumDoc) + ""

        CnSoftware.Mapas.SetFileProp(CRPEExportFormat.efPDF, Caminho)

        Try
            CnSoftware.Mapas.ImprimeListagem(New SeriesCCT().GetOne(TipoDoc, Serie, p).Tables(0).Rows(0).Item("Config").ToString, "", "W", 1, "S", strSql, CRPESentidoOrdenacao.crAscendente, False, True, "", False, StdBETipos.EnumGlobalCultures.gcTodassAssemblys, False, "")
        Finally
            CnSoftware.FechaPlataforma()
        End Try

    End Sub

    ''' <summary>
    ''' Wraps a value in single quotes and doubles any quote inside it, so it can sit in a report
    ''' formula as a string literal. Example: O'Neil becomes 'O''Neil'. Nothing becomes ''.
    ''' </summary>
    Private Shared Function TextoFormula(ByVal valor As String) As String
        Return "'" & If(valor, "").Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Round-trips the text through Long with the invariant culture, so only an optional sign,
    ''' digits and surrounding white space pass. Example: " 0042 " becomes 42. Nothing, empty text
    ''' or "1.5" throw, and values outside the Long range raise OverflowException.
    ''' </summary>
    Private Shared Function NumeroFormula(ByVal valor As String) As String
        Return Long.Parse(valor, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Opens the company on plat for module Tipo and reads the company record through an
    ''' AdmEngine100 admin engine. It then initialises Mapas for Tipo and registers the
    ''' InicializaParametros and DadosEmpresa formulas. The caller owns plat and must close the
    ''' company after printing.
    ''' </summary>
    Private Sub InicializarMapas(ByVal plat As StdPlatBS100.StdPlatBS, Tipo As String, ByVal p As Permissao)

        Dim StdAppSr As Object = New StdBSConfApl

        StdAppSr.AbvtApl = Tipo
        StdAppSr.Instancia = "default"
        StdAppSr.Utilizador = ConfigurationManager.AppSettings("utilizador")
        StdAppSr.PwdUtilizador = ConfigurationManager.AppSettings("password")
        StdAppSr.LicVersaoMinima = "10.00"
        StdAppSr.VersaoPrincipal = "10.00"

        Dim objEmp As Object


        objEmp = plat.AbrePlataformaEmpresa(p.Empresa, Nothing, StdAppSr, StdBE100.StdBETipos.EnumTipoPlataforma.tpProfissional)
        Dim engine As New AdmEngine100.clsCriaMotorAdm   ' Cria Objecto.

        Dim objEmpresa As AdmEngine100.clsFichaEmpresa
        objEmpresa = engine.CriaMotorADM(StdBE100.StdBETipos.EnumTipoPlataforma.tpProfissional, objEmp, "Default").Empresas.Edita(p.Empresa)

        plat.Mapas.Inicializar(Tipo)


        Dim str As String
        ' The resulting text ends with
        ' "TipoDesc:=1;RegimeIva:=3;DecQde:=1;DecPrecUnit:=2;MotivoIsencao:=' ';", so the report
        ' sees fixed values for these variables.
        str = "NumberVar TipoDesc;" & "NumberVar RegimeIva;" & "NumberVar DecQde;" & "NumberVar DecPrecUnit;" & "StringVar MotivoIsencao; " & "TipoDesc:=" & 1 & ";RegimeIva:=3;DecQde:=1;DecPrecUnit:=" & 2 & ";MotivoIsencao:=' ';"

        plat.Mapas.AddFormula("InicializaParametros", str)

        str = "StringVar Nome; StringVar Morada;" & "StringVar Localidade; StringVar CodPostal; StringVar Telefone; StringVar Fax; StringVar Contribuinte; StringVar CapitalSocial; StringVar Conservatoria; StringVar Matricula;StringVar MoedaCapitalSocial;"

        ' Each company field passes through TextoFormula, so an apostrophe in a name or address
        ' cannot end the literal early; a field that is Nothing becomes ''.
        str = str & "Nome:=" & TextoFormula(objEmpresa.IDNome)
        str = str & ";Morada:=" & TextoFormula(objEmpresa.IDMorada)
        str = str & ";Localidade:=" & TextoFormula(objEmpresa.IDLocalidade)
        str = str & ";CodPostal:=" & TextoFormula(objEmpresa.IDCodPostal)
        str = str & ";Telefone:=" & TextoFormula(objEmpresa.IDTelefone)
        str = str & ";Fax:=" & TextoFormula(objEmpresa.IDFax)
        str = str & ";Contribuinte:=" & TextoFormula(objEmpresa.IFNIF)
        str = str & ";CapitalSocial:=" & TextoFormula(objEmpresa.ICCapitalSocial)
        str = str & ";Conservatoria:=" & TextoFormula(objEmpresa.ICConservatoria)
        str = str & ";Matricula:=" & TextoFormula(objEmpresa.ICMatricula)
        str = str & ";MoedaCapitalSocial:=" & TextoFormula(objEmpresa.ICMoedaCapSocial)
        str = str & ";"

        plat.Mapas.AddFormula("DadosEmpresa", str)



    End Sub
End Class
