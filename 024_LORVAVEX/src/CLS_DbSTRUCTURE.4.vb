' Describes the column layout of several database tables as in-memory DataTables, with one private
' builder function per table. Each builder clones the shared dtESTRUCTURA template, which gives it
' that template's columns (campo, tipo, default, null, IDENTITY) but none of its rows. It then
' names the copy after the target table and adds one row per column in the order written. The tipo
' and default cells hold SQL type and expression text, not .NET values. On any exception a builder
' shows a message box and returns Nothing, so callers must check the result before reading rows.
Imports System.Data.SqlClient
Imports System.Data.OleDb


Partial Public Class CLS_DbSTRUCTURE

    ''' <summary>
    '''  Tabla detalle ingreso 
    ''' </summary>
    Private Function getEstructura_abcp_dbDET49() As DataTable
        ' Everything from the clone to the last Rows.Add sits inside this Try, so a failure at any
        ' column leaves the caller with no table rather than a partial one.
        Try
            ' Clone copies the template's schema but not its data, so each call starts from an
            ' empty table and nothing added here reaches dtESTRUCTURA. If the template lacks any
            ' column named below, such as "IDENTITY", the indexer throws and the Catch handles it.
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            ' The copy's TableName is the only thing in the result that says which physical table
            ' these rows describe.
            dt.TableName = "dbDET49"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "idDet" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                ' CVE_BLOQ has the same name as the identity column of dbCONF_BLOQ, but here it is
                ' numeric(9,0) and nullable. A nine-digit numeric tops out at 999,999,999, while
                ' numeric(18,0) allows eighteen digits.
                dRow = .NewRow : dRow("campo") = "CVE_BLOQ" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' CVE_ENC carries the name of dbENC34's identity column, which is how a detail row
                ' names its header. Nothing in these rows enforces that link.
                dRow = .NewRow : dRow("campo") = "CVE_ENC" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "NUM_DOC" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' The audit columns here list ACTUALIZADO before USUARIO, while dbENC34 lists them
                ' the other way round. Rows keep insertion order, so anything that walks Rows sees
                ' the columns in exactly this sequence.
                dRow = .NewRow : dRow("campo") = "FHA_ALTA" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "FHA_CAMBIO" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "ACTUALIZADO" : dRow("tipo") = "bit" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' USUARIO is char(20) here but char(50) in dbENC34. char is fixed-length in SQL
                ' Server, so shorter values come back padded with trailing spaces.
                dRow = .NewRow : dRow("campo") = "USUARIO" : dRow("tipo") = "char(20)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' In this table the prefix of each numbered column matches its type: fha is
                ' datetime, txt is char or nvarchar, and num is float.
                dRow = .NewRow : dRow("campo") = "fha275" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "txt276" : dRow("tipo") = "char(250)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "txt277" : dRow("tipo") = "char(200)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' txt278 is the only Unicode, variable-length text column in this table. Every
                ' other text column here is fixed-width char.
                dRow = .NewRow : dRow("campo") = "txt278" : dRow("tipo") = "nvarchar(2000)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "fha279" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "txt280" : dRow("tipo") = "char(200)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' float is approximate binary floating point, so decimal fractions such as 0.1 are
                ' not stored exactly and equality tests on these columns can miss.
                dRow = .NewRow : dRow("campo") = "num86" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num87" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num88" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' Column order follows the order of these lines, not the numbers in the names. For
                ' example, num86 comes before txt398, which comes before num113.
                dRow = .NewRow : dRow("campo") = "txt398" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' The num1xx group is not contiguous: num113 and num127–num131 are followed by
                ' num137.
                dRow = .NewRow : dRow("campo") = "num113" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num127" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num128" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num129" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num130" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num131" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "num137" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' SQL Server datetime stores time in steps of about one three-hundredth of a
                ' second, so a value with millisecond precision comes back rounded.
                dRow = .NewRow : dRow("campo") = "fha507" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "fha508" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "fha509" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "fha510" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "fha511" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' txt534 is the last row, so any column added after it becomes the last column of
                ' the layout.
                dRow = .NewRow : dRow("campo") = "txt534" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)


                ' End Columnas

            End With
            ' This is the only path that returns a table. It is reached only after every column
            ' row was added without error.
            Return dt
        Catch ex As Exception
            ' After the message box is dismissed, control leaves the Try without a Return, so the
            ' function yields Nothing. The message box is modal and blocks the calling thread
            ' until the user closes it.
            MessageBox.Show("getEstructura_abcp_dbDET49 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''  Tabla Encabezado ingreso 
    ''' </summary>
    Private Function getEstructura_abcp_dbENC34() As DataTable
        ' As in the detail builder, a failure anywhere in the column list produces Nothing, never
        ' a partly built table.
        Try
            ' Each call works on a fresh schema-only copy of the template, so repeated calls do
            ' not pile up rows.
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            ' The name set here is dbENC34, and dbDET49's CVE_ENC column refers to this table's
            ' identity column by that column's name.
            dt.TableName = "dbENC34"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "CVE_ENC" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                ' CVE_BLOQ and NUM_DOC use the same numeric(9,0) type as the columns of the same
                ' names in dbDET49, so values copy between header and detail without conversion.
                dRow = .NewRow : dRow("campo") = "CVE_BLOQ" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "NUM_DOC" : dRow("tipo") = "numeric(9,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "FHA_ALTA" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "FHA_CAMBIO" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' USUARIO is char(50) here against char(20) in dbDET49. A 30-character user value
                ' fits the header but not the detail row.
                dRow = .NewRow : dRow("campo") = "USUARIO" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "ACTUALIZADO" : dRow("tipo") = "bit" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' txt136 follows the audit columns as the first numbered data column of this
                ' table.
                dRow = .NewRow : dRow("campo") = "txt136" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' NUMDOCPADRE and BLQPADRE are float, while NUM_DOC and CVE_BLOQ are numeric(9,0).
                ' A float holds whole numbers exactly up to 2^53, so every value up to 999,999,999
                ' survives a copy into these columns unchanged.
                dRow = .NewRow : dRow("campo") = "NUMDOCPADRE" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "BLQPADRE" : dRow("tipo") = "float" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' ULTIMOUSR has the same char(50) width as this table's USUARIO, so a value from
                ' one always fits the other.
                dRow = .NewRow : dRow("campo") = "ULTIMOUSR" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)


                ' End Columnas
            End With
            ' Success path: the caller receives the eleven-row layout.
            Return dt
        Catch ex As Exception
            ' On error the function returns Nothing after the user dismisses this message.
            MessageBox.Show("getEstructura_abcp_dbENC34 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the two-column layout of dbTEMAS: an identity key and one Unicode text column.
    ''' </summary>
    Private Function getEstructura_abcp_dbTEMAS() As DataTable
        Try
            ' Like the other builders, this starts from an empty clone of the template, so the
            ' result holds exactly the rows added below.
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            dt.TableName = "dbTEMAS"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "ID" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                ' DESSIS99 is nvarchar(30), so up to 30 Unicode characters fit, stored without
                ' padding.
                dRow = .NewRow : dRow("campo") = "DESSIS99" : dRow("tipo") = "nvarchar(30)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

            End With
            ' Returns the two-row layout.
            Return dt
        Catch ex As Exception
            ' The text shown before the exception message is fixed in this string and does not
            ' come from the method name.
            MessageBox.Show("getEstructura_dbTEMAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the layout of dbBITACORA: an identity key followed by user, hour text, date, type,
    ''' description and net columns, all nullable.
    ''' </summary>
    Private Function getEstructura_book_dbBITACORA() As DataTable
        Try
            ' A schema-only copy of the template keeps this table's rows separate from every other
            ' builder's.
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            dt.TableName = "dbBITACORA"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "ID" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                ' userbita and tipobita are numeric(18,0), the same type as the ID identity
                ' columns used in this file.
                dRow = .NewRow : dRow("campo") = "userbita" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' The hour is kept as text of up to 14 characters, separate from the datetime in
                ' fhabita. Nothing here sets a default for it.
                dRow = .NewRow : dRow("campo") = "horabita" : dRow("tipo") = "nvarchar(14)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' "getdate()" is SQL Server expression text with no quotes because it is a
                ' function call. Applied as a column default, it makes the server fill in the
                ' current date and time when an insert leaves fhabita out.
                dRow = .NewRow : dRow("campo") = "fhabita" : dRow("tipo") = "datetime" : dRow("default") = "getdate()" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "tipobita" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' descbita allows up to 150 Unicode characters. Longer text does not fit the
                ' column.
                dRow = .NewRow : dRow("campo") = "descbita" : dRow("tipo") = "nvarchar(150)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "netbita" : dRow("tipo") = "nvarchar(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' End Columnas
            End With
            ' Returns the seven-row layout.
            Return dt
        Catch ex As Exception
            ' This is the error path: it shows the message, then the function returns Nothing.
            MessageBox.Show("getEstructura_book_dbBITACORA : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''  Tabla configuracion Bloques libro
    ''' </summary>
    Private Function getEstructura_book_dbCONF_BLOQ() As DataTable
        ' dbCONF_BLOQ has more NOT NULL columns than any other table in this file. Of those beyond
        ' the identity, only BOOKVIRTUAL has a default, so inserts must supply the rest.
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            ' Naming the clone dbCONF_BLOQ is what ties these rows to the block table that other
            ' tables reference through CVE_BLOQ.
            dt.TableName = "dbCONF_BLOQ"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "CVE_BLOQ" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                ' DES_BLOQ, CVE_DOC, FHA_CREA, FOL_INIT and FOL_ACT are all NOT NULL with no
                ' default.
                dRow = .NewRow : dRow("campo") = "DES_BLOQ" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' CVE_DOC has the same name and numeric(18,0) type as the identity column of
                ' dbCONF_DOC.
                dRow = .NewRow : dRow("campo") = "CVE_DOC" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "FHA_CREA" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "FHA_CIERR" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' FOL_INIT and FOL_ACT are int, so each holds values up to 2,147,483,647.
                dRow = .NewRow : dRow("campo") = "FOL_INIT" : dRow("tipo") = "int" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "FOL_ACT" : dRow("tipo") = "int" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "ESTATUS" : dRow("tipo") = "char(1)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' ULT_PASW is fixed at four characters. The same name and width appear in
                ' dbCONF_DOC.
                dRow = .NewRow : dRow("campo") = "ULT_PASW" : dRow("tipo") = "char(4)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "ULT_ACC" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "REPORTE" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "PUESTO" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' BLQxMES is char(2), so a one-character value such as "5" is stored and returned
                ' as "5" followed by a space.
                dRow = .NewRow : dRow("campo") = "BLQxMES" : dRow("tipo") = "char(2)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "REPBLQ" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' The PROOPC/PAROPC and PROOBG/PAROBG pairs are fixed-width char(1000) and
                ' char(500). Every non-null value takes the full width, padded with spaces.
                dRow = .NewRow : dRow("campo") = "PROOPC" : dRow("tipo") = "char(1000)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "PAROPC" : dRow("tipo") = "char(500)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "PROOBG" : dRow("tipo") = "char(1000)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "PAROBG" : dRow("tipo") = "char(500)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' BOOKVIRTUAL is NOT NULL with a default of "0", so an insert may leave it out and
                ' still succeed.
                dRow = .NewRow : dRow("campo") = "BOOKVIRTUAL" : dRow("tipo") = "int" : dRow("default") = "0" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "AREATRABAJO" : dRow("tipo") = "bit" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' interno and excel have a "0" default but stay nullable. The default applies only
                ' when an insert omits them, and an explicit NULL is still accepted.
                dRow = .NewRow : dRow("campo") = "interno" : dRow("tipo") = "bit" : dRow("default") = "0" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "excel" : dRow("tipo") = "bit" : dRow("default") = "0" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                ' End Columnas
            End With
            ' Returns the 22-row layout.
            Return dt
        Catch ex As Exception
            ' The label in this message is a fixed string. The function returns Nothing once the
            ' message is closed.
            MessageBox.Show("getEstructura_dbCONF_BLOQ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  Tabla configuracion DOCUMENTOS 
    ''' </summary>
    Private Function getEstructura_book_dbCONF_DOC() As DataTable
        ' Any failure while building this layout is reported by the message box in the Catch and
        ' results in Nothing.
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            ' This name matches the table whose CVE_DOC identity column dbCONF_BLOQ refers to by
            ' name.
            dt.TableName = "dbCONF_DOC"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "CVE_DOC" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                ' TIPO_DOC is smallint and NOT NULL, which limits it to the range -32,768 to
                ' 32,767.
                dRow = .NewRow : dRow("campo") = "TIPO_DOC" : dRow("tipo") = "smallint" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "DESC_DOC" : dRow("tipo") = "char(20)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' ULT_PASW and ULT_ACC repeat the names and types used in dbCONF_BLOQ.
                dRow = .NewRow : dRow("campo") = "ULT_PASW" : dRow("tipo") = "char(4)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "ULT_ACC" : dRow("tipo") = "datetime" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "ALTO_PNLENC" : dRow("tipo") = "numeric(18,0)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)

                dRow = .NewRow : dRow("campo") = "REPORTE" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' PLANTILLAPADRE defaults to 0 but stays nullable, so 0 and NULL can both occur.
                dRow = .NewRow : dRow("campo") = "PLANTILLAPADRE" : dRow("tipo") = "int" : dRow("default") = "0" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' CVE_BLOQ here is int with a default of 0, while dbCONF_BLOQ's key of that name
                ' is numeric(18,0). An int stops at 2,147,483,647.
                dRow = .NewRow : dRow("campo") = "CVE_BLOQ" : dRow("tipo") = "int" : dRow("default") = "0" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' The default string includes its own single quotes because it is SQL text for a
                ' character literal, unlike numeric defaults such as "0". ESTATUS in dbCONF_BLOQ
                ' is char(1) with no default.
                dRow = .NewRow : dRow("campo") = "estatus" : dRow("tipo") = "nvarchar(1)" : dRow("default") = "'A'" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)


                ' End Columnas
            End With
            ' Returns the ten-row layout.
            Return dt
        Catch ex As Exception
            ' The function returns Nothing after this message is dismissed.
            MessageBox.Show("getEstructura_dbCONF_DOC : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the layout of dbCONF_REPORTES, which pairs short descriptive columns with several
    ''' unbounded text columns.
    ''' </summary>
    Private Function getEstructura_book_dbCONF_REPORTES() As DataTable
        Try
            ' A fresh schema-only clone, as in every builder in this file.
            Dim dt As DataTable = dtESTRUCTURA.Clone()
            dt.TableName = "dbCONF_REPORTES"
            Dim dRow As DataRow
            With dt
                ' Begin Columnas
                dRow = .NewRow : dRow("campo") = "ID" : dRow("tipo") = "decimal(18,0)" : dRow("default") = "" : dRow("null") = False : dRow("IDENTITY") = True : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "NOMBRE" : dRow("tipo") = "char(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' text is SQL Server's legacy large-object type with no declared length. It cannot
                ' be compared with = or used for sorting.
                dRow = .NewRow : dRow("campo") = "CADENA" : dRow("tipo") = "text" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "BASICO" : dRow("tipo") = "bit" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' SENTENCIASQL, SENTENCIASQL2 and SENTENCIASQL3 are three separate text columns.
                dRow = .NewRow : dRow("campo") = "SENTENCIASQL" : dRow("tipo") = "text" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "SENTENCIASQL2" : dRow("tipo") = "text" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "SENTENCIASQL3" : dRow("tipo") = "text" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' REPORTEX and TABLERO are plain nullable int columns with no default.
                dRow = .NewRow : dRow("campo") = "REPORTEX" : dRow("tipo") = "int" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                dRow = .NewRow : dRow("campo") = "TABLERO" : dRow("tipo") = "int" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' STOREDPROC holds at most 50 Unicode characters.
                dRow = .NewRow : dRow("campo") = "STOREDPROC" : dRow("tipo") = "nvarchar(50)" : dRow("default") = "" : dRow("null") = True : dRow("IDENTITY") = False : .Rows.Add(dRow)
                ' End Columnas
            End With
            ' Returns the ten-row layout.
            Return dt
        Catch ex As Exception
            ' The function returns Nothing after this message, like every builder in this file.
            MessageBox.Show("getEstructura_dbCONF_REPORTES : " & ex.Message)
        End Try
    End Function

End Class
