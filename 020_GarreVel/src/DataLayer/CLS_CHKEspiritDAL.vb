' Brings an existing payroll database up to the column layout and indexes the rest of the program
' reads, and recomputes one document book's next folio on demand. ActualizaTablasCamposEspirit
' walks a fixed list of blocks, each gated by a probe of information_schema.columns:
' ValidaExisteTablaCampo guards column additions, ExisteTablaCampo guards resizes and drops, and
' ValidaTipoCampo decides whether an existing column has an unwanted type. The probes read the
' live catalogue on every call, so a column added or dropped by one block is seen by the guards of
' the blocks after it, and the order of blocks is part of the behaviour. The class has no fields,
' so its methods share nothing but the database itself. UpdateIndex builds an index on DBFOLIOUUID
' whose key includes CANCELADA, the column ActualizaTablasCamposEspirit adds to dbFOLIOUUID, so on
' a database still lacking that column the schema update has to run first for that index to be
' built.
Imports LORVAVEX
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' Schema upkeep for the payroll database. Every statement runs against
''' CONFIG.SystemConnectionString. Errors reach the caller as a plain Exception whose message starts
''' with the class and method name, except in UpdateIndex, which keeps its errors to itself.
''' </summary>
Public Class CLS_CHKEspiritDAL

    ''' <summary>
    ''' Sets the next folio of document book BookNumber to one past the highest NUM_DOC saved in
    ''' that book's dbENC table.
    ''' </summary>
    Public Sub Actualiza_FOL_ACT(ByVal BookNumber As String)
        ' Every database failure is caught below and rethrown with this method's name in front.
        ' For example, book 999 on a database with no dbENC999 table makes the SELECT fail with an
        ' unknown-object error. The caller then receives a plain Exception whose text starts with
        ' the class and method name, not the original SQL exception.
        Try
            ' Empty or all-blank input, or any value with a non-digit such as '12A', returns
            ' without touching the database. The value is limited to digits because it is written
            ' straight into a table name and a WHERE clause. Char.IsDigit also accepts decimal
            ' digits from other Unicode scripts. A Nothing argument fails at Trim and comes out
            ' through the Catch below.
            If BookNumber.Trim.Length = 0 OrElse Not BookNumber.Trim.All(Function(c) Char.IsDigit(c)) Then Exit Sub

            ' If book 12 has saved documents up to NUM_DOC 157, this reads dbENC12 and yields 158,
            ' which becomes FOL_ACT for CVE_BLOQ 12.
            Dim SQL As String = String.Format("Select ISNULL(max(NUM_DOC), 0) + 1 as NUM_DOC from dbENC{0} ", BookNumber.Trim)
            ' The next folio is worked out entirely in SQL, so the single value read back is
            ' already the number to store and needs no further arithmetic here. Both the SELECT
            ' and the UPDATE below go to the same connection string, one call each.
            Dim dt_ As DataTable = SqlHelper.ExecuteDatatable(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' MAX without GROUP BY always returns exactly one row, so Count > 0 holds whenever the
            ' query succeeds. For a book with no documents, ISNULL makes that row's NUM_DOC 1.
            If dt_ IsNot Nothing AndAlso dt_.Rows.Count > 0 Then
                ' The book number goes into the table name above as typed, but here it is an
                ' unquoted numeric literal. Input '0042' reads table dbENC0042 and then matches
                ' CVE_BLOQ = 42.
                SQL = String.Format("Update dbCONF_BLOQ set FOL_ACT = {0} where (CVE_BLOQ = {1})", dt_.Rows(0)("NUM_DOC"), BookNumber.Trim)
                ' If no dbCONF_BLOQ row has that CVE_BLOQ, the UPDATE matches nothing and
                ' completes without error. No row is created, and the count returned into tmp_ is
                ' not compared with anything, so a result of zero affected rows goes unnoticed by
                ' the caller.
                Dim tmp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            ' The prefix names the class and the method, so the message on its own shows where the
            ' failure started. ActualizaTablasCamposEspirit and ValidaExisteTablaCampo build their
            ' messages the same way.
            Dim msg As String = String.Format("CLS_CHKEspiritDAL.Actualiza_FOL_ACT: {0}", ex.Message)
            ' The message goes to standard output before the new exception is thrown, so it is
            ' visible there even if a caller further up catches the exception and carries on.
            System.Console.WriteLine(msg)
            ' A new plain Exception is thrown, so callers get only the message text. The original
            ' exception type and stack are not passed on.
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Brings the schema up to date block by block, in the order written. Each ADD block fires only
    ''' when its table exists and its column is missing. A second call therefore adds nothing new
    ''' and does not re-run the backfills, apart from the ALTER COLUMN blocks, which fire whenever
    ''' their column is present, and the DROP blocks, which fire when their column is present with a
    ''' type other than the one it is rebuilt with. The first statement that fails ends the method, and blocks
    ''' after it are left for the next call.
    ''' </summary>
    Public Sub ActualizaTablasCamposEspirit()
        ' A single Try wraps every block in the method, so there is no recovery per block. The
        ' Catch receives the first failure, whether it comes from a guard query, an ALTER or an
        ' UPDATE, and nothing after that point runs on this call.
        Try
            ' SQL is reused for every statement. Each block assigns a complete new text before
            ' each call, so nothing from one statement carries over into the next.
            Dim SQL As String = String.Empty
            ' resp_ takes the count returned by each ExecuteNonQuery call and is overwritten by
            ' the next one. No block reads it or branches on it.
            Dim resp_ As Integer = 0
            '21/03/2023
            If ValidaExisteTablaCampo("dbFINIQUITOS", "PAGA_VAC") Then
                ' No DEFAULT is declared, so rows inserted later without a value for PAGA_VAC get
                ' NULL, not 'NO'. The backfill below only covers rows that exist at this moment.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD PAGA_VAC nvarchar(2)")
                ' Runs only when ValidaExisteTablaCampo found dbFINIQUITOS present and PAGA_VAC
                ' absent. If this ALTER takes effect and the UPDATE after it then fails, the next
                ' call finds the column present and skips the whole block, so the 'NO' backfill is
                ' not attempted again.
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' 'NO' and 'SI' are exactly two characters, the full width of the nvarchar(2) flag
                ' columns used in this method. A longer starting value would need a wider column.
                SQL = String.Format("UPDATE dbFINIQUITOS SET PAGA_VAC = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            '20/03/2023
            If ValidaExisteTablaCampo("dbREGIMENCONTRATA", "APLICA_AF") Then
                ' APLICA_AF is another two-character 'SI'/'NO' flag. The three statements of this
                ' block are sent as three separate calls, in the order written.
                SQL = String.Format("ALTER TABLE dbREGIMENCONTRATA ADD APLICA_AF nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' This sets every row, so the following 'SI' step only needs to name the keys that
                ' should differ from the default.
                SQL = String.Format("UPDATE dbREGIMENCONTRATA SET APLICA_AF = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' This runs after the blanket 'NO' above, so these three keys end as 'SI' and all
                ' others as 'NO'. Swapping the two UPDATEs would leave every row at 'NO'.
                SQL = String.Format("UPDATE dbREGIMENCONTRATA SET APLICA_AF = 'SI' WHERE (CLAVE IN ('2','7','9'))")
                ' Rows whose CLAVE is NULL fail the IN test and keep the 'NO' set by the previous
                ' statement.
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            '15/03/2023
            If ValidaExisteTablaCampo("dbENC46", "APLICA_SD_AIA") Then
                ' The guard names dbENC46 directly. If that table does not exist,
                ' ValidaExisteTablaCampo returns False and the block is skipped without error,
                ' exactly as when the column is already present.
                SQL = String.Format("ALTER TABLE dbENC46 ADD APLICA_SD_AIA nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC46 SET APLICA_SD_AIA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' This is an exact comparison with 'SEMANAL', unlike the APLICA_SEPD backfill
                ' further down, which looks only at the first letter. A CATEGORIA of 'SEMANA'
                ' would get 'NO' here but 'SI' there. Rows with a NULL CATEGORIA keep 'NO' from
                ' the statement before.
                SQL = String.Format("UPDATE dbENC46 SET APLICA_SD_AIA = 'SI' WHERE (CATEGORIA = 'SEMANAL')")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC46", "APLICA_MES_NAT") Then
                ' APLICA_MES_NAT has its own guard, separate from APLICA_SD_AIA, so either one can
                ' be added on a call where the other already exists.
                SQL = String.Format("ALTER TABLE dbENC46 ADD APLICA_MES_NAT nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Every existing row starts as 'SI', the opposite default from most of the
                ' two-character flags in this method.
                SQL = String.Format("UPDATE dbENC46 SET APLICA_MES_NAT = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            '14/03/2023
            If ValidaExisteTablaCampo("dtCargaTemporal", "HORASNOC") Then
                ' numeric(18,2) keeps exactly 2 decimals and up to 16 integer digits, so the
                ' largest value is 9999999999999999.99.
                SQL = String.Format("ALTER TABLE dtCargaTemporal ADD HORASNOC numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Filling 0 gives existing rows 0.00 rather than NULL, so arithmetic on them, such
                ' as HORASNOC + 1, yields a number instead of NULL.
                SQL = String.Format("UPDATE dtCargaTemporal SET HORASNOC = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '10/03/2023
            If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "REINTEGRO_ISR_ANUAL") Then
                ' Only REINTEGRO_ISR_ANUAL is checked. The other two ADDs assume that when it is
                ' missing they are missing too; if either already exists, its ADD fails and ends
                ' the method.
                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD REINTEGRO_ISR_ANUAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD REINTEGRO_ISR_PERIODO numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD REINTEGRO_ISR_TOTAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' One UPDATE fills all three columns, so it must come after all three ADDs above.
                SQL = String.Format("UPDATE dbTRABAJUSTEANUAL SET REINTEGRO_ISR_ANUAL = 0, REINTEGRO_ISR_PERIODO = 0, REINTEGRO_ISR_TOTAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '07/03/2023
            If ValidaExisteTablaCampo("dbPARAMS02", "FINI_BAJA") Then
                ' FINI_BAJA is nvarchar(15) although its starting value is the two-character 'NO'.
                ' Values of up to 15 characters fit.
                SQL = String.Format("ALTER TABLE dbPARAMS02 ADD FINI_BAJA nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbPARAMS02 SET FINI_BAJA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '27/02/2023
            If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "ISR_AJUSTE_ANUAL") Then
                ' The guard tests ISR_AJUSTE_ANUAL alone, and the PERIODO and TOTAL columns are
                ' added on the assumption that they are absent with it.
                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD ISR_AJUSTE_ANUAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD ISR_AJUSTE_PERIODO numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD ISR_AJUSTE_TOTAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' This needs all three ISR_AJUSTE columns to exist, so it stays after the last
                ' ADD.
                SQL = String.Format("UPDATE dbTRABAJUSTEANUAL SET ISR_AJUSTE_ANUAL = 0, ISR_AJUSTE_PERIODO = 0, ISR_AJUSTE_TOTAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '17/02/2023
            If ValidaExisteTablaCampo("dbRELOJ_USERS", "COORDINADOR") Then
                ' COORDINADOR is a bit column, holding 0, 1 or NULL. BLOQUEO on the same table,
                ' added further down, is a two-character 'SI'/'NO' text flag instead.
                SQL = String.Format("ALTER TABLE dbRELOJ_USERS ADD COORDINADOR bit")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Setting 0 turns the flag off for every existing user. Rows inserted later
                ' without a value stay NULL, which is neither 0 nor 1.
                SQL = String.Format("UPDATE dbRELOJ_USERS SET COORDINADOR = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If
            '13/02/2023
            If ValidaExisteTablaCampo("dbTMP_ENCALISASIS", "cverelent1") Then
                ' Only cverelent1 is checked. The 61 further ADDs in this block, cverelent2 to
                ' cverelent31 and cverelsal1 to cverelsal31, assume they are all missing whenever
                ' cverelent1 is. Any one of them already present makes its ADD fail and ends the
                ' method before the remaining columns are added. No backfill follows, so all 62
                ' columns start as NULL.
                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent1 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent2 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent3 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent4 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent5 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent6 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent7 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent8 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent9 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent10 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent11 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent12 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent13 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent14 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent15 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent16 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent17 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent18 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent19 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent20 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent21 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent22 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent23 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent24 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent25 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent26 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent27 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent28 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent29 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent30 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent31 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)


                ' The cverelsal columns come after the cverelent ones in the same block and under
                ' the same single guard. If any of the 31 cverelent ADDs fails, none of these runs
                ' on that call.
                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal1 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal2 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal3 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal4 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal5 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal6 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal7 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal8 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal9 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal10 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal11 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal12 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal13 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal14 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal15 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal16 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal17 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal18 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal19 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal20 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal21 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal22 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal23 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal24 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal25 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal26 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal27 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal28 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal29 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal30 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal31 nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '08/02/2023
            If ValidaExisteTablaCampo("dbINFONAVIT_HIST", "ACTIVO") Then
                ' ACTIVO on dbINFONAVIT_HIST starts as 'SI' in every existing row.
                SQL = String.Format("ALTER TABLE dbINFONAVIT_HIST ADD ACTIVO nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbINFONAVIT_HIST SET ACTIVO = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If
            '06/02/2023
            If ValidaExisteTablaCampo("dbTMP_ENCALISASIS", "fecha17") Then
                ' The guard checks fecha17 only; fecha18 to fecha31 are assumed to be missing
                ' along with it. All 15 datetime columns start as NULL.
                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha17 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha18 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha19 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha20 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha21 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha22 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha23 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha24 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha25 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha26 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha27 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha28 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha29 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha30 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha31 datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If
            '31/01/2023
            If ValidaExisteTablaCampo("dbTMP_ENCALISASIS", "mostrar17") Then
                ' Only mostrar17 is tested. mostrar18 to mostrar31 are added on the assumption
                ' that none of them exists yet, and all 15 start as NULL.
                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar17 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar18 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar19 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar20 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar21 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar22 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar23 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar24 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar25 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar26 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar27 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar28 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar29 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar30 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar31 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '24/01/2023
            If ValidaExisteTablaCampo("dtRPTxValidacionVariableRPT", "NUM_HRSEXTRA") Then
                ' dtRPTxValidacionVariableRPT and dtRPTxValidacionVariableAA receive the same
                ' NUM_HRSEXTRA column in two independent blocks. One table can therefore gain it
                ' while the other is absent and its block is skipped.
                SQL = String.Format("ALTER TABLE dtRPTxValidacionVariableRPT ADD NUM_HRSEXTRA numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtRPTxValidacionVariableRPT SET NUM_HRSEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtRPTxValidacionVariableAA", "NUM_HRSEXTRA") Then
                SQL = String.Format("ALTER TABLE dtRPTxValidacionVariableAA ADD NUM_HRSEXTRA numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtRPTxValidacionVariableAA SET NUM_HRSEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABVACA_CAP", "PAGODE") Then
                ' PAGODE is a text column, not a two-character flag. Its starting value is the
                ' word written by the UPDATE that follows.
                SQL = String.Format("ALTER TABLE dbTRABVACA_CAP ADD PAGODE nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' 'Vacaciones' is 10 characters, within the nvarchar(15) column. A longer starting
                ' value would be rejected.
                SQL = String.Format("UPDATE dbTRABVACA_CAP SET PAGODE = 'Vacaciones'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If


            If ValidaExisteTablaCampo("dbTRABVACA", "PAGODE") Then
                ' This is the same column and starting value as on dbTRABVACA_CAP above, checked
                ' under its own guard, so each table is updated independently of the other.
                SQL = String.Format("ALTER TABLE dbTRABVACA ADD PAGODE nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABVACA SET PAGODE = 'Vacaciones'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If


            If ValidaExisteTablaCampo("dbENC102", "APLICA_COBRO_SUBS") Then
                ' Existing dbENC102 rows start with APLICA_COBRO_SUBS set to 'SI'.
                SQL = String.Format("ALTER TABLE dbENC102 ADD APLICA_COBRO_SUBS nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET APLICA_COBRO_SUBS = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC10", "CAUSA_IMSS") Then
                ' CAUSA_IMSS is text of up to 5 characters. The starting value '6' is stored as a
                ' one-character string, not as a number.
                SQL = String.Format("ALTER TABLE dbENC10 ADD CAUSA_IMSS nvarchar(5)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC10 SET CAUSA_IMSS = '6'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABEXTRA", "F_BAJA_CONTRATO") Then
                ' F_BAJA_CONTRATO is a datetime column. The UPDATE below gives every existing row
                ' the same fixed date, so none of them is left NULL.
                SQL = String.Format("ALTER TABLE dbTRABEXTRA ADD F_BAJA_CONTRATO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' The date is sent as text and read under the session's date format. 01/01 is the
                ' same day whether the format is day-first or month-first, so the stored value
                ' does not depend on that setting.
                SQL = String.Format("UPDATE dbTRABEXTRA SET F_BAJA_CONTRATO = '01/01/1901'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "AT_FIN") Then
                ' AT_FIN and AT_NOM on dbENC49 are checked separately, so each is added on
                ' whichever call first finds it missing. Both start as 'SI'.
                SQL = String.Format("ALTER TABLE dbENC49 ADD AT_FIN nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET AT_FIN = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)


            End If

            If ValidaExisteTablaCampo("dbENC49", "AT_NOM") Then
                SQL = String.Format("ALTER TABLE dbENC49 ADD AT_NOM nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)


                SQL = String.Format("UPDATE dbENC49 SET AT_NOM = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            '29/11/2022
            If ValidaExisteTablaCampo("dbENC23", "APLICA") Then
                ' APLICA on dbENC23 is an int set to 0 in every existing row. IMP_DEFAULT, added
                ' to the same table further down, is two-character text instead.
                SQL = String.Format("ALTER TABLE dbENC23 ADD APLICA int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC23 SET APLICA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            '16/11/2022
            If ValidaExisteTablaCampo("dbENC23", "CLAVE_EMPRESA") Then
                ' The UPDATE that follows needs dbENC102 and its cve153 column to exist. If either
                ' is missing, that statement fails after this ALTER has already been sent, and the
                ' method stops there.
                SQL = String.Format("ALTER TABLE dbENC23 ADD CLAVE_EMPRESA nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' The subquery takes the smallest cve153 in dbENC102 and copies it into every row.
                ' If dbENC102 is empty, the subquery yields NULL and every CLAVE_EMPRESA stays
                ' NULL.
                SQL = String.Format("UPDATE dbENC23 SET CLAVE_EMPRESA = (SELECT TOP 1 cve153 FROM dbENC102 ORDER BY cve153)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '24/10/2022
            If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "NOGR_PERIODO") Then
                ' NOGR_PERIODO, NOGR_ANUAL, PSGR_PERIODO and PSGR_ANUAL each have their own guard.
                ' Unlike the grouped ISR_AJUSTE and REINTEGRO blocks, one of them already being
                ' present does not make the others fail.
                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD NOGR_PERIODO numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABAJUSTEANUAL SET NOGR_PERIODO = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "NOGR_ANUAL") Then
                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD NOGR_ANUAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)


                SQL = String.Format("UPDATE dbTRABAJUSTEANUAL SET NOGR_ANUAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "PSGR_PERIODO") Then
                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD PSGR_PERIODO numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABAJUSTEANUAL SET PSGR_PERIODO = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "PSGR_ANUAL") Then
                SQL = String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD PSGR_ANUAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABAJUSTEANUAL SET PSGR_ANUAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '23/10/2022
            If ValidaExisteTablaCampo("dbENC5", "TOPE_SM") Then
                ' TOPE_SM on dbENC5 is numeric(18,2) and starts at 0.00 in every existing row.
                SQL = String.Format("ALTER TABLE dbENC5 ADD TOPE_SM numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET TOPE_SM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS", "TOTAL_PAGO") Then
                ' TOTAL_PAGO on dbFINIQUITOS is numeric(18,2) and starts at 0.00.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD TOTAL_PAGO numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFINIQUITOS SET TOTAL_PAGO = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '12/10/2022
            If ValidaExisteTablaCampo("dbENC49", "APLICA_CONTINGENCIA") Then
                ' APLICA_CONTINGENCIA and APLICA_ESPECIAL2 are two separate dbENC49 flags, both
                ' starting as 'NO'.
                SQL = String.Format("ALTER TABLE dbENC49 ADD APLICA_CONTINGENCIA nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET APLICA_CONTINGENCIA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "APLICA_ESPECIAL2") Then
                SQL = String.Format("ALTER TABLE dbENC49 ADD APLICA_ESPECIAL2 nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET APLICA_ESPECIAL2 = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If


            If ValidaExisteTablaCampo("dbFINIQUITOS", "APLICA_PAGO_SUBS") Then
                ' APLICA_PAGO_SUBS starts as 'NO' in every existing dbFINIQUITOS row.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD APLICA_PAGO_SUBS nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFINIQUITOS SET APLICA_PAGO_SUBS = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '10/10/2022
            If ValidaExisteTablaCampo("dbESQUEMADATOS", "USUARIO") Then
                ' USUARIO is nvarchar(50). Existing dbESQUEMADATOS rows get the one-character
                ' string '*'.
                SQL = String.Format("ALTER TABLE dbESQUEMADATOS ADD USUARIO nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbESQUEMADATOS SET USUARIO = '*'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABNOMI_ACT_TMP", "UUID") Then
                ' Every UUID column this method adds is nvarchar(50): on dbTRABNOMI_ACT_TMP,
                ' dbTRABNOMI_ACT_COMP, dbFINIQUITOS and dtRPTxACUMULADOS_C, and each of them
                ' starts as ''.
                SQL = String.Format("ALTER TABLE dbTRABNOMI_ACT_TMP ADD UUID nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Existing rows get '' rather than NULL. Rows inserted later without a UUID get
                ' NULL, so code reading this column sees both values.
                SQL = String.Format("UPDATE dbTRABNOMI_ACT_TMP SET UUID = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABNOMI_ACT_COMP", "UUID") Then
                ' This is the same column, width and empty-string start as the dbTRABNOMI_ACT_TMP
                ' block, checked independently.
                SQL = String.Format("ALTER TABLE dbTRABNOMI_ACT_COMP ADD UUID nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABNOMI_ACT_COMP SET UUID = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '22/9/2022
            If ValidaExisteTablaCampo("dbENC7", "COMMAN") Then
                ' COMMAN is added to dbENC7 here and to dbENC102 in the next block, with the same
                ' numeric(18,2) type and 0 start. Each table is checked on its own.
                SQL = String.Format("ALTER TABLE dbENC7 ADD COMMAN numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC7 SET COMMAN = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbENC102", "COMMAN") Then
                SQL = String.Format("ALTER TABLE dbENC102 ADD COMMAN numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET COMMAN = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '22/08/2022
            If ValidaExisteTablaCampo("dbENC102", "BLQBAJA") Then
                ' BLQBAJA starts as 'NO' in every existing dbENC102 row.
                SQL = String.Format("ALTER TABLE dbENC102 ADD BLQBAJA nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET BLQBAJA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If


            '26/7/2022
            If ExisteTablaCampo("dbTMP_ENCABEZADO", "TIPREPORTE") Then
                ' The check is true whenever the column exists, so this resize runs on
                ' every call. Repeating it with nvarchar(60) leaves the column as it is. If a
                ' stored value is longer than the new size, SQL Server rejects the change with a
                ' truncation error, and that error ends the method before the later blocks.
                SQL = String.Format("ALTER TABLE dbTMP_ENCABEZADO ALTER COLUMN TIPREPORTE nvarchar(60)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '21/7/2022
            If ExisteTablaCampo("dbDET122", "cve260") Then
                ' Runs on every call while cve260 exists. Text longer than 20 characters in any
                ' row makes the ALTER fail and stops the remaining blocks.
                SQL = String.Format("ALTER TABLE dbDET122 ALTER COLUMN cve260 nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '19/07/2022
            If ValidaExisteTablaCampo("dbTRABEXTRA", "HR_ENTRADA") Then
                ' HR_ENTRADA, HR_SALIDA, SALIDA_COMER and ENTRADA_COMER are nvarchar(10) text
                ' columns, not time or datetime. Each starts as '' in existing rows, and each has
                ' its own guard.
                SQL = String.Format("ALTER TABLE dbTRABEXTRA ADD HR_ENTRADA nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABEXTRA SET HR_ENTRADA = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbTRABEXTRA", "HR_SALIDA") Then
                SQL = String.Format("ALTER TABLE dbTRABEXTRA ADD HR_SALIDA nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABEXTRA SET HR_SALIDA = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            'SALIDA_COMER
            If ValidaExisteTablaCampo("dbTRABEXTRA", "SALIDA_COMER") Then
                SQL = String.Format("ALTER TABLE dbTRABEXTRA ADD SALIDA_COMER nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABEXTRA SET SALIDA_COMER = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbTRABEXTRA", "ENTRADA_COMER") Then
                SQL = String.Format("ALTER TABLE dbTRABEXTRA ADD ENTRADA_COMER nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABEXTRA SET ENTRADA_COMER = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            'zonaf
            If ValidaExisteTablaCampo("dbENC11", "zonaf") Then
                ' zonaf on dbENC11 is numeric(18,2) and starts at 0.00.
                SQL = String.Format("ALTER TABLE dbENC11 ADD zonaf numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC11 SET zonaf = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            'exento_uma
            If ValidaExisteTablaCampo("dbENC49", "EXENTO_UMA") Then
                ' EXENTO_UMA starts as 'NO' in every existing dbENC49 row.
                SQL = String.Format("ALTER TABLE dbENC49 ADD EXENTO_UMA nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET EXENTO_UMA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFINIQUITOS", "FECHA_PAGO") Then
                ' FECHA_PAGO is added empty and then filled from FECHA_APLICACION by the next
                ' statement, which needs FECHA_APLICACION to exist on dbFINIQUITOS.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD FECHA_PAGO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Copies each row's own FECHA_APLICACION. Rows where FECHA_APLICACION is NULL keep
                ' FECHA_PAGO as NULL.
                SQL = String.Format("UPDATE dbFINIQUITOS SET FECHA_PAGO = FECHA_APLICACION")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFOLIOUUID", "ID_FINIQUITO") Then
                ' numeric(18,0) keeps whole numbers of up to 18 digits with no decimals. Every
                ' existing dbFOLIOUUID row starts at 0.
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD ID_FINIQUITO numeric(18,0)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFOLIOUUID SET ID_FINIQUITO = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS", "UUID") Then
                ' dbFINIQUITOS rows start with UUID set to '', the same as the payroll tables
                ' above.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD UUID nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFINIQUITOS SET UUID = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbCOMPROBANTES_SAT_DET", "CONCEPTO_ORIGINAL") Then
                ' CONCEPTO_ORIGINAL is nvarchar(50) and starts as ''.
                SQL = String.Format("ALTER TABLE dbCOMPROBANTES_SAT_DET ADD CONCEPTO_ORIGINAL nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCOMPROBANTES_SAT_DET SET CONCEPTO_ORIGINAL = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC7", "RECIBONET") Then
                ' RECIBONET, AUDITANET and GUARDATA on dbENC7 are int columns, each with its own
                ' guard, and each set to 0 in existing rows.
                SQL = String.Format("ALTER TABLE dbENC7 ADD RECIBONET int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC7 SET RECIBONET = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbENC7", "AUDITANET") Then
                SQL = String.Format("ALTER TABLE dbENC7 ADD AUDITANET int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC7 SET AUDITANET = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC7", "GUARDATA") Then
                SQL = String.Format("ALTER TABLE dbENC7 ADD GUARDATA int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC7 SET GUARDATA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtRPTxACUMULADOS_MBA", "descripcion_SAT") Then
                ' descripcion_SAT is nvarchar(50) and REFERENCIA, in the next block, is
                ' nvarchar(10) on the same table. Both start as ''.
                SQL = String.Format("ALTER TABLE dtRPTxACUMULADOS_MBA ADD descripcion_SAT nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtRPTxACUMULADOS_MBA SET descripcion_SAT = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtRPTxACUMULADOS_MBA", "REFERENCIA") Then
                SQL = String.Format("ALTER TABLE dtRPTxACUMULADOS_MBA ADD REFERENCIA nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtRPTxACUMULADOS_MBA SET REFERENCIA = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbRELOJ_USERS", "BLOQUEO") Then
                ' BLOQUEO is a 'SI'/'NO' text flag on dbRELOJ_USERS, and existing users start as
                ' 'NO'. COORDINADOR on this table is a bit instead.
                SQL = String.Format("ALTER TABLE dbRELOJ_USERS ADD BLOQUEO nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbRELOJ_USERS SET BLOQUEO = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC46", "APLICA_SUBS") Then
                ' APLICA_SUBS starts as 'SI' in every existing dbENC46 row.
                SQL = String.Format("ALTER TABLE dbENC46 ADD APLICA_SUBS nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC46 SET APLICA_SUBS = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbRECONFIG", "HORARIO_NOCTURNO") Then
                ' HORARIO_NOCTURNO is a datetime, so the stored value carries a date part as well
                ' as the time of day.
                SQL = String.Format("ALTER TABLE dbRECONFIG ADD HORARIO_NOCTURNO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Also sent as text. Day and month are both 01, so day-first and month-first
                ' settings give the same date, with 20:00:00 as the time.
                SQL = String.Format("UPDATE dbRECONFIG SET HORARIO_NOCTURNO = '01/01/2019 20:00:00'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC102", "RESPETA_CVETRAB") Then
                ' RESPETA_CVETRAB, CEROS_CVETRAB and DIGITOS_CVETRAB are three dbENC102 columns
                ' with separate guards. The first two start as 'NO' and the third at 6.
                SQL = String.Format("ALTER TABLE dbENC102 ADD RESPETA_CVETRAB nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET RESPETA_CVETRAB = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC102", "CEROS_CVETRAB") Then
                SQL = String.Format("ALTER TABLE dbENC102 ADD CEROS_CVETRAB nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET CEROS_CVETRAB = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC102", "DIGITOS_CVETRAB") Then
                ' DIGITOS_CVETRAB is an int, and the value 6 is written into every existing
                ' dbENC102 row.
                SQL = String.Format("ALTER TABLE dbENC102 ADD DIGITOS_CVETRAB int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET DIGITOS_CVETRAB = 6")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC46", "APLICA_SEPD") Then
                SQL = String.Format("ALTER TABLE dbENC46 ADD APLICA_SEPD nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' The flag is derived from the first letter of CATEGORIA. 'SEMANAL' starts with S,
                ' so it gets 'SI'; 'MENSUAL' gets 'NO'. A NULL CATEGORIA makes the comparison
                ' unknown, so those rows fall to ELSE and get 'NO'.
                SQL = String.Format("UPDATE dbENC46 SET APLICA_SEPD = (CASE WHEN SUBSTRING(CATEGORIA,1,1) = 'S' THEN 'SI' ELSE 'NO' END)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbRECONFIG", "TRANSFER_HORAS") Then
                ' TRANSFER_HORAS is an int that starts at 1 in every existing dbRECONFIG row, not
                ' at 0 like most int columns in this method.
                SQL = String.Format("ALTER TABLE dbRECONFIG ADD TRANSFER_HORAS int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbRECONFIG SET TRANSFER_HORAS = 1")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbRECONFIG", "TRANSFER_AUTO") Then
                ' TRANSFER_AUTO starts as 'SI'.
                SQL = String.Format("ALTER TABLE dbRECONFIG ADD TRANSFER_AUTO nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbRECONFIG SET TRANSFER_AUTO = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbHORARIO", "CATEGORIA") Then
                ' CATEGORIA on dbHORARIO is an int starting at 0. It is a different column from
                ' the text CATEGORIA on dbENC46 that the flag backfills above compare with
                ' 'SEMANAL'.
                SQL = String.Format("ALTER TABLE dbHORARIO ADD CATEGORIA int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbHORARIO SET CATEGORIA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbDET46", "REF_NORBERIA") Then
                ' REF_NORBERIA is nvarchar(20), and the starting word 'NINGUNO' is 7 characters.
                ' REF_PERIODO on the same table is given the same value further down.
                SQL = String.Format("ALTER TABLE dbDET46 ADD REF_NORBERIA nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbDET46 SET REF_NORBERIA = 'NINGUNO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC102", "APLICA_DEV_ISR") Then
                ' APLICA_DEV_ISR starts as 'SI' in every existing dbENC102 row.
                SQL = String.Format("ALTER TABLE dbENC102 ADD APLICA_DEV_ISR nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET APLICA_DEV_ISR = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If


            If ValidaExisteTablaCampo("dbTRABEXTRA", "IUT") Then
                ' IUT on dbTRABEXTRA is nvarchar(15) and starts as ''.
                SQL = String.Format("ALTER TABLE dbTRABEXTRA ADD IUT nvarchar(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABEXTRA SET IUT = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC2", "CVE_CATEGORIA") Then
                ' Because CVE_CATEGORIA is text, the starting value '00' keeps both zeros. An int
                ' column would store it as 0.
                SQL = String.Format("ALTER TABLE dbENC2 ADD CVE_CATEGORIA nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC2 SET CVE_CATEGORIA = '00'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTRABFAMI", "BENEFICIARIO") Then
                ' 'No Aplica' is 9 characters, within the nvarchar(20) column.
                SQL = String.Format("ALTER TABLE dbTRABFAMI ADD BENEFICIARIO nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABFAMI SET BENEFICIARIO = 'No Aplica'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbTRABFAMI", "PORCENTAJE") Then
                ' numeric(8,2) holds at most 6 digits before the point, so 999999.99 is the
                ' largest value PORCENTAJE can store.
                SQL = String.Format("ALTER TABLE dbTRABFAMI ADD PORCENTAJE numeric(8,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTRABFAMI SET PORCENTAJE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' No backfill follows, so every existing row holds NULL in USUARIO until something
            ' writes it.
            If ValidaExisteTablaCampo("dtTRABABC", "USUARIO") Then
                SQL = String.Format("ALTER TABLE dtTRABABC ADD USUARIO nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            ' OPCION is added without a starting value, so existing rows read NULL.
            If ValidaExisteTablaCampo("dtTRABABC", "OPCION") Then
                SQL = String.Format("ALTER TABLE dtTRABABC ADD OPCION nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            If ValidaExisteTablaCampo("dbENC5", "ACTIVO") Then
                ' ACTIVO on dbENC5 starts as 'SI'.
                SQL = String.Format("ALTER TABLE dbENC5 ADD ACTIVO nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET ACTIVO = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' CLAVE_EMPRESA is left NULL in every existing dbTABVARIA row, unlike the dbENC23 and
            ' dbTITULOSRE versions, which copy a key from dbENC102.
            If ValidaExisteTablaCampo("dbTABVARIA", "CLAVE_EMPRESA") Then
                SQL = String.Format("ALTER TABLE dbTABVARIA ADD CLAVE_EMPRESA nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            If ValidaExisteTablaCampo("dbENC5", "VALES_FRECUENCIA") Then
                ' VALES_FRECUENCIA, VALES_MES and VALES_TIPO are int, and VALES_VALOR is
                ' numeric(18,2). Each of the four has its own guard and starts at 0.
                SQL = String.Format("ALTER TABLE dbENC5 ADD VALES_FRECUENCIA Int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET VALES_FRECUENCIA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "VALES_MES") Then
                SQL = String.Format("ALTER TABLE dbENC5 ADD VALES_MES Int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET VALES_MES = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "VALES_TIPO") Then
                SQL = String.Format("ALTER TABLE dbENC5 ADD VALES_TIPO Int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET VALES_TIPO = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "VALES_VALOR") Then
                SQL = String.Format("ALTER TABLE dbENC5 ADD VALES_VALOR numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET VALES_VALOR = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "REF_NEG") Then
                ' REF_NEG is nvarchar(15). Its starting value is the one-character text '0', not a
                ' number.
                SQL = String.Format("ALTER TABLE dbENC49 ADD REF_NEG NVARCHAR(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET REF_NEG = '0'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFINIQUITOS", "ESTADO_CALCULO") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD ESTADO_CALCULO NVARCHAR(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' activo = 0 maps to 'Definitivo' and any other value to 'Previo'. A NULL activo
                ' also ends in 'Previo', since the WHEN test is not true for NULL. Both words fit
                ' the nvarchar(15) column ('Definitivo' is 10 characters).
                SQL = String.Format("UPDATE dbFINIQUITOS SET ESTADO_CALCULO = (CASE WHEN activo = 0 THEN 'Definitivo' ELSE 'Previo' END)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' dbFINIQUITOS gets its ESTADO_CALCULO derived from activo above; here every existing
            ' row stays NULL.
            If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "ESTADO_CALCULO") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD ESTADO_CALCULO NVARCHAR(15)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC120", "txt271") Then
                ' txt271 here and CAUSA on dbTMP_MOVSAFIL in the next block are added with no
                ' UPDATE, so existing rows read NULL.
                SQL = String.Format("ALTER TABLE dbENC120 ADD txt271 nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTMP_MOVSAFIL", "CAUSA") Then
                SQL = String.Format("ALTER TABLE dbTMP_MOVSAFIL ADD CAUSA nvarchar(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTMP_VIGENTES", "CLAVE_SUPERVISOR") Then
                ' CLAVE_SUPERVISOR (nvarchar(20)) and supervisor_nombre (nvarchar(100)) are added
                ' to dbTMP_VIGENTES, and CLAVE_SUPERVISOR also to dbTMP_RESUMENTRAB. All three
                ' start as ''.
                SQL = String.Format("ALTER TABLE dbTMP_VIGENTES ADD CLAVE_SUPERVISOR NVARCHAR(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTMP_VIGENTES SET CLAVE_SUPERVISOR = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTMP_VIGENTES", "supervisor_nombre") Then
                SQL = String.Format("ALTER TABLE dbTMP_VIGENTES ADD supervisor_nombre NVARCHAR(100)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTMP_VIGENTES SET supervisor_nombre = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTMP_RESUMENTRAB", "CLAVE_SUPERVISOR") Then
                SQL = String.Format("ALTER TABLE dbTMP_RESUMENTRAB ADD CLAVE_SUPERVISOR NVARCHAR(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTMP_RESUMENTRAB SET CLAVE_SUPERVISOR = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtPOLIZAESASA", "desc_poliza") Then
                ' desc_poliza is nvarchar(100) on both dtPOLIZAESASA and dtPOLIZARELAESASA, and
                ' CTA_CENTRO is nvarchar(10) on their _DET tables. All four blocks fill in ''.
                SQL = String.Format("ALTER TABLE dtPOLIZAESASA ADD desc_poliza NVARCHAR(100)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtPOLIZAESASA SET desc_poliza = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtPOLIZARELAESASA", "desc_poliza") Then
                SQL = String.Format("ALTER TABLE dtPOLIZARELAESASA ADD desc_poliza NVARCHAR(100)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtPOLIZARELAESASA SET desc_poliza = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtPOLIZAESASA_DET", "CTA_CENTRO") Then
                SQL = String.Format("ALTER TABLE dtPOLIZAESASA_DET ADD CTA_CENTRO NVARCHAR(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtPOLIZAESASA_DET SET CTA_CENTRO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtPOLIZARELAESASA_DET", "CTA_CENTRO") Then
                SQL = String.Format("ALTER TABLE dtPOLIZARELAESASA_DET ADD CTA_CENTRO NVARCHAR(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtPOLIZARELAESASA_DET SET CTA_CENTRO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtRPTxACUMULADOS_C", "UUID") Then
                SQL = String.Format("ALTER TABLE dtRPTxACUMULADOS_C ADD UUID NVARCHAR(50)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtRPTxACUMULADOS_C SET UUID = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtRPTxACUMULADOS_C", "TOTAL") Then
                ' TOTAL is added with no UPDATE, so existing rows hold NULL, while UUID in the
                ' block above starts as ''.
                SQL = String.Format("ALTER TABLE dtRPTxACUMULADOS_C ADD TOTAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFOLIOUUID", "FECHA_TIMBRADO") Then
                ' FECHA_TIMBRADO is added with no backfill, so existing dbFOLIOUUID rows read
                ' NULL.
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD FECHA_TIMBRADO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "PROY_IMPORTE") Then
                ' float is approximate, so a value such as 0.1 is not stored exactly, unlike the
                ' numeric(18,2) money columns elsewhere in this method.
                SQL = String.Format("ALTER TABLE dbENC5 ADD PROY_IMPORTE float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET PROY_IMPORTE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "PROY_DIAS") Then
                ' PROY_DIAS, PROY_HORAS, PROY_PDOM and PROY_CEXTRA follow PROY_IMPORTE as float
                ' columns on dbENC5. Each has its own guard and is set to 0.
                SQL = String.Format("ALTER TABLE dbENC5 ADD PROY_DIAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET PROY_DIAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "PROY_HORAS") Then
                SQL = String.Format("ALTER TABLE dbENC5 ADD PROY_HORAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET PROY_HORAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "PROY_PDOM") Then
                SQL = String.Format("ALTER TABLE dbENC5 ADD PROY_PDOM float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET PROY_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC5", "PROY_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dbENC5 ADD PROY_CEXTRA float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET PROY_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "TopeCap1") Then
                ' TopeCap1, TopeCap2 and TopeCap3 are numeric(18,2) columns on dbENC49 with
                ' separate guards, each starting at 0.00.
                SQL = String.Format("ALTER TABLE dbENC49 ADD TopeCap1 numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET TopeCap1 = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "TopeCap2") Then
                SQL = String.Format("ALTER TABLE dbENC49 ADD TopeCap2 numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET TopeCap2 = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "TopeCap3") Then
                SQL = String.Format("ALTER TABLE dbENC49 ADD TopeCap3 numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET TopeCap3 = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbPARAMS02_PROY", "TIPO_CONTRATO") Then
                ' TIPO_CONTRATO on dbPARAMS02_PROY is nvarchar(10), the same width this method
                ' uses for TIPO_CONTRATO on dtTMPPROYECCIONDET and dbCALCULOPROYECCIONDET.
                SQL = String.Format("ALTER TABLE dbPARAMS02_PROY ADD TIPO_CONTRATO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbPARAMS02_PROY SET TIPO_CONTRATO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PORC_STAFFING") Then
                ' PORC_STAFFING is an int, so it holds whole numbers only. The same column is
                ' added to dbCALCULOPROYECCIONDET further down.
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PORC_STAFFING int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PORC_STAFFING = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_IMPORTE") Then
                ' The PROY_ columns on dtTMPPROYECCIONDET are float like their dbENC5 namesakes,
                ' while the PROY_COSTO_ pair added later is numeric(18,2).
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_IMPORTE float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_IMPORTE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_DIAS") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_DIAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_DIAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_HORAS") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_HORAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_HORAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_PDOM") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_PDOM float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_CEXTRA float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '30/08/2022
            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_IMPORTE") Then
                ' The five TOTAL_PROY_ columns are float as well, each with its own guard and a
                ' starting value of 0.
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_IMPORTE float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_IMPORTE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_DIAS") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_DIAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_DIAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_HORAS") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_HORAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_HORAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_PDOM") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_PDOM float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_CEXTRA float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '28/09/2022
            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_COSTO_PDOM") Then
                ' PROY_COSTO_PDOM and PROY_COSTO_CEXTRA are numeric(18,2), so unlike the float
                ' PROY_ columns they hold exactly two decimals.
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_COSTO_PDOM numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_COSTO_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_COSTO_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_COSTO_CEXTRA numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_COSTO_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                ' TOTAL_GRATIFICACION here is numeric(18,2). No type check is made on this table,
                ' unlike the one on dbCALCULOPROYECCIONDET further down.
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_GRATIFICACION numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_GRATIFICACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TIPO_CONTRATO") Then
                ' TIPO_CONTRATO on dtTMPPROYECCIONDET starts as ''.
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONDET SET TIPO_CONTRATO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_IMPORTE") Then
                ' dbCALCULOPROYECCIONDET gets the same float PROY_ columns as dtTMPPROYECCIONDET,
                ' each under its own guard.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_IMPORTE float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_IMPORTE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_DIAS") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_DIAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_DIAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_HORAS") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_HORAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_HORAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_PDOM") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_PDOM float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_CEXTRA float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '30/08/2022
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PORC_STAFFING") Then
                ' This is the same int PORC_STAFFING as on dtTMPPROYECCIONDET, starting at 0.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PORC_STAFFING int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PORC_STAFFING = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_IMPORTE") Then
                ' The five float TOTAL_PROY_ columns repeat the dtTMPPROYECCIONDET set on this
                ' table.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_IMPORTE float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_IMPORTE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_DIAS") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_DIAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_DIAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_HORAS") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_HORAS float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_HORAS = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_PDOM") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_PDOM float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_CEXTRA float")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' On a table without TOTAL_GRATIFICACION, this block adds it as numeric(18,2), so the
            ' type check further down finds a match and nothing is dropped in the same pass. The
            ' drop fires only when the column was already there with another type, in which case
            ' this guard is False.
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_GRATIFICACION numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_GRATIFICACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If


            '06/09/2022
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                ' When TIPO_CONTRATO is missing, it is added here as nvarchar(10), and the
                ' nvarchar test below then matches, so the column is kept. If it already existed
                ' with another type, this guard is False and the drop below acts on it.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TIPO_CONTRATO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' The check is true whenever the column is present. TOTAL_GRATIFICACION is dropped only
            ' when its type is not numeric(18,2), and the 28/09/2022 blocks below then recreate it
            ' with 0 in all rows. A column that already has that type keeps its values.
            If ExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION") AndAlso Not ValidaTipoCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION", "numeric", 18, 2) Then
                ' Dropping a column discards its values in every row. ValidaTipoCampo called with
                ' 18 and 2 requires data_type 'numeric', precision 18 and scale 2, so a
                ' decimal(18,2) column, whose data_type reads 'decimal', does not match and is
                ' dropped too.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET DROP COLUMN TOTAL_GRATIFICACION")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            ' TIPO_CONTRATO is dropped here only when it is not nvarchar (of any length); the
            ' 06/09/2022 block above adds it back with '' in every row on the next call.
            If ExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") AndAlso Not ValidaTipoCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO", "nvarchar", 0, 0) Then
                ' Largo 0 turns off the length test in ValidaTipoCampo, so nvarchar(10),
                ' nvarchar(50) or nvarchar(max) all match and are kept. Only a different data_type
                ' leads to the drop.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET DROP COLUMN TIPO_CONTRATO")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            '28/09/2022
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_COSTO_PDOM") Then
                ' PROY_COSTO_PDOM and PROY_COSTO_CEXTRA are numeric(18,2) here as on
                ' dtTMPPROYECCIONDET, and neither has a type check of its own.
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_COSTO_PDOM numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_COSTO_PDOM = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_COSTO_CEXTRA") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_COSTO_CEXTRA numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_COSTO_CEXTRA = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' This comes after the drop above in the same pass, so a column dropped there is
            ' rebuilt here with 0. Moving the drop below this block would leave the
            ' table without the column after the run.
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_GRATIFICACION numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_GRATIFICACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            ' Rebuilds the TIPO_CONTRATO dropped above, filled with ''. The drop must stay before
            ' this block for the column to exist when the method finishes.
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONDET SET TIPO_CONTRATO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            '30/08/2022
            If ValidaExisteTablaCampo("dtTMPPROYECCIONSTAFF", "TOTAL_GRATIFICACION") Then
                ' TOTAL_GRATIFICACION is also added to dtTMPPROYECCIONSTAFF and
                ' dbCALCULOPROYECCIONSTAFF as numeric(18,2), with no type check on these tables.
                SQL = String.Format("ALTER TABLE dtTMPPROYECCIONSTAFF ADD TOTAL_GRATIFICACION numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPPROYECCIONSTAFF SET TOTAL_GRATIFICACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONSTAFF", "TOTAL_GRATIFICACION") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONSTAFF ADD TOTAL_GRATIFICACION numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbCALCULOPROYECCIONSTAFF SET TOTAL_GRATIFICACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '20/09/2022
            If ValidaExisteTablaCampo("dbFOLIOUUID", "VERSION_TIMBRADO") Then
                ' VERSION_TIMBRADO is nvarchar(5) and starts as ''.
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD VERSION_TIMBRADO nvarchar(5)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFOLIOUUID SET VERSION_TIMBRADO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFOLIOUUID", "PERC_CAL") Then
                ' PERC_CAL, DEDU_CAL and TOTAL_CAL are numeric(18,2) columns on dbFOLIOUUID, each
                ' with its own guard and a 0.00 start. Nothing here ties the value of TOTAL_CAL to
                ' the other two.
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD PERC_CAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFOLIOUUID SET PERC_CAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFOLIOUUID", "DEDU_CAL") Then
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD DEDU_CAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFOLIOUUID SET DEDU_CAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFOLIOUUID", "TOTAL_CAL") Then
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD TOTAL_CAL numeric(18,2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFOLIOUUID SET TOTAL_CAL = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '08/11/2022
            If ValidaExisteTablaCampo("dtCALCULAINTEGRADO", "reg_patronal") Then
                ' reg_patronal is nvarchar(30) on dtCALCULAINTEGRADO, while clave_empresa and
                ' clave_sucursal below are nvarchar(10). All three start as ''. The CLAVE_EMPRESA
                ' columns on dbENC23, dbTABVARIA and dbTITULOSRE are nvarchar(20).
                SQL = String.Format("ALTER TABLE dtCALCULAINTEGRADO ADD reg_patronal nvarchar(30)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtCALCULAINTEGRADO SET reg_patronal = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtCALCULAINTEGRADO", "clave_empresa") Then
                SQL = String.Format("ALTER TABLE dtCALCULAINTEGRADO ADD clave_empresa nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtCALCULAINTEGRADO SET clave_empresa = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtCALCULAINTEGRADO", "clave_sucursal") Then
                SQL = String.Format("ALTER TABLE dtCALCULAINTEGRADO ADD clave_sucursal nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtCALCULAINTEGRADO SET clave_sucursal = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '12/12/2022
            If ValidaExisteTablaCampo("dbENC5", "CVE_PUESTO_JERARQUICA") Then
                ' CVE_PUESTO_JERARQUICA is text and starts as the string '0'.
                SQL = String.Format("ALTER TABLE dbENC5 ADD CVE_PUESTO_JERARQUICA nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC5 SET CVE_PUESTO_JERARQUICA = '0'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbDET194", "CLAVE") Then
                ' CLAVE (nvarchar(20)) and MUNICIPIO (nvarchar(200)) on dbDET194 have separate
                ' guards and both start as ''.
                SQL = String.Format("ALTER TABLE dbDET194 ADD CLAVE nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbDET194 SET CLAVE = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbDET194", "MUNICIPIO") Then
                SQL = String.Format("ALTER TABLE dbDET194 ADD MUNICIPIO nvarchar(200)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbDET194 SET MUNICIPIO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC194", "CVE_STPS") Then
                ' CVE_STPS on dbENC194 is nvarchar(20) and starts as ''.
                SQL = String.Format("ALTER TABLE dbENC194 ADD CVE_STPS nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC194 SET CVE_STPS = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbINSTITUCIONES", "CVE_TIPO") Then
                SQL = String.Format("ALTER TABLE dbINSTITUCIONES ADD CVE_TIPO int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' CLAVE '00' maps to 3 and every other key, NULL included, maps to 1. The quoted
                ' results are converted to the int column type.
                SQL = String.Format("UPDATE dbINSTITUCIONES SET CVE_TIPO = (CASE WHEN CLAVE = '00' THEN '3' ELSE '1' END)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbINSTRUCTORES", "RFC") Then
                ' RFC on dbINSTRUCTORES is nvarchar(20) and starts as ''.
                SQL = String.Format("ALTER TABLE dbINSTRUCTORES ADD RFC nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbINSTRUCTORES SET RFC = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC_CURSOS", "CVE_STPS_MODALIDAD") Then
                ' CVE_STPS_MODALIDAD and CVE_STPS_OBJETIVO start as the text '1', and HORAS as the
                ' text '0'. All three are nvarchar(20), so HORAS holds text even though its
                ' starting value is a digit.
                SQL = String.Format("ALTER TABLE dbENC_CURSOS ADD CVE_STPS_MODALIDAD nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC_CURSOS SET CVE_STPS_MODALIDAD = '1'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC_CURSOS", "CVE_STPS_OBJETIVO") Then
                SQL = String.Format("ALTER TABLE dbENC_CURSOS ADD CVE_STPS_OBJETIVO nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC_CURSOS SET CVE_STPS_OBJETIVO = '1'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC_CURSOS", "HORAS") Then
                SQL = String.Format("ALTER TABLE dbENC_CURSOS ADD HORAS nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC_CURSOS SET HORAS = '0'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC7", "CLAVE_STPS") Then
                ' CLAVE_STPS on dbENC7 starts as ''.
                SQL = String.Format("ALTER TABLE dbENC7 ADD CLAVE_STPS nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC7 SET CLAVE_STPS = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtBORRARFINNP", "CERRADO") Then
                ' CERRADO is nvarchar(2) like the 'SI'/'NO' flags, but existing rows start as ''
                ' rather than 'NO'.
                SQL = String.Format("ALTER TABLE dtBORRARFINNP ADD CERRADO nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtBORRARFINNP SET CERRADO = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFINIQUITOS", "TIPO_NOMINA") Then
                ' The dbFINIQUITOS and dbFINIQUITOS_DESA columns in this run of blocks get no
                ' backfill, so existing rows hold NULL.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD TIPO_NOMINA nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFINIQUITOS", "CLAVE_DIVISION") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD CLAVE_DIVISION nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFINIQUITOS", "REG_PATRONAL") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD REG_PATRONAL nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbFINIQUITOS", "TIPO_PAGO") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD TIPO_PAGO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS", "CAT_PAGO") Then
                ' CAT_PAGO is an int on dbFINIQUITOS and, below, on dbFINIQUITOS_DESA, while the
                ' other four columns of this set are text. Both tables end up with the same five
                ' columns and types.
                SQL = String.Format("ALTER TABLE dbFINIQUITOS ADD CAT_PAGO Int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "CAT_PAGO") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD CAT_PAGO Int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "TIPO_NOMINA") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD TIPO_NOMINA nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "CLAVE_DIVISION") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD CLAVE_DIVISION nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "REG_PATRONAL") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD REG_PATRONAL nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "TIPO_PAGO") Then
                SQL = String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD TIPO_PAGO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            ' The block after the 28/09/2022 comment has already added TIPO_CONTRATO in this same
            ' pass, so this check is normally false. If it ever does run, no backfill follows and
            ' existing rows keep NULL.
            If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' APLICA_STAFFING is never added by this method. This block only resizes it where it
            ' already exists, and runs each time it does.
            If ExisteTablaCampo("dbCALCULOPROYECCIONDET", "APLICA_STAFFING") Then
                SQL = String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ALTER COLUMN APLICA_STAFFING nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC46", "APLICA_AVISO_AUSE") Then
                ' APLICA_AVISO_AUSE starts as 'NO'. TOPE_AVISO_AUSE in the next block is an int
                ' that starts at 0.
                SQL = String.Format("ALTER TABLE dbENC46 ADD APLICA_AVISO_AUSE nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC46 SET APLICA_AVISO_AUSE = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            If ValidaExisteTablaCampo("dbENC46", "TOPE_AVISO_AUSE") Then
                SQL = String.Format("ALTER TABLE dbENC46 ADD TOPE_AVISO_AUSE int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC46 SET TOPE_AVISO_AUSE = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbRECONFIG", "ORIGEN_OPERACION") Then
                ' ORIGEN_OPERACION on dbRECONFIG is an int and starts at 0.
                SQL = String.Format("ALTER TABLE dbRECONFIG ADD ORIGEN_OPERACION int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbRECONFIG SET ORIGEN_OPERACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC49", "SEGMENTO_FINIQUITO") Then
                ' SEGMENTO_FINIQUITO on dbENC49 is an int and starts at 0.
                SQL = String.Format("ALTER TABLE dbENC49 ADD SEGMENTO_FINIQUITO int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC49 SET SEGMENTO_FINIQUITO = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If


            If ValidaExisteTablaCampo("dbENC102", "APLICA_SEGMENTO") Then
                ' APLICA_SEGMENTO and APLICA_EMPLEADOS are separate dbENC102 flags, and both start
                ' as 'NO'.
                SQL = String.Format("ALTER TABLE dbENC102 ADD APLICA_SEGMENTO nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET APLICA_SEGMENTO = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            If ValidaExisteTablaCampo("dbENC102", "APLICA_EMPLEADOS") Then
                SQL = String.Format("ALTER TABLE dbENC102 ADD APLICA_EMPLEADOS nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC102 SET APLICA_EMPLEADOS = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC23", "IMP_DEFAULT") Then
                ' IMP_DEFAULT starts as 'SI'. IMP_RUTA in the next block is nvarchar(300) and
                ' starts as ''.
                SQL = String.Format("ALTER TABLE dbENC23 ADD IMP_DEFAULT nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC23 SET IMP_DEFAULT = 'SI'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbENC23", "IMP_RUTA") Then
                SQL = String.Format("ALTER TABLE dbENC23 ADD IMP_RUTA nvarchar(300)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbENC23 SET IMP_RUTA = ''")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTITULOSRE", "CLAVE_EMPRESA") Then
                SQL = String.Format("ALTER TABLE dbTITULOSRE ADD CLAVE_EMPRESA nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                ' Like the dbENC23 backfill above, this takes the smallest cve153. An empty
                ' dbENC102 leaves every CLAVE_EMPRESA as NULL.
                SQL = String.Format("UPDATE dbTITULOSRE SET CLAVE_EMPRESA = (SELECT TOP 1 cve153 FROM dbENC102 ORDER BY cve153)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dbTITULOSRE", "OPERACION") Then
                ' OPERACION on dbTITULOSRE is an int and starts at 0.
                SQL = String.Format("ALTER TABLE dbTITULOSRE ADD OPERACION int")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbTITULOSRE SET OPERACION = 0")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' The trailing space in the table name still matches, because SQL Server's =
            ' comparison on strings ignores trailing blanks. The ALTER and UPDATE below use the
            ' name without the space.
            If ValidaExisteTablaCampo("dtTMPFOLIOUUID ", "CANCELADA") Then
                SQL = String.Format("ALTER TABLE dtTMPFOLIOUUID ADD CANCELADA nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dtTMPFOLIOUUID SET CANCELADA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            ' The two trailing spaces are ignored by the = comparison in the check, so this
            ' matches dbFOLIOUUID.
            If ValidaExisteTablaCampo("dbFOLIOUUID  ", "CANCELADA") Then
                ' This CANCELADA column is one of the two key columns of the IDX_DBFOLIOUUID index
                ' that UpdateIndex creates. That index can only be built once this block has added
                ' the column.
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD CANCELADA nvarchar(2)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbFOLIOUUID SET CANCELADA = 'NO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            '18/06/2023
            If ValidaExisteTablaCampo("dbDET46  ", "REF_PERIODO") Then
                ' The two trailing spaces in the check name are ignored, as in the dbFOLIOUUID
                ' check above. REF_PERIODO then gets the same 'NINGUNO' start as REF_NORBERIA on
                ' this table.
                SQL = String.Format("ALTER TABLE dbDET46 ADD REF_PERIODO nvarchar(20)")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

                SQL = String.Format("UPDATE dbDET46 SET REF_PERIODO = 'NINGUNO'")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)

            End If

            '28/06/2023
            If ValidaExisteTablaCampo("dtTMPFOLIOUUID", "FECHATIMBRADO") Then
                ' No backfill: existing rows keep NULL in FECHATIMBRADO, and likewise in the two
                ' FECHACANCELADO columns below.
                SQL = String.Format("ALTER TABLE dtTMPFOLIOUUID ADD FECHATIMBRADO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

            If ValidaExisteTablaCampo("dtTMPFOLIOUUID", "FECHACANCELADO") Then
                ' FECHACANCELADO is added to dtTMPFOLIOUUID here and to dbFOLIOUUID in the next
                ' block, under separate guards.
                SQL = String.Format("ALTER TABLE dtTMPFOLIOUUID ADD FECHACANCELADO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If
            If ValidaExisteTablaCampo("dbFOLIOUUID", "FECHACANCELADO") Then
                ' On dbFOLIOUUID, the stamping date column added earlier is named FECHA_TIMBRADO,
                ' while dtTMPFOLIOUUID uses FECHATIMBRADO. Both tables use the same name,
                ' FECHACANCELADO, for this one.
                SQL = String.Format("ALTER TABLE dbFOLIOUUID ADD FECHACANCELADO datetime")
                resp_ = SqlHelper.ExecuteNonQuery(SQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 99999)
            End If

        Catch ex As Exception
            ' Any failing block lands here, so the blocks before it have already taken effect and
            ' the blocks after it have not run on this call.
            Dim msg As String = String.Format("CLS_CHKEspiritDAL.ActualizaTablasCamposEspirit: {0}", ex.Message)
            ' The message goes to standard output first and is then rethrown, the same sequence as
            ' in the other rethrowing methods.
            System.Console.WriteLine(msg)
            ' As in Actualiza_FOL_ACT, only the message survives, prefixed with this method's
            ' name. The failing block can be found from the SQL error text, not from the exception
            ' type.
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the table exists and the column does not, which is the exact
    ''' condition for an ADD. The result is False both when the column is already there and when the
    ''' table is absent. So "Not ValidaExisteTablaCampo" covers the column being present and also
    ''' the table being missing. Both names are written into the SQL as quoted literals; callers in
    ''' this class pass only fixed names.
    ''' </summary>
    Private Function ValidaExisteTablaCampo(ByVal Tabla As String, ByVal Campo As String) As Boolean
        ' table_name is matched without a schema. A table of that name in any schema of the
        ' database satisfies the first EXISTS and is the one searched in the second.
        Try
            ' For example, with dbENC7 present and RECIBONET already in it, the second EXISTS
            ' fails and the batch returns 0, so the result is False. With dbENC7 present and
            ' RECIBONET absent, it returns 1, so True. The same name check in both EXISTS clauses
            ' means a column of that name in some other table does not count.
            Dim sql As String = String.Format("IF EXISTS(SELECT table_name FROM information_schema.columns WHERE table_name = '{0}') AND NOT EXISTS(SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}') SELECT 1 ELSE SELECT 0", Tabla, Campo)
            ' The batch always selects exactly one int, 1 or 0, which CBool turns into True or
            ' False.
            Dim resp As Boolean = CBool(SqlHelper.ExecuteScalar(sql.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString))

            ' Nothing is cached. Each block's guard queries the catalogue afresh and therefore
            ' sees columns added or dropped by earlier blocks in the same run.
            Return resp
        Catch ex As Exception
            ' When this is reached from ActualizaTablasCamposEspirit, that method's Catch wraps
            ' the message again. The final text then starts with both prefixes, the outer method's
            ' name first and this one's second.
            Dim msg As String = String.Format("CLS_CHKEspiritDAL.ValidaExisteTablaCampo: {0}", ex.Message)
            System.Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the table exists and already has the column.
    ''' </summary>
    Private Function ExisteTablaCampo(ByVal Tabla As String, ByVal Campo As String) As Boolean
        ' A single EXISTS tests table and column together. It gives True for TIPREPORTE on
        ' dbTMP_ENCABEZADO once that column exists, and False when either the table or the column
        ' is missing. There is no Catch here, so errors reach the caller's Catch unwrapped.
        Dim sql As String = String.Format("IF EXISTS(SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}') SELECT 1 ELSE SELECT 0", Tabla, Campo)
        ' Guards the ALTER COLUMN and DROP blocks, which must run only on a column that is already
        ' there. It is the opposite of ValidaExisteTablaCampo, except that both return False when
        ' the table itself is missing.
        Return CBool(SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
    End Function

    ''' <summary>
    ''' Checks whether a column has a given data_type and, optionally, a given size and scale. Largo
    ''' 0 skips the size test; otherwise Largo must equal character_maximum_length for text types or
    ''' numeric_precision for numeric ones. Escala is compared with numeric_scale, read as 0 when
    ''' NULL, so text columns match only with Escala 0. A missing table or column gives False.
    ''' </summary>
    Private Function ValidaTipoCampo(ByVal Tabla As String, ByVal Campo As String, ByVal Tipo As String, ByVal Largo As Integer, ByVal Escala As Integer) As Boolean
        ' Worked through: for a numeric(18,2) column, COALESCE yields 18 because
        ' character_maximum_length is NULL, and numeric_scale is 2, so ('numeric', 18, 2) matches.
        ' A float column has data_type 'float' and fails at once. An nvarchar(10) column called
        ' with ('nvarchar', 0, 0) skips the length test, and its NULL scale becomes 0, so it
        ' matches.
        Dim sql As String = String.Format("IF EXISTS(SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}' AND data_type = '{2}' AND ({3} = 0 OR COALESCE(character_maximum_length, numeric_precision) = {3}) AND COALESCE(numeric_scale, 0) = {4}) SELECT 1 ELSE SELECT 0", Tabla, Campo, Tipo, Largo, Escala)
        ' Like ExisteTablaCampo, this has no Catch, so a failing query goes straight to the
        ' caller.
        Return CBool(SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
    End Function

    ''' <summary>
    ''' Creates lookup indexes on the payroll receipt tables and their _INV counterparts. Each index
    ''' is created only if one with that name is not already on that table, so repeated calls do
    ''' nothing further.
    ''' </summary>
    Public Sub UpdateIndex()
        ' Everything that can fail is inside this Try, whose Catch is empty, so UpdateIndex never
        ' throws to its caller whatever the database does.
        Try
            ' The StringBuilder receives a single Append holding one T-SQL batch of eleven guarded
            ' CREATE INDEX statements, one per table. For a table that does not exist, OBJECT_ID
            ' returns NULL, so the existence test finds nothing and the CREATE INDEX for that
            ' table is attempted anyway. DEDUCCIONESNOMINA and its _INV table are keyed on
            ' NUM_DOC, while PERCEPCIONESNOMINA and OTROSPAGOSNOMINA and their _INV tables are
            ' keyed on IDCOMPLEMENTONOMINA.
            Dim sql As New System.Text.StringBuilder
            ' The existence test pairs the index name with OBJECT_ID of its table, because index
            ' names in sys.indexes are unique per table only. An existing index with the same name
            ' is kept as it is, even if its columns differ from these. The INCLUDE columns are
            ' stored in the index leaf, so lookups that filter on the key and read only those
            ' columns can be answered from the index alone.
            sql.Append("if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_DBFOLIOUUID' AND object_id = OBJECT_ID('DBFOLIOUUID'))  BEGIN
	                            CREATE INDEX IDX_DBFOLIOUUID ON DBFOLIOUUID (FOLIO_UUID, CANCELADA)
                            END

                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_RECIBONOMINA' AND object_id = OBJECT_ID('RECIBONOMINA'))  BEGIN
	                            CREATE INDEX IDX_RECIBONOMINA ON RECIBONOMINA(NUM_DOC) INCLUDE(RECEPTORRFC,UUID,CANCELADO)
                            END
                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_RECIBONOMINA_INV' AND object_id = OBJECT_ID('RECIBONOMINA_INV'))  BEGIN
	                            CREATE INDEX IDX_RECIBONOMINA_INV ON RECIBONOMINA_INV(NUM_DOC) INCLUDE(RECEPTORRFC,UUID,CANCELADO)
                            END

                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_COMPLEMENTONOMINA' AND object_id = OBJECT_ID('COMPLEMENTONOMINA'))  BEGIN
	                            CREATE INDEX IDX_COMPLEMENTONOMINA ON COMPLEMENTONOMINA(IDRECIBONOMINA) INCLUDE (NUMEMPLEADO,FECHAPAGO,TIPOREGIMEN)
                            END
                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_COMPLEMENTONOMINA_INV' AND object_id = OBJECT_ID('COMPLEMENTONOMINA_INV'))  BEGIN
	                            CREATE INDEX IDX_COMPLEMENTONOMINA_INV ON COMPLEMENTONOMINA_INV(IDRECIBONOMINA) INCLUDE(NUMEMPLEADO,FECHAPAGO,TIPOREGIMEN)
                            END

                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_PERCEPCIONESNOMINA' AND object_id = OBJECT_ID('PERCEPCIONESNOMINA'))  BEGIN
	                            CREATE INDEX IDX_PERCEPCIONESNOMINA ON PERCEPCIONESNOMINA(IDCOMPLEMENTONOMINA) INCLUDE (TIPOPERCEPCION)
                            END
                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_PERCEPCIONESNOMINA_INV' AND object_id = OBJECT_ID('PERCEPCIONESNOMINA_INV'))  BEGIN
	                            CREATE INDEX IDX_PERCEPCIONESNOMINA_INV ON PERCEPCIONESNOMINA_INV(IDCOMPLEMENTONOMINA) INCLUDE (TIPOPERCEPCION)
                            END

                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_DEDUCCIONESNOMINA' AND object_id = OBJECT_ID('DEDUCCIONESNOMINA'))  BEGIN
	                            CREATE INDEX IDX_DEDUCCIONESNOMINA ON DEDUCCIONESNOMINA(NUM_DOC) INCLUDE(IDCOMPLEMENTONOMINA,TIPODEDUCCION)
                            END
                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_DEDUCCIONESNOMINA_INV' AND object_id = OBJECT_ID('DEDUCCIONESNOMINA_INV'))  BEGIN
	                            CREATE INDEX IDX_DEDUCCIONESNOMINA_INV ON DEDUCCIONESNOMINA_INV(NUM_DOC) INCLUDE(IDCOMPLEMENTONOMINA,TIPODEDUCCION)
                            END

                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_OTROSPAGOSNOMINA' AND object_id = OBJECT_ID('OTROSPAGOSNOMINA'))  BEGIN
	                            CREATE INDEX IDX_OTROSPAGOSNOMINA ON OTROSPAGOSNOMINA(IDCOMPLEMENTONOMINA) INCLUDE (TIPOOTROPAGO)
                            END
                            if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_OTROSPAGOSNOMINA_INV' AND object_id = OBJECT_ID('OTROSPAGOSNOMINA_INV'))  BEGIN
	                            CREATE INDEX IDX_OTROSPAGOSNOMINA_INV ON OTROSPAGOSNOMINA_INV(IDCOMPLEMENTONOMINA) INCLUDE(TIPOOTROPAGO)
                            END")

            ' The whole script goes in one call. The empty Catch below discards any error, so the
            ' caller gets no signal when an index could not be created.
            SqlHelper.ExecuteNonQuery(sql.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

        Catch ex As Exception

        End Try
    End Sub

End Class

End Namespace
