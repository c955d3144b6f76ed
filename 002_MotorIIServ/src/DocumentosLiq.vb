Imports CblBE100
Imports StdPlatBS100
Imports CmpBE100
Imports BasBE100
Imports StdBE100
Imports CctBE100
Imports MotorIIObj

Public Class DocumentosLiq

    Inherits GlobalConfig

    ''' <summary>
    ''' Rebuilds the header totals from the lines. For each line it sets fixed origin data, loads
    ''' its pending entry, sets signed amounts, picks the account state and asks the engine for a
    ''' history id. It then fills related data, restores the date, saves, and finally lists pending
    ''' items with fixed arguments and the liquidation date.
    ''' </summary>
    Public Sub Add(ByVal obj As CctBE100.CctBEDocumentoLiq, ByVal p As MotorIIObj.Permissao)

        ' Or evaluates both sides, but Len(Nothing) returns 0, so a Nothing type does not throw
        ' here.
        If obj.TipoEntidade Is Nothing Or Len(obj.TipoEntidade) = 0 Then Throw New Exception("O Tipo de Entidade é obrigatório no cabeçalho")

        If Not Permissoes.ValidaUtilizador("Documentos de Conta Corrente", obj.Tipodoc, "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If


        Dim pendente As CctBE100.CctBEPendente
        ' The date is kept because PreencheDadosRelacionados may change DataDoc; it is restored
        ' before saving.
        Dim dataLiq As Date = obj.DataDoc

        ' The caller's totals are discarded, so only the per-line sums below count.
        obj.ValorRec = 0
        obj.ValorDesconto = 0

        For Each l As CctBE100.CctBELinhaLiq In obj.LinhasLiquidacao

            ' A missing ModuloOrig aborts before any line is changed further.
            If l.ModuloOrig Is Nothing Then Throw New Exception("O campo ModuloOrig é de preenchimento obrigatório!")

            l.Entidade = obj.Entidade
            l.FilialOrig = "000"
            l.NumPrestacao = 1
            l.MoedaDocOrig = "EUR"
            l.TipoEntidade = obj.TipoEntidade
            ' Every line is assumed to come from branch "000", installment 1, in EUR at rate 1.
            l.NumDocOrigInt = l.NumDocOrig
            obj.ValorDesconto += l.ValorDesconto
            l.CambioDocOrig = 1
            l.MoedaDaUEMDocOrig = True
            l.CambioMBaseDocOrig = 1
            l.CambioMAltDocOrig = 1
            '************************************************
            pendente = MotorPRI.PagamentosRecebimentos.Pendentes.Edita(l.FilialOrig, l.ModuloOrig, l.TipoDocOrig, l.SerieOrig, l.NumDocOrig, 1, 0)
            ' A missing pending entry aborts the whole document before anything is saved.
            If pendente Is Nothing Then Throw New Exception(String.Format("Não existe o pendente do Documento TipoDoc={0},Serie={1},NumDoc={2}", l.TipoDocOrig, l.SerieOrig, l.NumDocOrig))

            '************************************************
            If l.ModuloOrig = "C" Then l.TipoEntidade = "F"
            '************************************************
            ' nao passa tudo recebe porque se recebes mais que um documento o valor fica acumulado
            ' no cabeçalho da liquidação e da erro quando envias se as contas correntes não estiverem parametrizadas a 1 to 1
            '************************************************
            l.TipoConta = pendente.TipoConta
            'SE FOR PENDENTE DE RECIBO OU RECIBO
            If l.ModuloOrig = "M" Or l.ModuloOrig = "C" Then
                ' Modules "M" and "C" store amounts negated and subtract the net amount from the
                ' header total. The pending balance is computed from the already negated ValorRec.
                obj.ValorRec -= (l.ValorRec - l.ValorDesconto)
                l.ValorOrig = pendente.ValorTotal * (-1)
                l.ValorRec = (l.ValorRec - l.ValorDesconto) * (-1)
                l.ValorPend = (pendente.ValorPendente + l.ValorRec + l.ValorDesconto) * (-1)
                l.ValorRecMoedaOrig = l.ValorRec
                l.ValorDescMoedaOrig = l.ValorDesconto
            End If

            'SE FOR PENDENTE DE DOCUMENTOS DE VENDA
            If l.ModuloOrig = "V" Then

                ' The sales document type is looked up for each line. Types marked "P" take the
                ' same negated path as "M" and "C". Otherwise, with ValorRec 100, ValorDesconto
                ' 10, ValorTotal 500 and ValorPendente 300, the header gains 90 and the line gets
                ' ValorOrig 500, ValorRec 90 and ValorPend 200. Lines from other modules leave the
                ' amounts and header total untouched.
                If MotorPRI.Vendas.TabVendas.Edita(l.TipoDocOrig).PagarReceber = "P" Then
                    obj.ValorRec -= (l.ValorRec - l.ValorDesconto)
                    l.ValorOrig = pendente.ValorTotal * (-1)
                    l.ValorRec = (l.ValorRec - l.ValorDesconto) * (-1)
                    l.ValorPend = (pendente.ValorPendente + l.ValorRec + l.ValorDesconto) * (-1)
                    l.ValorRecMoedaOrig = l.ValorRec
                    l.ValorDescMoedaOrig = l.ValorDesconto
                Else
                    obj.ValorRec += (l.ValorRec - l.ValorDesconto)
                    l.ValorOrig = pendente.ValorTotal
                    l.ValorRec = l.ValorRec - l.ValorDesconto
                    l.ValorPend = pendente.ValorPendente - l.ValorRec - l.ValorDesconto
                    l.ValorRecMoedaOrig = l.ValorRec
                    l.ValorDescMoedaOrig = l.ValorDesconto
                End If

            End If
            '************************************************
            'Apanha o estado
            '************************************************
            If l.TipoConta Is Nothing Then Throw New Exception("O tipo de Conta não está preenchido")

            ' The first state whose TipoConta matches the line is used. If none matches, Estado
            ' keeps its incoming value.
            Dim tContasEstado As CctBE100.CctBEContasEstadosCCT
            tContasEstado = MotorPRI.PagamentosRecebimentos.TabCCorrentes.Edita(obj.Tipodoc).ContasEstado
            For Each tEstado As CctBE100.CctBEContaEstadoCCT In tContasEstado
                If tEstado.TipoConta = l.TipoConta Then
                    l.Estado = tEstado.Estado
                    Exit For
                End If
            Next
            '************************************************
            'sem id historico não cria a linha
            '************************************************
            l.IDHistorico = MotorPRI.PagamentosRecebimentos.Liquidacoes.DaIdHistPendenteLinhaLiq(l)

        Next

        '************************************
        'Preenche Dados Relacionados
        '************************************
        MotorPRI.PagamentosRecebimentos.Liquidacoes.PreencheDadosRelacionados(obj)

        ' Restored as a short date string, so any time part is dropped.
        obj.DataDoc = dataLiq.ToShortDateString
        obj.Utilizador = p.Utilizador

        ' Saving happens only after every line was prepared; any earlier exception leaves nothing
        ' written.
        MotorPRI.PagamentosRecebimentos.Liquidacoes.Actualiza(obj)
        ' Called with fixed arguments and the liquidation date; the returned list is not used.
        MotorPRI.PagamentosRecebimentos.Pendentes.LstPendentesALiquidar("SOFRIO", "C", "CCH", "EUR", dataLiq, "PEN")

    End Sub

    ''' <summary>
    ''' Throws unless the user may view current-account documents of tipoDoc, then loads from branch
    ''' "000".
    ''' </summary>
    Public Function GetOne(ByVal tipoDoc As String, ByVal serie As String, ByVal numDoc As String, ByVal p As Permissao) As CctBE100.CctBEDocumentoLiq

        If Not Permissoes.ValidaUtilizador("Documentos de Conta Corrente", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return MotorPRI.PagamentosRecebimentos.Liquidacoes.Edita("000", tipoDoc, serie, numDoc)

    End Function

    Public Function Existe(ByVal TipoDoc As String, ByVal Serie As String, ByVal NumDoc As String) As Boolean
        Return MotorPRI.PagamentosRecebimentos.Liquidacoes.Existe("000", TipoDoc, Serie, NumDoc)
    End Function

    ''' <summary>
    ''' "M" selects the current-account module's series numbering.
    ''' </summary>
    Public Function ProximoNumero(ByVal TipoDoc As String, ByVal Serie As String) As Integer
        Return MotorPRI.Base.Series.ProximoNumero("M", TipoDoc, Serie, False)
    End Function

End Class
