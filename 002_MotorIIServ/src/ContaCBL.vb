Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
''' <summary>
''' Reads and maintains the Conta value stored in CnfTabLigCBL for a key of Tabela, Ano, Plano,
''' Entidade and Coluna, in the database chosen by p.Empresa. Only the Set method writes.
''' </summary>
Public Class ContaCBL
    Inherits GlobalConfig

    ''' <summary>
    ''' Returns the Conta of the first row matching all five key values, or an empty string when no
    ''' row matches. Nothing is generated or stored.
    ''' </summary>
    Public Function GetContaCBL(ByVal Tabela As String, ByVal Ano As String, ByVal Plano As String, ByVal Entidade As String, ByVal Coluna As String, ByVal p As MotorIIObj.Permissao) As String
        Dim strSql As String = "SELECT [Conta] FROM [CnfTabLigCBL] where Tabela=@Tabela and Ano=@Ano and Plano=@Plano and Entidade=@Entidade and Coluna =@Coluna"
        Dim ds As DataSet = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSql, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna))

        Dim conta As String
        If ds.Tables.Count > 0 And ds.Tables(0).Rows.Count > 0 Then
            conta = ds.Tables(0).Rows(0)(0).ToString
        Else
            conta = ""
        End If

        Return conta
    End Function

    ''' <summary>
    ''' Returns the stored Conta for the key if there is one. Otherwise it proposes the next number
    ''' in the sequence without saving it, so two calls in a row can return the same proposal.
    ''' Returns an empty string when no numeric account of the expected width exists.
    ''' </summary>
    Public Function GetContaCBLAutomatica(ByVal Tabela As String, ByVal Ano As String, ByVal Plano As String, ByVal Entidade As String, ByVal Coluna As String, ByVal p As MotorIIObj.Permissao) As String
        Dim strSql As String = "SELECT [Conta] FROM [CnfTabLigCBL] where Tabela=@Tabela and Ano=@Ano and Plano=@Plano and Entidade=@Entidade  and Coluna=@Coluna "
        Dim ds As DataSet = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSql, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna))

        Dim conta As String = ""
        If ds.Tables.Count > 0 And ds.Tables(0).Rows.Count > 0 Then conta = ds.Tables(0).Rows(0)(0).ToString

        If conta = "" Then
            ' Accounts are three digits wide by default and four for two specific Empresa values.
            ' Only accounts of exactly that width take part in the sequence.
            Dim tamanho As Short = 3
            If p.Empresa = "DALRARIA" Or p.Empresa = "WELTEREX" Then tamanho = 4

            ' This query leaves out Entidade, so the sequence is shared by every entity under the
            ' same Tabela, Ano, Plano and Coluna. Since all candidates have the same length,
            ' descending text order puts the highest number first for digit-only values.
            Dim strSqlContas As String = String.Format("SELECT [Conta] FROM [CnfTabLigCBL] where Tabela=@Tabela and Ano=@Ano and Plano=@Plano and Coluna=@Coluna and len(Conta)= {0}  order by Conta desc", tamanho)
            Dim dsContas As DataSet = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSqlContas, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna))

            If dsContas.Tables.Count > 0 And dsContas.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dsContas.Tables(0).Rows
                    If IsNumeric(row(0).ToString) Then
                        ' The first numeric value met is the highest, so it is incremented and
                        ' padded back to the width. With width 3 and highest "041" the result is
                        ' "042". PadLeft never truncates, so "999" yields "1000".
                        conta = (Convert.ToInt32(row(0).ToString) + 1).ToString.PadLeft(tamanho, "0"c)
                        Exit For
                    End If
                Next
            End If
        End If

        Return conta
    End Function

    ''' <summary>
    ''' Uses the same lookup and next-number rule as GetContaCBLAutomatica, but also saves the
    ''' proposed number for this key. An account already stored for the key is returned unchanged
    ''' and nothing is written.
    ''' </summary>
    Public Function SetContaCBLAutomatica(ByVal Tabela As String, ByVal Ano As String, ByVal Plano As String, ByVal Entidade As String, ByVal Coluna As String, ByVal p As MotorIIObj.Permissao) As String
        Dim strSql As String = "SELECT [Conta] FROM [CnfTabLigCBL] where Tabela=@Tabela and Ano=@Ano and Plano=@Plano and Entidade=@Entidade  and Coluna=@Coluna "
        Dim ds As DataSet = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSql, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna))

        Dim conta As String = ""
        If ds.Tables.Count > 0 And ds.Tables(0).Rows.Count > 0 Then conta = ds.Tables(0).Rows(0)(0).ToString

        If conta = "" Then
            Dim tamanho As Short = 3
            If p.Empresa = "DALRARIA" Or p.Empresa = "WELTEREX" Then tamanho = 4

            Dim strSqlContas As String = String.Format("SELECT [Conta] FROM [CnfTabLigCBL] where Tabela=@Tabela and Ano=@Ano and Plano=@Plano and Coluna=@Coluna and len(Conta)= {0} order by Conta desc", tamanho)
            Dim dsContas As DataSet = SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSqlContas, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna))

            If dsContas.Tables.Count > 0 And dsContas.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dsContas.Tables(0).Rows
                    If IsNumeric(row(0).ToString) Then
                        conta = (Convert.ToInt32(row(0).ToString) + 1).ToString.PadLeft(tamanho, "0"c)
                        Exit For
                    End If
                Next
            End If
            ' No numeric account of this width exists yet, so the sequence starts at "001", or at
            ' "0001" with width 4.
            If conta = "" Then conta = "1".PadLeft(tamanho, "0"c)

            ' A row found by the first query means the key already exists with an empty Conta, so
            ' that row is updated. Otherwise a new row is inserted for the key.
            If ds.Tables.Count > 0 And ds.Tables(0).Rows.Count > 0 Then
                Dim strUpdate As String = "update [CnfTabLigCBL] set Conta =@Conta where Tabela=@Tabela and Ano=@Ano and Plano=@Plano and Coluna=@Coluna and Entidade=@Entidade"
                SqlHelper.ExecuteNonQuery(GetConnectionString(p.Empresa), CommandType.Text, strUpdate, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna, conta))
            Else
                Dim strInsert As String = "insert into [CnfTabLigCBL] ([Tabela], [Ano], [Plano], [Entidade], [Coluna], [Conta]) values(@Tabela, @Ano, @Plano, @Entidade, @Coluna, @Conta)"
                SqlHelper.ExecuteNonQuery(GetConnectionString(p.Empresa), CommandType.Text, strInsert, ParametrosConta(Tabela, Ano, Plano, Entidade, Coluna, conta))
            End If
        End If

        Return conta
    End Function

    Private Shared Function ParametrosConta(ByVal Tabela As String, ByVal Ano As String, ByVal Plano As String, ByVal Entidade As String, ByVal Coluna As String, Optional ByVal Conta As String = "") As SqlParameter()
        Return New SqlParameter() {
            New SqlParameter("@Tabela", If(Tabela, "")),
            New SqlParameter("@Ano", If(Ano, "")),
            New SqlParameter("@Plano", If(Plano, "")),
            New SqlParameter("@Entidade", If(Entidade, "")),
            New SqlParameter("@Coluna", If(Coluna, "")),
            New SqlParameter("@Conta", If(Conta, ""))
        }
    End Function
End Class
