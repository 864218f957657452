' Builds in-memory column definitions for eight database tables, with one private function per
' table, each returning a DataTable whose rows describe that table's columns. Every function
' clones the schema of the shared class field dtESTRUCTURA, so the result has its five columns
' (campo, tipo, default, null, IDENTITY) but none of its rows. It then renames the clone after the
' target table and appends one row per column, in the order the columns are listed. The tipo
' values are SQL Server type names, and defaults are held as text. dtESTRUCTURA must already exist
' with those five columns before any of these functions is called; if any step throws, the
' function shows the error in a message box and returns Nothing instead of a partly filled table.
Imports CONFIGdBe.PROCESOS
Imports CONFIGdBe.CAPTURA
Partial Public Class CLS_DbSTRUCTURE

    ''' <summary>
    ''' Describes dbFILESATTACH as eight rows: the identity key, filename, silesize, filedata,
    ''' attachdate, contenttype, programsec and IDSEC. It follows the clone, rename, add-rows,
    ''' return sequence shared by every function in this class part.
    ''' </summary>
    Private Function getEstructura_book_dbFILESATTACH() As System.Data.DataTable
        ' Setting the result to Nothing first means any exception below leaves the function
        ' returning Nothing, because the final assignment of dTable is never reached; callers
        ' therefore have to test for Nothing, not for an empty table.
        getEstructura_book_dbFILESATTACH = Nothing
        Try
            ' Clone copies dtESTRUCTURA's columns and constraints but none of its rows, so each
            ' call starts from an empty table and never alters the shared template; if
            ' dtESTRUCTURA is Nothing this line throws and the Catch runs.
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            ' Since all eight functions return the same column layout, the table name set here is
            ' the only thing in the result that says which table the rows describe.
            dTable.TableName = "dbFILESATTACH"
            With dTable
                Dim nRow As DataRow
                ' NewRow builds a detached row with the template's columns; it joins the table
                ' only at Rows.Add, and rows keep the order in which they are added, so the order
                ' of these blocks is the column order of the definition.
                nRow = .NewRow
                ' Item looks the column up by name, so a template lacking any of "campo", "tipo",
                ' "default", "null" or "IDENTITY" makes this throw, and the whole definition is
                ' abandoned through the Catch.
                nRow.Item("campo") = "ID"
                ' numeric(18,0) holds whole numbers of up to 18 digits; scale 0 leaves no decimal
                ' places.
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                ' The key row is the only one in each definition marked not-null and identity;
                ' every other row in this file sets null to True and IDENTITY to False, and all
                ' eight definitions open with this same ID row.
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' nvarchar(255) allows up to 255 Unicode characters, so a name of 256 characters
                ' does not fit.
                nRow.Item("campo") = "filename"
                nRow.Item("tipo") = "nvarchar(255)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' The column named silesize is typed real, a single-precision floating type, so a
                ' value such as 123456789 is kept only to about seven significant digits.
                nRow.Item("campo") = "silesize"
                nRow.Item("tipo") = "real"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "filedata"
                ' The image type holds variable-length binary data; like the other non-key columns
                ' it accepts nulls, so a row can exist with no data here.
                nRow.Item("tipo") = "image"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "attachdate"
                ' A datetime with no default text, so nothing is supplied for it unless the
                ' inserting code sets it.
                nRow.Item("tipo") = "datetime"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "contenttype"
                ' contenttype is capped at 30 characters, much shorter than the 255 allowed for
                ' filename.
                nRow.Item("tipo") = "nvarchar(30)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "programsec"
                nRow.Item("tipo") = "nvarchar(50)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "IDSEC"
                ' IDSEC is int, a 32-bit integer, narrower than the numeric(18,0) used for ID; a
                ' value above 2147483647 fits in ID but not in IDSEC.
                nRow.Item("tipo") = "int"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' Assigned only after every row has been added, so this function never hands back a
            ' partly filled definition.
            getEstructura_book_dbFILESATTACH = dTable
        Catch ex As Exception
            ' The message prefixes the function name to the exception text; the box blocks until
            ' dismissed, and the function then returns the Nothing set at its start.
            MessageBox.Show("getEstructura_book_dbFILESATTACH : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbEXCELiMPORTcONF as ten rows: the identity key, CVE_BLOQ and ID_DOC as
    ''' numeric(18,0), hoja_trabajo and des_bloq as text, ULT_IMPORT as datetime, ULT_ARCHIVO as
    ''' text, and three 20-character columns inc_col, nom_col and tip_col.
    ''' </summary>
    Private Function getEstructura_book_dbEXCELiMPORTcONF() As System.Data.DataTable
        getEstructura_book_dbEXCELiMPORTcONF = Nothing
        Try
            ' Each function clones separately, so the tables returned by different functions share
            ' no rows with each other or with dtESTRUCTURA.
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbEXCELiMPORTcONF"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' CVE_BLOQ and ID_DOC use the same numeric(18,0) type as ID, but unlike ID they
                ' accept nulls and are not identity columns.
                nRow.Item("campo") = "CVE_BLOQ"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "ID_DOC"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "hoja_trabajo"
                ' nvarchar(1000) gives hoja_trabajo, and later ULT_ARCHIVO, room for up to 1000
                ' characters, about four times the 255 allowed for filename in dbFILESATTACH.
                nRow.Item("tipo") = "nvarchar(1000)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "des_bloq"
                ' des_bloq is limited to 50 characters.
                nRow.Item("tipo") = "nvarchar(50)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "ULT_IMPORT"
                ' ULT_IMPORT is a nullable datetime with zero-length default text, like attachdate
                ' in dbFILESATTACH.
                nRow.Item("tipo") = "datetime"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "ULT_ARCHIVO"
                nRow.Item("tipo") = "nvarchar(1000)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "inc_col"
                ' inc_col, nom_col and tip_col share the type nvarchar(20), so each holds at most
                ' 20 characters; for example a 21-character value does not fit in any of the
                ' three.
                nRow.Item("tipo") = "nvarchar(20)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "nom_col"
                nRow.Item("tipo") = "nvarchar(20)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "tip_col"
                nRow.Item("tipo") = "nvarchar(20)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' Reached only when all ten rows were added without an exception.
            getEstructura_book_dbEXCELiMPORTcONF = dTable
        Catch ex As Exception
            MessageBox.Show("getEstructura_book_dbEXCELiMPORTcONF : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Defines dbPARAMS02 with just two rows: the identity key and dias_proyecta.
    ''' </summary>
    Private Function getEstructura_espirit_dbPARAMS02() As System.Data.DataTable
        getEstructura_espirit_dbPARAMS02 = Nothing
        Try
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbPARAMS02"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "dias_proyecta"
                nRow.Item("tipo") = "numeric(18,0)"
                ' dias_proyecta is the only row in this file with a nonzero default; it is held as
                ' the text "30", not as a number, in the default column.
                nRow.Item("default") = "30"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' On success the two-row table is returned; the Catch below otherwise leaves Nothing
            ' as the result.
            getEstructura_espirit_dbPARAMS02 = dTable
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbPARAMS02 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbPERcDEDUC as eight rows: the identity key, three 10-character keys
    ''' CLAVE_PERIODO, CLAVE_TRABAJADOR and CLAVE_CONCEPTO, and four numeric(18,2) amounts cap1 to
    ''' cap4.
    ''' </summary>
    Private Function getEstructura_espirit_dbPERcDEDUC() As System.Data.DataTable
        getEstructura_espirit_dbPERcDEDUC = Nothing
        Try
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbPERcDEDUC"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_PERIODO"
                ' nvarchar(10) caps each key at 10 characters; "ABCDEFGHIJ" fits, and one more
                ' character would not.
                nRow.Item("tipo") = "nvarchar(10)"
                ' The default here is the two-character text '' (two single quotes), a different
                ' value from the zero-length text used in the ID row.
                nRow.Item("default") = "''"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_TRABAJADOR"
                nRow.Item("tipo") = "nvarchar(10)"
                nRow.Item("default") = "''"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_CONCEPTO"
                nRow.Item("tipo") = "nvarchar(10)"
                nRow.Item("default") = "''"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "cap1"
                ' numeric(18,2) allows 18 digits with 2 after the point, so the largest magnitude
                ' is 9999999999999999.99 (16 digits before the point), and 12.345 is stored
                ' rounded to two decimals as 12.35.
                nRow.Item("tipo") = "numeric(18,2)"
                ' The default is the text "0", shared by cap1 to cap3.
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "cap2"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "cap3"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "cap4"
                nRow.Item("tipo") = "numeric(18,2)"
                ' cap4 carries zero-length default text rather than "0", so its row differs from
                ' cap1 to cap3 in that one field.
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' Returned only after all eight rows are in place.
            getEstructura_espirit_dbPERcDEDUC = dTable
        Catch ex As Exception
            MessageBox.Show("getEstructura_espirit_dbPERCDEDUC : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbTRAbACUM as twenty-six rows: the identity key, anio, two 10-character keys,
    ''' mes_1 to mes_12, bimestre_1 to bimestre_6, then anual, finiquito, aguinaldo and especial.
    ''' Every non-key row has the default "0" or "''".
    ''' </summary>
    Private Function getEstructura_espirit_dbTRAbACUM() As System.Data.DataTable
        getEstructura_espirit_dbTRAbACUM = Nothing
        Try
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbTRAbACUM"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "anio"
                ' anio is a whole number of up to 18 digits with the text default "0", unlike the
                ' keys that follow, whose default is "''".
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_TRABAJADOR"
                nRow.Item("tipo") = "nvarchar(10)"
                ' Same "''" default and 10-character limit as CLAVE_TRABAJADOR in dbPERcDEDUC.
                nRow.Item("default") = "''"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_CONCEPTO"
                nRow.Item("tipo") = "nvarchar(10)"
                nRow.Item("default") = "''"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' Twelve mes_ rows follow in order from mes_1 to mes_12, each numeric(18,2) with
                ' default "0"; because row order is column order, inserting a row among them
                ' shifts the position of every later column.
                nRow.Item("campo") = "mes_1"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_2"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_3"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_4"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_5"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_6"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_7"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_8"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_9"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_10"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_11"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "mes_12"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' Six bimestre_ rows, numbered 1 to 6, with the same type and default as the mes_
                ' rows.
                nRow.Item("campo") = "bimestre_1"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "bimestre_2"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "bimestre_3"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "bimestre_4"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "bimestre_5"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "bimestre_6"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' The last four rows (anual, finiquito, aguinaldo, especial) keep the
                ' numeric(18,2) type and "0" default used throughout this definition.
                nRow.Item("campo") = "anual"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "finiquito"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "aguinaldo"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "especial"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' Returned with all twenty-six rows once the last one is added.
            getEstructura_espirit_dbTRAbACUM = dTable
        Catch ex As Exception
            MessageBox.Show("getEstructura_espirit_dbTRAbACUM : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Defines dbTRABEXTRA with two rows, the identity key and CLAVE_TRABAJADOR.
    ''' </summary>
    Private Function getEstructura_espirit_dbTRABEXTRA() As System.Data.DataTable
        getEstructura_espirit_dbTRABEXTRA = Nothing
        Try
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbTRABEXTRA"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_TRABAJADOR"
                nRow.Item("tipo") = "nvarchar(10)"
                ' Here CLAVE_TRABAJADOR has zero-length default text rather than the "''" used for
                ' the same column name in dbPERcDEDUC and dbTRAbACUM.
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            getEstructura_espirit_dbTRABEXTRA = dTable
        Catch ex As Exception
            MessageBox.Show("getEstructura_espirit_dbTRABEXTRA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbTRABFAMI as six rows: the identity key, CLAVE_TRABAJADOR, nombre_familiar,
    ''' parentesco, sexo and fecha_nacimiento, all with zero-length default text.
    ''' </summary>
    Private Function getEstructura_espirit_dbTRABFAMI() As System.Data.DataTable
        getEstructura_espirit_dbTRABFAMI = Nothing
        Try
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbTRABFAMI"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_TRABAJADOR"
                nRow.Item("tipo") = "nvarchar(10)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "nombre_familiar"
                ' nombre_familiar allows 50 characters, parentesco 20, and sexo 10.
                nRow.Item("tipo") = "nvarchar(50)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "parentesco"
                nRow.Item("tipo") = "nvarchar(20)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "sexo"
                nRow.Item("tipo") = "nvarchar(10)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "fecha_nacimiento"
                ' fecha_nacimiento is a nullable datetime, so a row may omit it.
                nRow.Item("tipo") = "datetime"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' Returned only after all six rows are in place.
            getEstructura_espirit_dbTRABFAMI = dTable
        Catch ex As Exception
            MessageBox.Show("getEstructura_espirit_dbTRABFAMI : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbSUELDOS_NETOS as eighteen rows: the identity key, CLAVE_TRABAJADOR with
    ''' zero-length default text, and sixteen numeric(18,2) amount columns, each with the text
    ''' default "0".
    ''' </summary>
    Private Function getEstructura_espirit_dbSUELDOS_NETOS() As System.Data.DataTable
        getEstructura_espirit_dbSUELDOS_NETOS = Nothing
        Try
            Dim dTable As DataTable = dtESTRUCTURA.Clone
            dTable.TableName = "dbSUELDOS_NETOS"
            With dTable
                Dim nRow As DataRow
                nRow = .NewRow
                nRow.Item("campo") = "ID"
                nRow.Item("tipo") = "numeric(18,0)"
                nRow.Item("default") = ""
                nRow.Item("null") = False
                nRow.Item("IDENTITY") = True
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "CLAVE_TRABAJADOR"
                nRow.Item("tipo") = "nvarchar(10)"
                nRow.Item("default") = ""
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' The USD and MN suffixes are only part of the column names; all three columns
                ' share the same numeric(18,2) type, and nothing here converts between them.
                nRow.Item("campo") = "sueldo_mensual_USD"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "neto_dias_USD"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "neto_dias_MN"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "sueldo_diario"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "sueldo_dias"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "otras_percepciones"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "percepciones_quincenal"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "percepciones_mensual"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "impuesto_perc_quincenal"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "otras_deducciones"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' concepto_50, perc_quin_concepto_50 and impuesto_pq_c50 are ordinary
                ' numeric(18,2) rows; their names carry no special handling in this code.
                nRow.Item("campo") = "concepto_50"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "perc_quin_concepto_50"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "impuesto_pq_c50"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                ' sueldo_neto, diferencia_netos and importe_neto are stored columns with default
                ' "0"; nothing in this definition derives them from the other amounts.
                nRow.Item("campo") = "sueldo_neto"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "diferencia_netos"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
                '------------------------
                nRow = .NewRow()
                nRow.Item("campo") = "importe_neto"
                nRow.Item("tipo") = "numeric(18,2)"
                nRow.Item("default") = "0"
                nRow.Item("null") = True
                nRow.Item("IDENTITY") = False
                .Rows.Add(nRow)
            End With
            ' Returned only after the eighteenth row is added; a failure before this point leaves
            ' Nothing as the result.
            getEstructura_espirit_dbSUELDOS_NETOS = dTable
        Catch ex As Exception
            ' Like every function here, this one reports a failure only through the message box,
            ' so the caller's Nothing check is the only way code can detect it.
            MessageBox.Show("getEstructura_espirit_dbSUELDOS_NETOS : " & ex.Message)
        End Try
    End Function

End Class
