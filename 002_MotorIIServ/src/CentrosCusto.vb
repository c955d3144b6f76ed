''' <summary>
''' Creates, updates and reads Centro records that the accounting engine MotorPRI.Contabilidade
''' holds per year. Writes go through CentrosCusto.Actualiza after ValidaUtilizador checks the
''' "PlanoCentros" right for the action. Reads either ask the engine for one record or run SQL on
''' PlanoCentros in p.Empresa's database. The nested Zalrodor class maps
''' MotorIIObj.Zalrodor.CentroCusto onto CblBECentroCusto and can spread one centre over many years.
''' Engine lookups take the Ano and Centro pair.
''' </summary>
Public Class CentrosCusto
    Inherits GlobalConfig

    ''' <summary>
    ''' Zalrodor.Add reaches this method for each record it creates, so the "Criar" check runs once
    ''' per created record.
    ''' </summary>
    Public Sub Add(obj As CblBE100.CblBECentroCusto, p As MotorIIObj.Permissao)
        If Permissoes.ValidaUtilizador("Categorias de Informação", "PlanoCentros", "Criar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        MotorPRI.Contabilidade.CentrosCusto.Actualiza(obj)
    End Sub

    Public Class Zalrodor
        Inherits CentrosCusto

        ''' <summary>
        ''' TipoConta is always set to "M". With no year given, the centre is written into every
        ''' fiscal year after 2011: created where missing, with only its description updated
        ''' where present. For example, years 2010 to 2014 touch 2012, 2013 and 2014. With a
        ''' year given, only that year is created. Creating checks "Criar", updating "Modificar".
        ''' </summary>
        Public Overloads Sub Add(obj As MotorIIObj.Zalrodor.CentroCusto, p As MotorIIObj.Permissao)
            Dim centroCusto As CblBE100.CblBECentroCusto = obj.getObj750
            centroCusto.TipoConta = "M"
            If String.IsNullOrEmpty(obj.Ano) Then
                ' The loop bounds come from the engine's first and last years. If the last year is
                ' 2011 or earlier, nothing is written and no right is checked.
                Dim primeiroAno As Integer = MotorPRI.Contabilidade.ExerciciosCBL.DaPrimeiroAno()
                Dim ultimoAno As Integer = MotorPRI.Contabilidade.ExerciciosCBL.DaUltimoAno()
                For i As Integer = primeiroAno To ultimoAno
                    If i > 2011 Then
                        ' centroCusto is reused for each year and only Ano changes, so every
                        ' year gets the same centre data.
                        centroCusto.Ano = i
                        ' Existence is tested year by year, so one call can mix updates and
                        ' creations. A refused right in a later year throws after earlier years
                        ' were already written.
                        If MotorPRI.Contabilidade.CentrosCusto.Existe(centroCusto.Ano, obj.Centro) Then
                            If Permissoes.ValidaUtilizador("Categorias de Informação", "PlanoCentros", "Modificar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
                            Dim centroExistente As CblBE100.CblBECentroCusto
                            ' The stored TipoConta is kept here rather than set to "M".
                            centroExistente = MotorPRI.Contabilidade.CentrosCusto.Edita(centroCusto.Ano, obj.Centro)
                            centroExistente.Ano = centroCusto.Ano
                            centroExistente.Centro = obj.Centro
                            centroExistente.Descricao = obj.Descricao
                            MotorPRI.Contabilidade.CentrosCusto.Actualiza(centroExistente)
                        Else
                            MyBase.Add(centroCusto, p)
                        End If
                    End If
                Next
            Else
                ' Unlike the loop, this path runs no Existe test and no "Modificar" check, so it
                ' always goes through the "Criar" check.
                MyBase.Add(centroCusto, p)
            End If
        End Sub

        ''' <summary>
        ''' Only Descricao is copied onto the record found by Ano and Centro, and the other fields
        ''' of obj are ignored.
        ''' </summary>
        Public Sub Edit(obj As MotorIIObj.Zalrodor.CentroCusto, p As MotorIIObj.Permissao)
            If Permissoes.ValidaUtilizador("Categorias de Informação", "PlanoCentros", "Modificar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim objC As CblBE100.CblBECentroCusto
            objC = MotorPRI.Contabilidade.CentrosCusto.Edita(obj.Ano, obj.Centro)
            objC.Descricao = obj.Descricao
            MotorPRI.Contabilidade.CentrosCusto.Actualiza(objC)
        End Sub

        ''' <summary>
        ''' Filters on Centro alone, not on Ano.
        ''' </summary>
        Public Overloads Function GetOne(centro As String, p As MotorIIObj.Permissao) As DataSet
            If Permissoes.ValidaUtilizador("Categorias de Informação", "PlanoCentros", "Consultar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select {0} from PlanoCentros where Centro='{1}'", GetPropertiesDecoratedValue(GetType(MotorIIObj.Zalrodor.CentroCusto)), If(centro, "").Replace("'", "''")))
        End Function

        ''' <summary>
        ''' Copies the stored Descricao into the caller's own object and returns that same instance,
        ''' or Nothing when no record exists for its Ano and Centro. The right checked is
        ''' "Modificar", not "Consultar".
        ''' </summary>
        Public Overloads Function GetOne(obj As MotorIIObj.Zalrodor.CentroCusto, p As MotorIIObj.Permissao) As MotorIIObj.Zalrodor.CentroCusto
            If Permissoes.ValidaUtilizador("Categorias de Informação", "PlanoCentros", "Modificar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim centroExistente As CblBE100.CblBECentroCusto
            centroExistente = MotorPRI.Contabilidade.CentrosCusto.Edita(obj.Ano, obj.Centro)
            If centroExistente Is Nothing Then
                Return Nothing
            Else
                obj.Descricao = centroExistente.Descricao
                Return obj
            End If
        End Function

        ''' <summary>
        ''' Returns every PlanoCentros row, with columns from MotorIIObj.Zalrodor.CentroCusto and no
        ''' year filter.
        ''' </summary>
        Public Overloads Function GetAll(p As MotorIIObj.Permissao) As DataSet
            If Permissoes.ValidaUtilizador("Categorias de Informação", "PlanoCentros", "Consultar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim strSQL As String = String.Format("Select {0} from PlanoCentros", GetPropertiesDecoratedValue(GetType(MotorIIObj.Zalrodor.CentroCusto)))
            Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSQL)
        End Function

    End Class

End Class
