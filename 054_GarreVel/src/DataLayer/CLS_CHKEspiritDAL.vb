' Adds missing columns to a SQL Server database with their starting values, reasserts three column
' widths, drops and re-adds two columns of dbCALCULOPROYECCIONDET, creates lookup indexes, and
' sets one block counter in dbCONF_BLOQ from the highest NUM_DOC of a dbENC table. Each public
' method builds its T-SQL text in place and hands it to SqlHelper with
' CONFIG.SystemConnectionString. The class has no fields, so calls share no in-memory state; the
' only thing carried from one call to the next is the database schema itself.
' ActualizaTablasCamposEspirit walks a long fixed list of blocks and, before each one, asks
' ValidaExisteTablaCampo or ExisteTablaCampo whether the change is still due; both checks read
' information_schema.columns.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports GarreVel.ModelLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Utils


Namespace DataLayer
    ''' <summary>
    ''' Schema upgrade and maintenance steps, run against CONFIG.SystemConnectionString when the
    ''' system starts. Every step checks the current schema first, so running them again changes
    ''' only what is still missing. The exceptions are the ALTER COLUMN steps and the
    ''' TOTAL_GRATIFICACION and TIPO_CONTRATO columns of dbCALCULOPROYECCIONDET.
    ''' </summary>
    Public Class CLS_CHKEspiritDAL

        ''' <summary>
        ''' Sets FOL_ACT of block BookNumber in dbCONF_BLOQ to one more than the highest NUM_DOC in
        ''' dbENC&lt;BookNumber&gt;. Example: BookNumber " 46 " is trimmed to "46" and reads
        ''' dbENC46. If its highest NUM_DOC is 150, FOL_ACT becomes 151 where CVE_BLOQ = 46.
        ''' </summary>
        Public Sub Actualiza_FOL_ACT(ByVal BookNumber As String)
            ' The result comes from two round trips with no transaction around them: a SELECT
            ' computes the next number on the server, and an UPDATE writes it back. The value
            ' passes from one to the other through the DataTable and String.Format, so the UPDATE
            ' stores exactly what the SELECT returned. Worked case: dbENC12 holding NUM_DOC values
            ' 3, 9 and 7 gives MAX 9, so FOL_ACT becomes 10. If every NUM_DOC in it is NULL, MAX
            ' skips them all, ISNULL supplies 0, and FOL_ACT becomes 1.
            Try
                ' BookNumber is spliced into a table name and into the WHERE clause, where a
                ' parameter cannot stand for a table name. Requiring only letters or digits keeps
                ' it to a single token. Char.IsLetterOrDigit also accepts non-ASCII letters and
                ' digits. A Nothing value throws at Trim, and the Catch below wraps that
                ' exception. A blank value passes, because All is true when there are no
                ' characters.
                If Not BookNumber.Trim.All(AddressOf Char.IsLetterOrDigit) Then
                    ' ArgumentException(String) keeps the given text as its Message. A rejected
                    ' value such as "4-6" or "4 6" fails because the hyphen and the inner space
                    ' are neither letters nor digits. It reaches the caller through the Catch as
                    ' "CLS_CHKEspiritDAL.Actualiza_FOL_ACT: BookNumber". The check runs before any
                    ' SQL is built, so a rejected value sends nothing to the server.
                    Throw New ArgumentException("BookNumber")
                End If
                ' MAX over a table with no rows still returns one row, and ISNULL makes its
                ' NUM_DOC 1. So the row-count check below passes even when dbENC<BookNumber> is empty.
                Dim DT As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select ISNULL(max(NUM_DOC), 0) + 1 as NUM_DOC from dbENC{0} ", BookNumber.Trim), CONFIG.SystemConnectionString)
                ' If dbENC<BookNumber> does not exist, SQL Server rejects the SELECT itself, so an
                ' unknown block number ends in the Catch rather than in a skipped update. Rows(0)
                ' is read only after both tests pass, so an empty or absent result cannot raise an
                ' IndexOutOfRangeException here.
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    ' The token goes in unquoted, so for "46" SQL Server sees the integer literal
                    ' 46. An UPDATE that matches no dbCONF_BLOQ row changes nothing and raises no
                    ' error, and the method returns normally without creating the row. A blank
                    ' BookNumber asks for a table named dbENC. If that query succeeds, the UPDATE
                    ' text ends in "(CVE_BLOQ = )", which the server rejects, so the blank case
                    ' ends in the Catch.
                    SqlHelper.ExecuteNonQuery(String.Format("Update dbCONF_BLOQ set FOL_ACT = {0} where (CVE_BLOQ = {1})",
                                                             DT.Rows(0).Item("NUM_DOC"),
                                                             BookNumber.Trim),
                                                            CONFIG.SystemConnectionString)
                End If
            Catch ex As Exception
                ' The ArgumentException above is caught here as well. Every failure, validation
                ' included, reaches the caller as a plain Exception with the method name prefixed.
                ' The original type and stack trace are not passed on.
                Dim msg As String = String.Format("CLS_CHKEspiritDAL.Actualiza_FOL_ACT: {0}", ex.Message)
                ' The message is written to the console before the new exception is thrown, so the
                ' prefixed text is printed even when the caller catches the exception and carries
                ' on.
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the schema upgrade steps in a fixed order. Each statement is its own command with
        ''' no surrounding transaction. A failure stops the method at that step, keeps every change
        ''' made before it, and rethrows. Completed blocks see their column on the next run and are
        ''' skipped, so that run continues from the step that failed. Later steps depend on earlier
        ''' ones: the drops depend on the adds before them, and the re-adds on the drops.
        ''' </summary>
        Public Sub ActualizaTablasCamposEspirit()
            ' Once every column named below exists, a run still changes the schema. It runs ALTER
            ' COLUMN on TIPREPORTE, cve260 and APLICA_STAFFING, DROP COLUMN on TOTAL_GRATIFICACION
            ' and TIPO_CONTRATO of dbCALCULOPROYECCIONDET, and then an ADD and a full-table UPDATE
            ' for each of those two. Every other block then costs one information_schema query.
            ' The run time on an up-to-date database therefore depends on the number of blocks
            ' plus the row count of dbCALCULOPROYECCIONDET.
            Try

                ' Each block adds its column only when the table exists and the column is missing,
                ' so running this at every start repeats nothing. An ADD without DEFAULT leaves
                ' the existing rows NULL, which is why an UPDATE follows. That UPDATE fills only
                ' the rows present now; rows inserted later start as NULL unless whoever inserts
                ' them sets the column. If the UPDATE fails after the ADD has succeeded, the next
                ' run finds the column and never backfills it.
                If ValidaExisteTablaCampo("dbFINIQUITOS", "PAGA_VAC") Then
                    ' Adding a column with no DEFAULT and NULLs allowed is a metadata change in
                    ' SQL Server, so this ALTER is quick even on a large dbFINIQUITOS; the
                    ' row-by-row cost falls on the UPDATE that follows. nvarchar(2) holds exactly
                    ' two characters, enough for 'SI' and 'NO'. A three-character value such as
                    ' 'YES' written later is rejected as truncation under SQL Server's default
                    ' ANSI_WARNINGS.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD PAGA_VAC nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' A single UPDATE statement is atomic: if it stops partway, for example on a
                    ' lock timeout, no row keeps 'NO'. With no WHERE clause it writes every
                    ' existing dbFINIQUITOS row in one pass. A table of 50,000 rows therefore
                    ' means 50,000 row writes, but only on the run where the column is first
                    ' added.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFINIQUITOS SET PAGA_VAC = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' CLAVE is compared with the text literals '2', '7' and '9'. If CLAVE is a
                ' character column, the match is exact apart from trailing spaces: '2 ' matches,
                ' but '02' or ' 2' does not, and those rows stay 'NO'. If CLAVE is numeric, SQL
                ' Server converts the literals to numbers before comparing.
                If ValidaExisteTablaCampo("dbREGIMENCONTRATA", "APLICA_AF") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbREGIMENCONTRATA ADD APLICA_AF nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbREGIMENCONTRATA SET APLICA_AF = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' Must come after the blanket 'NO' above. In the reverse order, the blanket
                    ' update would overwrite these 'SI' rows. Result: CLAVE '2', '7' and '9' get
                    ' 'SI', and every other row, including a NULL CLAVE, gets 'NO'.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbREGIMENCONTRATA SET APLICA_AF = 'SI' WHERE (CLAVE IN ('2','7','9'))"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Three statements run in sequence: add the column, mark every row 'NO', then mark
                ' rows where CATEGORIA = 'SEMANAL' as 'SI'. The equality is on the whole value, so
                ' 'SEMANAL' and 'SEMANAL ' match but 'SEMANAL2' or 'SEMI' do not. APLICA_SEPD
                ' further down looks only at the first letter. A row with CATEGORIA 'SEMI'
                ' therefore ends with APLICA_SD_AIA 'NO' but APLICA_SEPD 'SI'.
                If ValidaExisteTablaCampo("dbENC46", "APLICA_SD_AIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC46 ADD APLICA_SD_AIA nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET APLICA_SD_AIA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET APLICA_SD_AIA = 'SI' WHERE (CATEGORIA = 'SEMANAL')"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Unlike APLICA_SD_AIA just above, which starts at 'NO' for every row except
                ' CATEGORIA 'SEMANAL', this flag starts at 'SI' on every existing dbENC46 row with
                ' no condition at all.
                If ValidaExisteTablaCampo("dbENC46", "APLICA_MES_NAT") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC46 ADD APLICA_MES_NAT nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET APLICA_MES_NAT = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' numeric(18,2) keeps two decimal places and sixteen digits before the point, so
                ' its largest value is 9999999999999999.99. A value such as 7.125 written later is
                ' rounded to 7.13 when stored. The numeric(18,2) columns added further down follow
                ' the same limits.
                If ValidaExisteTablaCampo("dtCargaTemporal", "HORASNOC") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtCargaTemporal ADD HORASNOC numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtCargaTemporal SET HORASNOC = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' Only REINTEGRO_ISR_ANUAL is checked; the PERIODO and TOTAL columns are added
                ' with it. If one of the later ADDs fails, the next run finds the first column and
                ' skips the whole block. The missing columns then stay missing, and the UPDATE
                ' that names them fails.
                If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "REINTEGRO_ISR_ANUAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD REINTEGRO_ISR_ANUAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD REINTEGRO_ISR_PERIODO numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD REINTEGRO_ISR_TOTAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' One UPDATE writes 0 into all three columns in a single scan of
                    ' dbTRABAJUSTEANUAL rather than three. Each existing row ends with
                    ' REINTEGRO_ISR_ANUAL, REINTEGRO_ISR_PERIODO and REINTEGRO_ISR_TOTAL all at 0.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABAJUSTEANUAL SET REINTEGRO_ISR_ANUAL = 0, REINTEGRO_ISR_PERIODO = 0, REINTEGRO_ISR_TOTAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' FINI_BAJA is nvarchar(15), wider than the two-character flags, so it accepts up
                ' to fifteen characters even though the backfill writes the two-letter 'NO'. Code
                ' that reads it cannot rely on a length of two.
                If ValidaExisteTablaCampo("dbPARAMS02", "FINI_BAJA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbPARAMS02 ADD FINI_BAJA nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbPARAMS02 SET FINI_BAJA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' Same rule as the REINTEGRO group: ISR_AJUSTE_ANUAL alone gates all three columns
                ' and the shared UPDATE.
                If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "ISR_AJUSTE_ANUAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD ISR_AJUSTE_ANUAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD ISR_AJUSTE_PERIODO numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD ISR_AJUSTE_TOTAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABAJUSTEANUAL SET ISR_AJUSTE_ANUAL = 0, ISR_AJUSTE_PERIODO = 0, ISR_AJUSTE_TOTAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' bit stores 0, 1 or NULL. Any non-zero number written later is stored as 1, and
                ' the strings 'TRUE' and 'FALSE' are also accepted. The backfilled 0 reaches .NET
                ' through ADO.NET as Boolean False, unlike the 'SI'/'NO' text flags this method
                ' adds elsewhere.
                If ValidaExisteTablaCampo("dbRELOJ_USERS", "COORDINADOR") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbRELOJ_USERS ADD COORDINADOR bit"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbRELOJ_USERS SET COORDINADOR = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' cverelent1 alone gates 62 columns: cverelent1 through cverelent31, then
                ' cverelsal1 through cverelsal31. If any ADD after the first fails, the next run
                ' still sees cverelent1 and adds none of the rest. None of these columns is
                ' backfilled, so existing rows hold NULL.
                If ValidaExisteTablaCampo("dbTMP_ENCALISASIS", "cverelent1") Then
                    ' Sixty-two ALTER statements follow, one round trip each: cverelent1 to
                    ' cverelent31, then cverelsal1 to cverelsal31. ADD appends, so this is also
                    ' their order in the table. With the fifteen fecha and fifteen mostrar columns
                    ' further down, this method adds 92 columns to dbTMP_ENCALISASIS. nvarchar
                    ' stores two bytes per character, so at full width these 62 columns alone take
                    ' 62 × 30 = 1,860 bytes of a row.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent1 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent2 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent3 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent4 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent5 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent6 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent7 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent8 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent9 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent10 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent11 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent12 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent13 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent14 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent15 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent16 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent17 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent18 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent19 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent20 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent21 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent22 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent23 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent24 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent25 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent26 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent27 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent28 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent29 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent30 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelent31 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                    ' The sal series matches the ent series in count and width. A row holding
                    ' fifteen characters in each of the 62 columns carries 930 characters of text
                    ' across them.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal1 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal2 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal3 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal4 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal5 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal6 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal7 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal8 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal9 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal10 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal11 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal12 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal13 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal14 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal15 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal16 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal17 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal18 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal19 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal20 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal21 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal22 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal23 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal24 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal25 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal26 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal27 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal28 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal29 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal30 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD cverelsal31 nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Every existing history row gets 'SI' without any look at another column, so rows
                ' already in dbINFONAVIT_HIST are not told apart by this backfill.
                If ValidaExisteTablaCampo("dbINFONAVIT_HIST", "ACTIVO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbINFONAVIT_HIST ADD ACTIVO nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbINFONAVIT_HIST SET ACTIVO = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' fecha17 gates all fifteen columns, fecha17 through fecha31. A failure after the
                ' first ADD is not retried on later runs. Existing rows stay NULL.
                If ValidaExisteTablaCampo("dbTMP_ENCALISASIS", "fecha17") Then
                    ' datetime takes 8 bytes and keeps time to about one three-hundredth of a
                    ' second, because stored milliseconds land on .000, .003 or .007. A value
                    ' ending in .001 seconds is stored as .000, and one ending in .005 as .007.
                    ' These fifteen columns add up to 120 bytes per row, and their names carry the
                    ' numbers 17 to 31.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha17 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha18 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha19 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha20 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha21 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha22 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha23 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha24 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha25 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha26 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha27 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha28 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha29 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha30 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD fecha31 datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' mostrar17 gates all fifteen columns, mostrar17 through mostrar31, with the same
                ' partial-failure rule as the fecha group. Existing rows stay NULL.
                If ValidaExisteTablaCampo("dbTMP_ENCALISASIS", "mostrar17") Then
                    ' The mostrar columns use the same 17-to-31 numbering and ADD order as the
                    ' fecha columns. Each is nvarchar(2), the same width as the 'SI'/'NO' flags
                    ' elsewhere, so at full width the group adds 15 × 4 = 60 bytes per row.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar17 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar18 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar19 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar20 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar21 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar22 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar23 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar24 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar25 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar26 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar27 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar28 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar29 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar30 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCALISASIS ADD mostrar31 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The two report tables each get NUM_HRSEXTRA through their own check. One can
                ' gain the column while the other is absent, and the order of the two blocks makes
                ' no difference to either.
                If ValidaExisteTablaCampo("dtRPTxValidacionVariableRPT", "NUM_HRSEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtRPTxValidacionVariableRPT ADD NUM_HRSEXTRA numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtRPTxValidacionVariableRPT SET NUM_HRSEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtRPTxValidacionVariableAA", "NUM_HRSEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtRPTxValidacionVariableAA ADD NUM_HRSEXTRA numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtRPTxValidacionVariableAA SET NUM_HRSEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' 'Vacaciones' is ten characters, within the fifteen that nvarchar(15) allows.
                ' dbTRABVACA_CAP here and dbTRABVACA next get the same column, type and starting
                ' text, each through its own check, so either table can be upgraded without the
                ' other.
                If ValidaExisteTablaCampo("dbTRABVACA_CAP", "PAGODE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABVACA_CAP ADD PAGODE nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABVACA_CAP SET PAGODE = 'Vacaciones'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABVACA", "PAGODE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABVACA ADD PAGODE nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABVACA SET PAGODE = 'Vacaciones'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' APLICA_COBRO_SUBS starts at 'SI' on each dbENC102 row. APLICA_PAGO_SUBS, added
                ' to dbFINIQUITOS further down, starts at 'NO'. The two are in different tables
                ' and are filled independently of each other.
                If ValidaExisteTablaCampo("dbENC102", "APLICA_COBRO_SUBS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD APLICA_COBRO_SUBS nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET APLICA_COBRO_SUBS = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' CAUSA_IMSS is text, so the starting '6' compares as a string. A query for
                ' CAUSA_IMSS = '06' finds none of these rows. A query against the integer 6 makes
                ' SQL Server convert the column to int, which works only while every stored value
                ' is numeric text.
                If ValidaExisteTablaCampo("dbENC10", "CAUSA_IMSS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC10 ADD CAUSA_IMSS nvarchar(5)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC10 SET CAUSA_IMSS = '6'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The ADD is followed by one fixed value for all existing dbTRABEXTRA rows, with a
                ' time part of midnight because the literal has no time. HR_ENTRADA, HR_SALIDA,
                ' SALIDA_COMER and ENTRADA_COMER, added to this table further down, are
                ' nvarchar(10) text rather than datetime.
                If ValidaExisteTablaCampo("dbTRABEXTRA", "F_BAJA_CONTRATO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABEXTRA ADD F_BAJA_CONTRATO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' The literal is converted from a string. Day and month are both 01, so the
                    ' result does not depend on the session's DATEFORMAT or language.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABEXTRA SET F_BAJA_CONTRATO = '01/01/1901'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' AT_FIN and AT_NOM are checked separately, so a dbENC49 that already has AT_FIN
                ' still gets AT_NOM in the next block. Both start at 'SI'.
                If ValidaExisteTablaCampo("dbENC49", "AT_FIN") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD AT_FIN nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET AT_FIN = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC49", "AT_NOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD AT_NOM nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET AT_NOM = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' APLICA here is an int starting at 0, not a two-letter flag. IMP_DEFAULT, added
                ' to the same dbENC23 later, is nvarchar(2) starting at 'SI', so settings on this
                ' table are read with different types.
                If ValidaExisteTablaCampo("dbENC23", "APLICA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC23 ADD APLICA int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC23 SET APLICA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The subquery names dbENC102, so this UPDATE depends on that table existing. If
                ' it is absent, the UPDATE fails after the ADD has succeeded and the method stops
                ' there; the next run finds CLAVE_EMPRESA and does not try the backfill again. A
                ' cve153 value longer than twenty characters is likewise rejected by the
                ' nvarchar(20) column.
                If ValidaExisteTablaCampo("dbENC23", "CLAVE_EMPRESA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC23 ADD CLAVE_EMPRESA nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' Every row gets the same value: the smallest cve153 under the column's sort
                    ' order. If dbENC102 has no rows, the subquery yields NULL and every
                    ' CLAVE_EMPRESA stays NULL.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC23 SET CLAVE_EMPRESA = (SELECT TOP 1 cve153 FROM dbENC102 ORDER BY cve153)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Unlike the REINTEGRO and ISR_AJUSTE groups, each of the four NOGR and PSGR
                ' columns has its own check. A failure on one leaves the others to be added and
                ' backfilled on a later run, and a partly upgraded table picks up exactly the
                ' columns it still lacks.
                If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "NOGR_PERIODO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD NOGR_PERIODO numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABAJUSTEANUAL SET NOGR_PERIODO = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "NOGR_ANUAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD NOGR_ANUAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABAJUSTEANUAL SET NOGR_ANUAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "PSGR_PERIODO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD PSGR_PERIODO numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABAJUSTEANUAL SET PSGR_PERIODO = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABAJUSTEANUAL", "PSGR_ANUAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABAJUSTEANUAL ADD PSGR_ANUAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABAJUSTEANUAL SET PSGR_ANUAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' TOPE_SM starts at 0 on every dbENC5 row. dbENC5 receives more columns later in
                ' this method, among them ACTIVO, the VALES_ and PROY_ columns and
                ' CVE_PUESTO_JERARQUICA, each through its own check.
                If ValidaExisteTablaCampo("dbENC5", "TOPE_SM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD TOPE_SM numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET TOPE_SM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Backfilling 0 instead of leaving NULL changes aggregates because AVG skips
                ' NULLs. An existing row with 0 and a new row with 10 average to 5; if the
                ' existing row held NULL, the average would be 10.
                If ValidaExisteTablaCampo("dbFINIQUITOS", "TOTAL_PAGO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD TOTAL_PAGO numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFINIQUITOS SET TOTAL_PAGO = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' Both dbENC49 flags here start at 'NO' and are checked one at a time. dbENC49
                ' gains several independent columns in this method, including EXENTO_UMA, REF_NEG,
                ' the TopeCap columns and SEGMENTO_FINIQUITO.
                If ValidaExisteTablaCampo("dbENC49", "APLICA_CONTINGENCIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD APLICA_CONTINGENCIA nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET APLICA_CONTINGENCIA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC49", "APLICA_ESPECIAL2") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD APLICA_ESPECIAL2 nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET APLICA_ESPECIAL2 = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbFINIQUITOS", "APLICA_PAGO_SUBS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD APLICA_PAGO_SUBS nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFINIQUITOS SET APLICA_PAGO_SUBS = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' '*' is a single character, well within nvarchar(50). Every existing
                ' dbESQUEMADATOS row gets that same literal.
                If ValidaExisteTablaCampo("dbESQUEMADATOS", "USUARIO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbESQUEMADATOS ADD USUARIO nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbESQUEMADATOS SET USUARIO = '*'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' An empty string is not NULL. After this backfill, existing rows match UUID = ''
                ' but not UUID IS NULL, while rows inserted later without a UUID match the
                ' reverse. A query for rows that lack a UUID has to test both conditions. The same
                ' holds for dbTRABNOMI_ACT_COMP next.
                If ValidaExisteTablaCampo("dbTRABNOMI_ACT_TMP", "UUID") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABNOMI_ACT_TMP ADD UUID nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABNOMI_ACT_TMP SET UUID = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABNOMI_ACT_COMP", "UUID") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABNOMI_ACT_COMP ADD UUID nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABNOMI_ACT_COMP SET UUID = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' COMMAN goes into dbENC7 and dbENC102 with the same numeric(18,2) type and
                ' starting value 0. Each table is checked on its own.
                If ValidaExisteTablaCampo("dbENC7", "COMMAN") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC7 ADD COMMAN numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC7 SET COMMAN = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC102", "COMMAN") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD COMMAN numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET COMMAN = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC102", "BLQBAJA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD BLQBAJA nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET BLQBAJA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Runs whenever TIPREPORTE already exists, so the type is reasserted on every
                ' start. If any stored value is longer than 60 characters, the ALTER fails, and
                ' all later steps are skipped for this run.
                If ExisteTablaCampo("dbTMP_ENCABEZADO", "TIPREPORTE") Then
                    ' Applied to an nvarchar(40) column, this widens it to 60 and keeps the data.
                    ' Applied to an nvarchar(100) column that holds only short values, it narrows
                    ' it to 60. On each run, the length written in the statement, not the column's
                    ' current length, decides the result.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_ENCABEZADO ALTER COLUMN TIPREPORTE nvarchar(60)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Reasserts nvarchar(20) on every start once cve260 exists. A stored value longer
                ' than 20 characters makes the ALTER fail and stops the remaining steps.
                If ExisteTablaCampo("dbDET122", "cve260") Then
                    ' Because this runs on each start, a cve260 that other code has widened beyond
                    ' twenty characters is set back to nvarchar(20) on the next run, provided no
                    ' stored value is longer than twenty.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbDET122 ALTER COLUMN cve260 nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Four nvarchar(10) columns follow for dbTRABEXTRA, each with its own check and an
                ' empty-string start. Ten characters is the limit for each, so an eleven-character
                ' value written later is rejected.
                If ValidaExisteTablaCampo("dbTRABEXTRA", "HR_ENTRADA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABEXTRA ADD HR_ENTRADA nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABEXTRA SET HR_ENTRADA = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABEXTRA", "HR_SALIDA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABEXTRA ADD HR_SALIDA nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABEXTRA SET HR_SALIDA = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABEXTRA", "SALIDA_COMER") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABEXTRA ADD SALIDA_COMER nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABEXTRA SET SALIDA_COMER = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABEXTRA", "ENTRADA_COMER") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABEXTRA ADD ENTRADA_COMER nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABEXTRA SET ENTRADA_COMER = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' information_schema matching follows the database collation. Under a
                ' case-sensitive collation, a column already named ZONAF would not match 'zonaf',
                ' the check would return True, and a second column differing only in case would be
                ' added.
                If ValidaExisteTablaCampo("dbENC11", "zonaf") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC11 ADD zonaf numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC11 SET zonaf = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC49", "EXENTO_UMA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD EXENTO_UMA nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET EXENTO_UMA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbFINIQUITOS", "FECHA_PAGO") Then
                    ' FECHA_APLICACION is read as each row holds it, so a value stored with a time
                    ' part other than midnight is copied into FECHA_PAGO with that time intact.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD FECHA_PAGO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' Copies each row's own FECHA_APLICACION instead of a constant. Rows where
                    ' FECHA_APLICACION is NULL keep a NULL FECHA_PAGO.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFINIQUITOS SET FECHA_PAGO = FECHA_APLICACION"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' numeric(18,0) holds whole numbers of up to eighteen digits, so 12.6 written into
                ' ID_FINIQUITO later is rounded to 13. The backfill is a real 0, not NULL, so
                ' existing rows carry ID_FINIQUITO = 0 and a filter such as ID_FINIQUITO > 0
                ' excludes them.
                If ValidaExisteTablaCampo("dbFOLIOUUID", "ID_FINIQUITO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD ID_FINIQUITO numeric(18,0)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFOLIOUUID SET ID_FINIQUITO = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dbFINIQUITOS gets its own UUID column with the same nvarchar(50) width as the
                ' dbTRABNOMI_ACT tables above, again starting as an empty string rather than NULL.
                If ValidaExisteTablaCampo("dbFINIQUITOS", "UUID") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD UUID nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFINIQUITOS SET UUID = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCOMPROBANTES_SAT_DET", "CONCEPTO_ORIGINAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCOMPROBANTES_SAT_DET ADD CONCEPTO_ORIGINAL nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCOMPROBANTES_SAT_DET SET CONCEPTO_ORIGINAL = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' RECIBONET, AUDITANET and GUARDATA go into dbENC7 as three separate int columns.
                ' Each starts at 0 and is added through its own check, so they can arrive on
                ' different runs.
                If ValidaExisteTablaCampo("dbENC7", "RECIBONET") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC7 ADD RECIBONET int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC7 SET RECIBONET = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC7", "AUDITANET") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC7 ADD AUDITANET int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC7 SET AUDITANET = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC7", "GUARDATA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC7 ADD GUARDATA int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC7 SET GUARDATA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dtRPTxACUMULADOS_MBA gets descripcion_SAT as nvarchar(50) and REFERENCIA as
                ' nvarchar(10). Both start empty and are checked separately.
                If ValidaExisteTablaCampo("dtRPTxACUMULADOS_MBA", "descripcion_SAT") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtRPTxACUMULADOS_MBA ADD descripcion_SAT nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtRPTxACUMULADOS_MBA SET descripcion_SAT = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtRPTxACUMULADOS_MBA", "REFERENCIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtRPTxACUMULADOS_MBA ADD REFERENCIA nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtRPTxACUMULADOS_MBA SET REFERENCIA = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' BLOQUEO is a text flag starting at 'NO', while COORDINADOR on the same
                ' dbRELOJ_USERS table is a bit starting at 0. The two are tested differently, for
                ' example BLOQUEO = 'NO' against COORDINADOR = 0.
                If ValidaExisteTablaCampo("dbRELOJ_USERS", "BLOQUEO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbRELOJ_USERS ADD BLOQUEO nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbRELOJ_USERS SET BLOQUEO = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC46", "APLICA_SUBS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC46 ADD APLICA_SUBS nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET APLICA_SUBS = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Every dbRECONFIG row gets the same value. datetime keeps both parts, so the
                ' stored value carries the 20:00:00 time as well as the date.
                If ValidaExisteTablaCampo("dbRECONFIG", "HORARIO_NOCTURNO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbRECONFIG ADD HORARIO_NOCTURNO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' The day and month in this literal are both 01, so it converts the same way
                    ' under any session date order.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbRECONFIG SET HORARIO_NOCTURNO = '01/01/2019 20:00:00'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' RESPETA_CVETRAB and CEROS_CVETRAB start at 'NO', and DIGITOS_CVETRAB, an int,
                ' starts at 6 on each dbENC102 row. The three are checked separately and can be
                ' added on different runs.
                If ValidaExisteTablaCampo("dbENC102", "RESPETA_CVETRAB") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD RESPETA_CVETRAB nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET RESPETA_CVETRAB = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC102", "CEROS_CVETRAB") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD CEROS_CVETRAB nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET CEROS_CVETRAB = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC102", "DIGITOS_CVETRAB") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD DIGITOS_CVETRAB int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET DIGITOS_CVETRAB = 6"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC46", "APLICA_SEPD") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC46 ADD APLICA_SEPD nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' Derived from CATEGORIA. For example, 'SEMANAL' gives 'SI' and 'QUINCENAL'
                    ' gives 'NO'. A NULL or empty CATEGORIA makes the comparison not true, so the
                    ' row gets 'NO'. Whether a lowercase 's' matches depends on the column's
                    ' collation.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET APLICA_SEPD = (CASE WHEN SUBSTRING(CATEGORIA,1,1) = 'S' THEN 'SI' ELSE 'NO' END)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' TRANSFER_HORAS is an int that starts at 1 rather than 0, and TRANSFER_AUTO is a
                ' text flag that starts at 'SI'. Both sit on dbRECONFIG with HORARIO_NOCTURNO and
                ' ORIGEN_OPERACION, each added through its own check.
                If ValidaExisteTablaCampo("dbRECONFIG", "TRANSFER_HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbRECONFIG ADD TRANSFER_HORAS int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbRECONFIG SET TRANSFER_HORAS = 1"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbRECONFIG", "TRANSFER_AUTO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbRECONFIG ADD TRANSFER_AUTO nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbRECONFIG SET TRANSFER_AUTO = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dbHORARIO.CATEGORIA is an int starting at 0. dbENC46.CATEGORIA, which the
                ' APLICA_SD_AIA and APLICA_SEPD steps compare with text, is a different column, so
                ' the same name carries different types in the two tables.
                If ValidaExisteTablaCampo("dbHORARIO", "CATEGORIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbHORARIO ADD CATEGORIA int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbHORARIO SET CATEGORIA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' 'NINGUNO' is seven characters, within nvarchar(20). REF_PERIODO, added to
                ' dbDET46 near the end of this method, uses the same type and starting text.
                If ValidaExisteTablaCampo("dbDET46", "REF_NORBERIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbDET46 ADD REF_NORBERIA nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbDET46 SET REF_NORBERIA = 'NINGUNO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC102", "APLICA_DEV_ISR") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD APLICA_DEV_ISR nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET APLICA_DEV_ISR = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTRABEXTRA", "IUT") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABEXTRA ADD IUT nvarchar(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABEXTRA SET IUT = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' '00' is stored as a two-character string, so it is not equal to '0'. A query for
                ' CVE_CATEGORIA = '0' finds none of the backfilled rows.
                If ValidaExisteTablaCampo("dbENC2", "CVE_CATEGORIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC2 ADD CVE_CATEGORIA nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC2 SET CVE_CATEGORIA = '00'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' 'No Aplica' is nine characters in mixed case. Whether a later comparison with
                ' 'NO APLICA' matches depends on the column's collation.
                If ValidaExisteTablaCampo("dbTRABFAMI", "BENEFICIARIO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABFAMI ADD BENEFICIARIO nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABFAMI SET BENEFICIARIO = 'No Aplica'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' numeric(8,2) allows six digits before the point and two after, so its largest
                ' value is 999999.99 and 1000000 does not fit. A value such as 33.335 is rounded
                ' to 33.34 when stored.
                If ValidaExisteTablaCampo("dbTRABFAMI", "PORCENTAJE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTRABFAMI ADD PORCENTAJE numeric(8,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTRABFAMI SET PORCENTAJE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' No backfill here, so existing rows keep NULL in this column. The same holds for
                ' every ADD below that has no UPDATE after it.
                If ValidaExisteTablaCampo("dtTRABABC", "USUARIO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTRABABC ADD USUARIO nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTRABABC", "OPCION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTRABABC ADD OPCION nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' ACTIVO on dbENC5 starts at 'SI', the same text and width as ACTIVO on
                ' dbINFONAVIT_HIST earlier, but the two columns are checked and filled
                ' independently.
                If ValidaExisteTablaCampo("dbENC5", "ACTIVO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD ACTIVO nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET ACTIVO = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' CLAVE_EMPRESA on dbENC23 and on dbTITULOSRE is filled from dbENC102. This
                ' dbTABVARIA column gets no value, so its existing rows hold NULL while those
                ' tables hold a company key.
                If ValidaExisteTablaCampo("dbTABVARIA", "CLAVE_EMPRESA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTABVARIA ADD CLAVE_EMPRESA nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The three VALES_ Int columns and VALES_VALOR, a numeric(18,2), are added one by
                ' one to dbENC5, each starting at 0. VALES_VALOR keeps two decimal places; the
                ' other three take whole numbers only.
                If ValidaExisteTablaCampo("dbENC5", "VALES_FRECUENCIA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD VALES_FRECUENCIA Int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET VALES_FRECUENCIA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbENC5", "VALES_MES") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD VALES_MES Int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET VALES_MES = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbENC5", "VALES_TIPO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD VALES_TIPO Int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET VALES_TIPO = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                If ValidaExisteTablaCampo("dbENC5", "VALES_VALOR") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD VALES_VALOR numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET VALES_VALOR = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' REF_NEG is text, and '0' is a one-character string, not the number zero. A
                ' comparison REF_NEG = 0 makes SQL Server convert the column to int, which fails
                ' on any row holding non-numeric text.
                If ValidaExisteTablaCampo("dbENC49", "REF_NEG") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD REF_NEG NVARCHAR(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET REF_NEG = '0'"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                If ValidaExisteTablaCampo("dbFINIQUITOS", "ESTADO_CALCULO") Then
                    ' 'Definitivo' has ten characters and 'Previo' six, both within NVARCHAR(15).
                    ' The ELSE branch takes every activo other than 0, so values such as 2 or -1,
                    ' where the column's type can hold them, also give 'Previo'.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD ESTADO_CALCULO NVARCHAR(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' Derived from activo: 0 gives 'Definitivo', and 1 or NULL gives 'Previo'. The
                    ' column has to be added before this UPDATE can name it, so the two statements
                    ' cannot swap.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFINIQUITOS SET ESTADO_CALCULO = (CASE WHEN activo = 0 THEN 'Definitivo' ELSE 'Previo' END)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                ' The _DESA table gets the same ESTADO_CALCULO column and width as dbFINIQUITOS
                ' but no derived value. Its existing rows stay NULL, where dbFINIQUITOS rows hold
                ' 'Definitivo' or 'Previo'.
                If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "ESTADO_CALCULO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD ESTADO_CALCULO NVARCHAR(15)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbENC120", "txt271") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC120 ADD txt271 nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbTMP_MOVSAFIL", "CAUSA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_MOVSAFIL ADD CAUSA nvarchar(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dbTMP_VIGENTES gets a 20-character CLAVE_SUPERVISOR and a 100-character
                ' supervisor_nombre, and dbTMP_RESUMENTRAB gets the same 20-character
                ' CLAVE_SUPERVISOR. The key width matches across both tables, and all three
                ' columns start as empty strings.
                If ValidaExisteTablaCampo("dbTMP_VIGENTES", "CLAVE_SUPERVISOR") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_VIGENTES ADD CLAVE_SUPERVISOR NVARCHAR(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTMP_VIGENTES SET CLAVE_SUPERVISOR = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbTMP_VIGENTES", "supervisor_nombre") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_VIGENTES ADD supervisor_nombre NVARCHAR(100)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTMP_VIGENTES SET supervisor_nombre = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbTMP_RESUMENTRAB", "CLAVE_SUPERVISOR") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTMP_RESUMENTRAB ADD CLAVE_SUPERVISOR NVARCHAR(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTMP_RESUMENTRAB SET CLAVE_SUPERVISOR = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dtPOLIZAESASA and dtPOLIZARELAESASA each get desc_poliza NVARCHAR(100), and
                ' their _DET tables get CTA_CENTRO NVARCHAR(10). The four blocks are independent
                ' of one another, and each starts its column empty.
                If ValidaExisteTablaCampo("dtPOLIZAESASA", "desc_poliza") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtPOLIZAESASA ADD desc_poliza NVARCHAR(100)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtPOLIZAESASA SET desc_poliza = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtPOLIZARELAESASA", "desc_poliza") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtPOLIZARELAESASA ADD desc_poliza NVARCHAR(100)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtPOLIZARELAESASA SET desc_poliza = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtPOLIZAESASA_DET", "CTA_CENTRO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtPOLIZAESASA_DET ADD CTA_CENTRO NVARCHAR(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtPOLIZAESASA_DET SET CTA_CENTRO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtPOLIZARELAESASA_DET", "CTA_CENTRO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtPOLIZARELAESASA_DET ADD CTA_CENTRO NVARCHAR(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtPOLIZARELAESASA_DET SET CTA_CENTRO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' UUID here starts empty, while TOTAL, added next, gets no backfill. SUM(TOTAL)
                ' over existing rows alone therefore returns NULL rather than 0.
                If ValidaExisteTablaCampo("dtRPTxACUMULADOS_C", "UUID") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtRPTxACUMULADOS_C ADD UUID NVARCHAR(50)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtRPTxACUMULADOS_C SET UUID = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtRPTxACUMULADOS_C", "TOTAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtRPTxACUMULADOS_C ADD TOTAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dbFOLIOUUID names this column FECHA_TIMBRADO, with an underscore. The matching
                ' column added to dtTMPFOLIOUUID near the end is FECHATIMBRADO, without one, so
                ' copying between the two tables needs the names mapped explicitly.
                If ValidaExisteTablaCampo("dbFOLIOUUID", "FECHA_TIMBRADO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD FECHA_TIMBRADO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' float is approximate binary floating point. 0 is stored exactly, but a sum such
                ' as 0.1 + 0.2 comes back as 0.30000000000000004, unlike the exact numeric(18,2)
                ' columns above. The five PROY_ columns of dbENC5 all use float and start at 0.
                If ValidaExisteTablaCampo("dbENC5", "PROY_IMPORTE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD PROY_IMPORTE float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET PROY_IMPORTE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' PROY_DIAS and PROY_HORAS are float as well. Whole counts such as 15 are held
                ' exactly, while a fraction like 7.3 is held as the nearest binary approximation
                ' and can show extra digits when summed.
                If ValidaExisteTablaCampo("dbENC5", "PROY_DIAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD PROY_DIAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET PROY_DIAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC5", "PROY_HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD PROY_HORAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET PROY_HORAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC5", "PROY_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD PROY_PDOM float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET PROY_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC5", "PROY_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD PROY_CEXTRA float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET PROY_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' TopeCap1, TopeCap2 and TopeCap3 are separate numeric(18,2) columns on dbENC49.
                ' Each is checked and set to 0 on its own, so they can be added on different runs.
                If ValidaExisteTablaCampo("dbENC49", "TopeCap1") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD TopeCap1 numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET TopeCap1 = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC49", "TopeCap2") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD TopeCap2 numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET TopeCap2 = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC49", "TopeCap3") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD TopeCap3 numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET TopeCap3 = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' dbPARAMS02_PROY gets TIPO_CONTRATO as nvarchar(10), the same type
                ' dtTMPPROYECCIONDET and dbCALCULOPROYECCIONDET receive below, starting here as an
                ' empty string.
                If ValidaExisteTablaCampo("dbPARAMS02_PROY", "TIPO_CONTRATO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbPARAMS02_PROY ADD TIPO_CONTRATO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbPARAMS02_PROY SET TIPO_CONTRATO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' PORC_STAFFING is an int and cannot keep fractions: 12.5 assigned later is stored
                ' as 12, because SQL Server truncates when converting a decimal to int.
                ' dbCALCULOPROYECCIONDET gets the same int column further down.
                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PORC_STAFFING") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PORC_STAFFING int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PORC_STAFFING = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' From here to TIPO_CONTRATO, dtTMPPROYECCIONDET receives the same column names
                ' and types that dbCALCULOPROYECCIONDET receives afterwards. The PROY_ and
                ' TOTAL_PROY_ amounts are float, PROY_COSTO_ and TOTAL_GRATIFICACION are
                ' numeric(18,2), and TIPO_CONTRATO is nvarchar(10). Values written into
                ' dtTMPPROYECCIONDET stay in place across runs; the drop-and-recreate steps below
                ' touch dbCALCULOPROYECCIONDET alone.
                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_IMPORTE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_IMPORTE float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_IMPORTE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_DIAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_DIAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_DIAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_HORAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_HORAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_PDOM float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_CEXTRA float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Each TOTAL_PROY_ column is a separate float with its own check. Nothing here
                ' computes it from the matching PROY_ column; both simply start at 0.
                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_IMPORTE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_IMPORTE float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_IMPORTE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_DIAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_DIAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_DIAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_HORAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_HORAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_PDOM float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_PROY_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_PROY_CEXTRA float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_PROY_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' PROY_COSTO_PDOM and PROY_COSTO_CEXTRA are exact numeric(18,2), unlike the float
                ' PROY_PDOM and PROY_CEXTRA. In an expression that mixes the two, SQL Server
                ' converts the numeric side to float, because float has the higher type
                ' precedence.
                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_COSTO_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_COSTO_PDOM numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_COSTO_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "PROY_COSTO_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD PROY_COSTO_CEXTRA numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET PROY_COSTO_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TOTAL_GRATIFICACION numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TOTAL_GRATIFICACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPPROYECCIONDET", "TIPO_CONTRATO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONDET SET TIPO_CONTRATO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The dbCALCULOPROYECCIONDET blocks follow the dtTMPPROYECCIONDET order, except
                ' that PORC_STAFFING comes after PROY_CEXTRA here instead of first. When both
                ' tables start without these columns, the two end up with them in different
                ' ordinal positions.
                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_IMPORTE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_IMPORTE float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_IMPORTE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_DIAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_DIAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_DIAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_HORAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_HORAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_PDOM float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_CEXTRA float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PORC_STAFFING") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PORC_STAFFING int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PORC_STAFFING = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_IMPORTE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_IMPORTE float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_IMPORTE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_DIAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_DIAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_DIAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_HORAS float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_HORAS = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_PDOM float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_PROY_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_PROY_CEXTRA float"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_PROY_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' On a run where dbCALCULOPROYECCIONDET lacks TOTAL_GRATIFICACION, this ADD and
                ' UPDATE execute, and a few statements later the drop below removes the column
                ' again. On later runs this block is skipped, and only the drop and the re-add
                ' below act.
                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_GRATIFICACION numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_GRATIFICACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' TIPO_CONTRATO goes through the same sequence: it is added and blanked here,
                ' dropped below, then added and blanked again after the PROY_COSTO_ columns.
                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TIPO_CONTRATO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' Runs when the column is present. The block above has just
                ' added TOTAL_GRATIFICACION whenever the table exists, so this drop runs on every
                ' start for an existing table.
                If ExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                    ' SQL Server refuses DROP COLUMN while an index or a constraint, such as a
                    ' DEFAULT, refers to the column. The statement then fails, the Catch ends the
                    ' method with the later blocks unrun, and the same refusal repeats on each
                    ' later start while that object stays on the column.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET DROP COLUMN TOTAL_GRATIFICACION"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Same rule as the drop above. TIPO_CONTRATO was just ensured to exist, so this
                ' drop runs on every start while the table exists.
                If ExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                    ' Dropping TIPO_CONTRATO after TOTAL_GRATIFICACION, and re-adding the two in
                    ' the same order below, leaves them as the last two columns of the table,
                    ' TOTAL_GRATIFICACION first.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET DROP COLUMN TIPO_CONTRATO"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' On the run that first adds PROY_COSTO_PDOM and PROY_COSTO_CEXTRA, they land
                ' after the dropped pair has gone and before it returns. The table then ends with
                ' PROY_COSTO_PDOM, PROY_COSTO_CEXTRA, TOTAL_GRATIFICACION and TIPO_CONTRATO, in
                ' that order.
                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_COSTO_PDOM") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_COSTO_PDOM numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_COSTO_PDOM = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "PROY_COSTO_CEXTRA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD PROY_COSTO_CEXTRA numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET PROY_COSTO_CEXTRA = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' Re-creates the column dropped above and sets every row to 0. Values in
                ' TOTAL_GRATIFICACION are therefore not kept from one run of this method to the
                ' next.
                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TOTAL_GRATIFICACION") Then
                    ' Because the column is re-added on each start, the UPDATE rewrites every row
                    ' of dbCALCULOPROYECCIONDET each time. A table of 100,000 rows gets 100,000
                    ' row writes per start for this column, and the same again for TIPO_CONTRATO
                    ' below.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TOTAL_GRATIFICACION numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TOTAL_GRATIFICACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' Re-creates the TIPO_CONTRATO column dropped above and sets every row to the
                ' empty string. Earlier values in this column are not kept across runs.
                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONDET SET TIPO_CONTRATO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' The two STAFF tables keep their TOTAL_GRATIFICACION values between runs. Each is
                ' added once and set to 0 once, and nothing in this method drops it.
                If ValidaExisteTablaCampo("dtTMPPROYECCIONSTAFF", "TOTAL_GRATIFICACION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPPROYECCIONSTAFF ADD TOTAL_GRATIFICACION numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPPROYECCIONSTAFF SET TOTAL_GRATIFICACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONSTAFF", "TOTAL_GRATIFICACION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONSTAFF ADD TOTAL_GRATIFICACION numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCALCULOPROYECCIONSTAFF SET TOTAL_GRATIFICACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbFOLIOUUID", "VERSION_TIMBRADO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD VERSION_TIMBRADO nvarchar(5)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFOLIOUUID SET VERSION_TIMBRADO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' PERC_CAL, DEDU_CAL and TOTAL_CAL are separate numeric(18,2) columns on
                ' dbFOLIOUUID, each starting at 0. Nothing here computes TOTAL_CAL from the other
                ' two.
                If ValidaExisteTablaCampo("dbFOLIOUUID", "PERC_CAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD PERC_CAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFOLIOUUID SET PERC_CAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbFOLIOUUID", "DEDU_CAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD DEDU_CAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFOLIOUUID SET DEDU_CAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbFOLIOUUID", "TOTAL_CAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD TOTAL_CAL numeric(18,2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFOLIOUUID SET TOTAL_CAL = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The dtCALCULAINTEGRADO widths differ from same-named columns elsewhere.
                ' reg_patronal is nvarchar(30) here but nvarchar(20) on dbFINIQUITOS, and
                ' clave_empresa is nvarchar(10) here against nvarchar(20) on dbENC23. A
                ' 25-character reg_patronal copied from this table into dbFINIQUITOS.REG_PATRONAL
                ' is rejected as truncation.
                If ValidaExisteTablaCampo("dtCALCULAINTEGRADO", "reg_patronal") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtCALCULAINTEGRADO ADD reg_patronal nvarchar(30)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtCALCULAINTEGRADO SET reg_patronal = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dtCALCULAINTEGRADO", "clave_empresa") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtCALCULAINTEGRADO ADD clave_empresa nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtCALCULAINTEGRADO SET clave_empresa = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dtCALCULAINTEGRADO", "clave_sucursal") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtCALCULAINTEGRADO ADD clave_sucursal nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtCALCULAINTEGRADO SET clave_sucursal = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' CVE_PUESTO_JERARQUICA starts as the one-character text '0' on every dbENC5 row,
                ' not as NULL or as a number.
                If ValidaExisteTablaCampo("dbENC5", "CVE_PUESTO_JERARQUICA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC5 ADD CVE_PUESTO_JERARQUICA nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC5 SET CVE_PUESTO_JERARQUICA = '0'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' dbDET194 gets a 20-character CLAVE and a 200-character MUNICIPIO, and dbENC194
                ' below gets a 20-character CVE_STPS. The three are independent blocks, and each
                ' starts with an empty string.
                If ValidaExisteTablaCampo("dbDET194", "CLAVE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbDET194 ADD CLAVE nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbDET194 SET CLAVE = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbDET194", "MUNICIPIO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbDET194 ADD MUNICIPIO nvarchar(200)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbDET194 SET MUNICIPIO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbENC194", "CVE_STPS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC194 ADD CVE_STPS nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC194 SET CVE_STPS = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbINSTITUCIONES", "CVE_TIPO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbINSTITUCIONES ADD CVE_TIPO int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' '00' gives 3 and any other CLAVE, including NULL, gives 1. The CASE yields
                    ' strings, which SQL Server converts to int on assignment to this int column.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbINSTITUCIONES SET CVE_TIPO = (CASE WHEN CLAVE = '00' THEN '3' ELSE '1' END)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbINSTRUCTORES", "RFC") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbINSTRUCTORES ADD RFC nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbINSTRUCTORES SET RFC = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' CVE_STPS_MODALIDAD and CVE_STPS_OBJETIVO both start as the text '1', and HORAS
                ' as the text '0'. All three are nvarchar(20) columns on dbENC_CURSOS.
                If ValidaExisteTablaCampo("dbENC_CURSOS", "CVE_STPS_MODALIDAD") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC_CURSOS ADD CVE_STPS_MODALIDAD nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC_CURSOS SET CVE_STPS_MODALIDAD = '1'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC_CURSOS", "CVE_STPS_OBJETIVO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC_CURSOS ADD CVE_STPS_OBJETIVO nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC_CURSOS SET CVE_STPS_OBJETIVO = '1'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' HORAS is text, not a number, so ORDER BY HORAS sorts '10' before '9'. Arithmetic
                ' on it needs an explicit CAST, because SUM does not accept an nvarchar operand.
                If ValidaExisteTablaCampo("dbENC_CURSOS", "HORAS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC_CURSOS ADD HORAS nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC_CURSOS SET HORAS = '0'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbENC7", "CLAVE_STPS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC7 ADD CLAVE_STPS nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC7 SET CLAVE_STPS = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' CERRADO on dtBORRARFINNP starts as an empty string, not 'NO', so a test for
                ' CERRADO = 'NO' matches none of the existing rows.
                If ValidaExisteTablaCampo("dtBORRARFINNP", "CERRADO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtBORRARFINNP ADD CERRADO nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtBORRARFINNP SET CERRADO = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' This group adds four columns to dbFINIQUITOS and, below, five to
                ' dbFINIQUITOS_DESA, each checked one by one and none backfilled. Existing rows
                ' hold NULL in all of them.
                If ValidaExisteTablaCampo("dbFINIQUITOS", "TIPO_NOMINA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD TIPO_NOMINA nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS", "CLAVE_DIVISION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD CLAVE_DIVISION nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS", "REG_PATRONAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD REG_PATRONAL nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS", "TIPO_PAGO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD TIPO_PAGO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                ' CAT_PAGO is an Int, the one numeric column in this dbFINIQUITOS group.
                ' TIPO_NOMINA, CLAVE_DIVISION and TIPO_PAGO are nvarchar(10), and REG_PATRONAL is
                ' nvarchar(20).
                If ValidaExisteTablaCampo("dbFINIQUITOS", "CAT_PAGO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS ADD CAT_PAGO Int"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                ' dbFINIQUITOS_DESA receives the same five names and types, but CAT_PAGO comes
                ' first here. When both tables start without them, CAT_PAGO is the last of the
                ' five in dbFINIQUITOS and the first in dbFINIQUITOS_DESA.
                If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "CAT_PAGO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD CAT_PAGO Int"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "TIPO_NOMINA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD TIPO_NOMINA nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "CLAVE_DIVISION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD CLAVE_DIVISION nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "REG_PATRONAL") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD REG_PATRONAL nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If
                If ValidaExisteTablaCampo("dbFINIQUITOS_DESA", "TIPO_PAGO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFINIQUITOS_DESA ADD TIPO_PAGO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                If ValidaExisteTablaCampo("dbCALCULOPROYECCIONDET", "TIPO_CONTRATO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ADD TIPO_CONTRATO nvarchar(10)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Reasserts nvarchar(2) on every start once APLICA_STAFFING exists. Any stored
                ' value longer than two characters makes this fail and ends the method before the
                ' blocks below.
                If ExisteTablaCampo("dbCALCULOPROYECCIONDET", "APLICA_STAFFING") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbCALCULOPROYECCIONDET ALTER COLUMN APLICA_STAFFING nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' APLICA_AVISO_AUSE starts at 'NO', and TOPE_AVISO_AUSE, an int, at 0. Both go
                ' into dbENC46 through separate checks.
                If ValidaExisteTablaCampo("dbENC46", "APLICA_AVISO_AUSE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC46 ADD APLICA_AVISO_AUSE nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET APLICA_AVISO_AUSE = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC46", "TOPE_AVISO_AUSE") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC46 ADD TOPE_AVISO_AUSE int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC46 SET TOPE_AVISO_AUSE = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' ORIGEN_OPERACION is the last dbRECONFIG column this method adds; it is an int
                ' starting at 0.
                If ValidaExisteTablaCampo("dbRECONFIG", "ORIGEN_OPERACION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbRECONFIG ADD ORIGEN_OPERACION int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbRECONFIG SET ORIGEN_OPERACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' SEGMENTO_FINIQUITO on dbENC49 is an int starting at 0, while APLICA_SEGMENTO on
                ' dbENC102, next, is a text flag starting at 'NO'. The two live in different
                ' tables and are checked separately.
                If ValidaExisteTablaCampo("dbENC49", "SEGMENTO_FINIQUITO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC49 ADD SEGMENTO_FINIQUITO int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC49 SET SEGMENTO_FINIQUITO = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)

                End If

                If ValidaExisteTablaCampo("dbENC102", "APLICA_SEGMENTO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD APLICA_SEGMENTO nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET APLICA_SEGMENTO = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC102", "APLICA_EMPLEADOS") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC102 ADD APLICA_EMPLEADOS nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC102 SET APLICA_EMPLEADOS = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' IMP_DEFAULT starts at 'SI', and IMP_RUTA starts as an empty string of up to 300
                ' characters. A 301-character value written into IMP_RUTA later is rejected.
                If ValidaExisteTablaCampo("dbENC23", "IMP_DEFAULT") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC23 ADD IMP_DEFAULT nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC23 SET IMP_DEFAULT = 'SI'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dbENC23", "IMP_RUTA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbENC23 ADD IMP_RUTA nvarchar(300)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbENC23 SET IMP_RUTA = ''"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dbTITULOSRE", "CLAVE_EMPRESA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTITULOSRE ADD CLAVE_EMPRESA nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    ' If dbENC102 has no rows, the subquery yields NULL and every CLAVE_EMPRESA
                    ' here stays NULL.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTITULOSRE SET CLAVE_EMPRESA = (SELECT TOP 1 cve153 FROM dbENC102 ORDER BY cve153)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' OPERACION is an int starting at 0 on dbTITULOSRE. It comes after the
                ' CLAVE_EMPRESA block, so on a first run the table gains CLAVE_EMPRESA and then
                ' OPERACION, in that column order.
                If ValidaExisteTablaCampo("dbTITULOSRE", "OPERACION") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbTITULOSRE ADD OPERACION int"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbTITULOSRE SET OPERACION = 0"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' The trailing space in the table name does not change the lookup. SQL Server's =
                ' ignores trailing spaces when comparing strings, so this matches dtTMPFOLIOUUID,
                ' the same table the ALTER below targets.
                If ValidaExisteTablaCampo("dtTMPFOLIOUUID ", "CANCELADA") Then
                    ' dtTMPFOLIOUUID and dbFOLIOUUID get CANCELADA with the same nvarchar(2) type
                    ' and 'NO' start, through two separate checks, so either table can be upgraded
                    ' on its own.
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPFOLIOUUID ADD CANCELADA nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dtTMPFOLIOUUID SET CANCELADA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' Trailing spaces are ignored by the = comparison in the lookup, so this checks
                ' dbFOLIOUUID. UpdateIndex builds an index on CANCELADA, so this column has to
                ' exist before that index can be created.
                If ValidaExisteTablaCampo("dbFOLIOUUID  ", "CANCELADA") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD CANCELADA nvarchar(2)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbFOLIOUUID SET CANCELADA = 'NO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                ' As above, the padded name still matches dbDET46 in information_schema.
                If ValidaExisteTablaCampo("dbDET46  ", "REF_PERIODO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbDET46 ADD REF_PERIODO nvarchar(20)"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbDET46 SET REF_PERIODO = 'NINGUNO'"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                If ValidaExisteTablaCampo("dtTMPFOLIOUUID", "FECHATIMBRADO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPFOLIOUUID ADD FECHATIMBRADO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If

                If ValidaExisteTablaCampo("dtTMPFOLIOUUID", "FECHACANCELADO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dtTMPFOLIOUUID ADD FECHACANCELADO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


                ' FECHACANCELADO has the same spelling in dtTMPFOLIOUUID and dbFOLIOUUID, so it
                ' can be copied by name, unlike the FECHATIMBRADO and FECHA_TIMBRADO pair.
                If ValidaExisteTablaCampo("dbFOLIOUUID", "FECHACANCELADO") Then
                    SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE dbFOLIOUUID ADD FECHACANCELADO datetime"),
                                              CONFIG.SystemConnectionString,
                                              99999)
                End If


            Catch ex As Exception
                ' Any failure from any step, including those raised inside ValidaExisteTablaCampo,
                ' reaches the caller as a plain Exception. Its message is prefixed with this
                ' method's name. The original exception type and stack trace are not passed on.
                Dim msg As String = String.Format("CLS_CHKEspiritDAL.ActualizaTablasCamposEspirit: {0}", ex.Message)
                ' ex.Message carries the error text from the failing step, such as a truncation or
                ' invalid-object message from SQL Server, but not which block raised it. To find
                ' the step, match the message against the table and column names above.
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when the table exists and the column does not, which is exactly when
        ''' an ADD is needed. It returns False both when the column is already there and when the
        ''' table is missing. So an "If Not" caller also runs when the table is absent, not only
        ''' when the column exists.
        ''' </summary>
        Private Function ValidaExisteTablaCampo(ByVal Tabla As String, ByVal Campo As String) As Boolean
            ' information_schema.columns lists the columns of views as well as tables, and it
            ' shows only objects the current login may see. A view with the given name therefore
            ' counts as an existing table, and a table the login cannot see counts as absent, so
            ' its block is skipped. Example: with Tabla 'dbENC5' and Campo 'ACTIVO' on a database
            ' where dbENC5 lacks ACTIVO, the batch returns 1 and the caller runs its ADD.
            Try
                ' The table is matched by name alone, in any schema, and the = comparisons ignore
                ' trailing spaces. The batch always returns one row holding 1 or 0, so ToString
                ' never sees Nothing. CBool turns "1" into True and "0" into False.
                Return CBool(SqlHelper.ExecuteScalar(String.Format("IF EXISTS(SELECT table_name FROM information_schema.columns WHERE table_name = '{0}') AND NOT EXISTS(SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}') SELECT 1 ELSE SELECT 0", Tabla, Campo).ToString,
                                                     CONFIG.SystemConnectionString))
            Catch ex As Exception
                ' This wrap and the one in ActualizaTablasCamposEspirit's Catch stack up. A failed
                ' check reaches the caller as "CLS_CHKEspiritDAL.ActualizaTablasCamposEspirit:
                ' CLS_CHKEspiritDAL.ValidaExisteTablaCampo: " followed by the server text, and the
                ' console receives both lines.
                Dim msg As String = String.Format("CLS_CHKEspiritDAL.ValidaExisteTablaCampo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when the table exists and already has the column.
        ''' </summary>
        Private Function ExisteTablaCampo(ByVal Tabla As String, ByVal Campo As String) As Boolean
            ' Unlike ValidaExisteTablaCampo, this has no Try, so its errors reach the caller's
            ' Catch directly and carry a single prefix. It hands the scalar straight to CBool,
            ' which turns the integer 1 into True and 0 into False. When the table itself is
            ' absent, the ALTER COLUMN and DROP COLUMN steps that depend on this check are skipped
            ' without any error.
            Return CBool(SqlHelper.ExecuteScalar(String.Format("IF EXISTS(SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}') SELECT 1 ELSE SELECT 0", Tabla, Campo),
                                                 CONFIG.SystemConnectionString))
        End Function

        ''' <summary>
        ''' Creates the lookup indexes on the receipt tables and on their _INV counterparts,
        ''' skipping any index that is already present. Call it after ActualizaTablasCamposEspirit:
        ''' IDX_DBFOLIOUUID covers CANCELADA, and that method is what adds CANCELADA to dbFOLIOUUID.
        ''' </summary>
        Public Sub UpdateIndex()
            ' Index names in SQL Server are unique per table, not per database. The object_id part
            ' of each guard stops an index of the same name on another table from hiding an absent
            ' one here. Key order matters: IDX_DBFOLIOUUID on (FOLIO_UUID, CANCELADA) serves
            ' lookups by FOLIO_UUID, or by FOLIO_UUID and CANCELADA together, but gives no seek on
            ' CANCELADA alone.
            Try
                ' The StringBuilder receives one multi-line literal, whose line breaks and tabs
                ' reach SQL Server as ordinary whitespace. CREATE INDEX without CLUSTERED builds a
                ' nonclustered index. INCLUDE columns sit in the index leaf without being part of
                ' the key, so a query on RECIBONOMINA that filters by NUM_DOC and reads
                ' RECEPTORRFC, UUID and CANCELADO can be answered from IDX_RECIBONOMINA alone.
                ' DEDUCCIONESNOMINA is keyed on NUM_DOC, whereas PERCEPCIONESNOMINA and
                ' OTROSPAGOSNOMINA are keyed on IDCOMPLEMENTONOMINA.
                Dim SQL As New StringBuilder
                ' Each guard checks only the index name on that table. An existing index with the
                ' same name but different columns is left as it is. All eleven checks are sent as
                ' one batch. Each pair of a table and its _INV table gets an index of the same
                ' shape.
                SQL.Append("if NOT  exists( SELECT 1 FROM sys.indexes WHERE name = 'IDX_DBFOLIOUUID' AND object_id = OBJECT_ID('DBFOLIOUUID'))  BEGIN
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

                ' The empty Catch means errors here never reach the caller, and startup goes on
                ' without the index. An index that was not created is tried again on the next
                ' call, because its guard still finds it missing.
                SqlHelper.ExecuteNonQuery(SQL.ToString, CONFIG.SystemConnectionString)
            Catch ex As Exception

            End Try
        End Sub

    End Class
End Namespace
