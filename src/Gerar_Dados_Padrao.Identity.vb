' Checks whether a SQL Server table has an identity column by querying the schema views over the
' shared connection Variaveis.CnBanco. It returns True only when no identity column is found,
' which also happens when the table does not exist.
Imports ADODB

Imports Microsoft.Win32

Imports Microsoft.VisualBasic.CompilerServices

Imports nAtualizador.Dados.Registros
Imports Mivorio.Empresarial.Repositorio
Imports Mivorio.Empresarial.Negocios
Imports nAtualizador.Gerar_Dados_Padrao
Imports nAtualizador.Funcoes
Imports nAtualizador.Funcoes_Arquivos

Partial Module Gerar_Dados_Padrao

    Public Function Atualizar_Tabela_Rename(ByVal Ds_Tabela As String) As Boolean
        ' Starts True, so an empty result means no identity column.
        Dim X_Sem_Identity As Boolean = True
        Dim SQLQuery As String = ""

        Dim Rst_Tabela As ADODB.Recordset = New ADODB.Recordset
        With Rst_Tabela
            .ActiveConnection = Variaveis.CnBanco
            ' A client-side cursor makes RecordCount return the real row count instead of -1.
            .CursorLocation = CursorLocationEnum.adUseClient
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

            SQLQuery = "SELECT COLUMN_NAME, TABLE_NAME " & _
                    "FROM INFORMATION_SCHEMA.COLUMNS " & _
                    "WHERE COLUMNPROPERTY(OBJECT_ID(TABLE_NAME), COLUMN_NAME, 'ISIDENTITY') = 1 " & _
                    "AND TABLE_NAME = " & "'" & Replace(Ds_Tabela, "'", "''") & "' " & _
                    "ORDER BY TABLE_NAME"

            .Open(SQLQuery, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            SQLQuery = String.Empty

            ' Any count above zero means an identity column exists.
            If .RecordCount > 0 Then
                X_Sem_Identity = False
            End If

            Rst_Tabela.Close()
            Rst_Tabela = Nothing
        End With

        Return X_Sem_Identity

    End Function


End Module
