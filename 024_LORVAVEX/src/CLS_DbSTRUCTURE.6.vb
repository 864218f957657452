' Describes the column layouts of nine database tables as in-memory DataTables, with one private
' builder per table. Each builder clones the schema of the shared dtESTRUCTURA table and renames
' the copy after the target table. It then appends one row per column holding the column name, the
' SQL type text, the default text, a nullability flag and an identity flag, and returns the filled
' table. The builders only read dtESTRUCTURA, so they can run in any order and each call yields a
' fresh, independent table. Any exception inside a builder is shown in a message box, and the
' function then returns Nothing.
Imports System.Data
Imports System.Data.SqlClient


Partial Public Class CLS_DbSTRUCTURE

#Region "EDICION BOOK"

    ''' <summary>
    ''' Builds the five-column layout for dbMAESTRA: the identity key ID, then CVE_BLOQ and ID_DOC,
    ''' then the two 50-character names TAB_ENC and TAB_DET. Rows are appended in the order a reader
    ''' of the returned table sees them, so moving a block changes the column order.
    ''' </summary>
    Private Function getEstructura_book_dbMAESTRA() As DataTable

        ' Everything from the clone to the return sits inside the Try. A null dtESTRUCTURA, or a
        ' template that lacks one of the indexed column names, therefore ends the method through
        ' the Catch instead of raising the exception to the caller.
        Try

            ' Clone copies only the columns and constraints of dtESTRUCTURA, not its rows, so the
            ' new table starts empty and edits here never touch the shared template. dtESTRUCTURA
            ' must already expose the columns campo, tipo, default, null and IDENTITY, with types
            ' that accept the strings and Booleans assigned below.
            Dim dt As DataTable = dtESTRUCTURA.Clone
            ' TableName carries the target table's name along with the layout, because the rows
            ' themselves only describe columns.
            dt.TableName = "dbMAESTRA"
            Dim dr As DataRow
            With dt

                ' The identity column is written first and is the only row in this table with null
                ' False and IDENTITY True. NewRow creates a detached row that joins the table only
                ' when Rows.Add runs.
                dr = .NewRow
                dr("campo") = "ID"
                ' numeric(18,0) stores whole numbers of up to 18 digits, such as
                ' 999999999999999999, with no decimal places.
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CVE_BLOQ"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "ID_DOC"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "TAB_ENC"
                ' char(50) is fixed length, so a stored value such as ABC comes back right-padded
                ' with 47 spaces, and code comparing these values may need to trim them.
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "TAB_DET"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            ' Reached only after every row has been added, so the caller receives the complete
            ' layout.
            Return dt

        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller gets Nothing and
            ' must check for it before reading Rows or TableName.
            MessageBox.Show("getEstructura_dbMAESTRA : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the layout for dbMULTIPLE: an identity ID, the 50-character Unicode names TABLA and
    ''' CAMPO, the number NUM_DOC and four 500-character text columns DATO to DATO4, all nullable.
    ''' </summary>
    Private Function getEstructura_book_dbMULTIPLE() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbMULTIPLE"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "TABLA"
                ' nvarchar stores variable-length Unicode text up to the stated count, so TABLA
                ' and CAMPO hold at most 50 characters and are not padded, unlike the char columns
                ' in the other builders.
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "CAMPO"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "NUM_DOC"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "DATO"
                ' Each of the four DATO columns allows up to 500 characters. This method only
                ' records the type text, and nothing here checks the length of stored values.
                dr("tipo") = "nvarchar(500)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "DATO2"
                dr("tipo") = "nvarchar(500)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "DATO3"
                dr("tipo") = "nvarchar(500)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "DATO4"
                dr("tipo") = "nvarchar(500)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            Return dt

        Catch ex As Exception
            ' Handled as in the other builders: the message names the table, and the function
            ' falls through and returns Nothing.
            MessageBox.Show("getEstructura_dbMULTIPLE : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the four-column layout for dbNOTAS, which places a 40-character table name, a
    ''' document number and a NOTA body after the identity ID.
    ''' </summary>
    Private Function getEstructura_book_dbNOTAS() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbNOTAS"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "TABNAME"
                ' char(40) pads shorter names with spaces, so a 10-character name is stored with
                ' 30 trailing spaces.
                dr("tipo") = "char(40)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "NUM_DOC"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "NOTA"
                ' text is the legacy SQL Server large-text type. It carries no length in the type
                ' string and holds far more than the 500-character nvarchar columns used
                ' elsewhere.
                dr("tipo") = "text"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


            End With
            Return dt

        Catch ex As Exception
            MessageBox.Show("getEstructura_dbNOTAS : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the layout for dbREL_MULTIPLE. Every numeric column here, including the identity
    ''' IDREL, is int rather than the numeric(18,0) used for CVE_BLOQ and NUM_DOC in other builders.
    ''' A value above 2,147,483,647 therefore fits those columns in other tables but not here.
    ''' </summary>
    Private Function getEstructura_book_dbREL_MULTIPLE() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbREL_MULTIPLE"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "IDREL"
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CVE_BLOQ"
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "NUM_DOC"
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "CAMPO"
                ' CAMPO here is char(50), while the column of the same name in dbMULTIPLE is
                ' nvarchar(50), so values copied from there into this column are padded to 50
                ' characters.
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "AYUDA_BLOQ"
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "AYUDA_DOC"
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            Return dt

        Catch ex As Exception
            MessageBox.Show("getEstructura_dbREL_MULTIPLE : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the widest layout in this file, dbTAB_EST, with eighteen columns. They are the
    ''' identity TAB_ID, the short CLAVE and DESCRIP codes, TABNOM, the four CAMPO and four HEADER
    ''' columns, the integer BLQMULTI, and the text columns SERVIDOR, BASEDATOS, USUARIO, PASSWORD
    ''' and TIPOBD.
    ''' </summary>
    Private Function getEstructura_book_dbTAB_EST() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTAB_EST"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "TAB_ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                ' As in every builder, the identity row is added first, and it is the only row in
                ' this table marked not nullable.
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CLAVE"
                ' CLAVE and DESCRIP are both char(20), so shorter values come back padded with
                ' spaces to 20 characters.
                dr("tipo") = "char(20)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "DESCRIP"
                dr("tipo") = "char(20)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "TABNOM"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "CAMPO1"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CAMPO2"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CAMPO3"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CAMPO4"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "HEADER1"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "HEADER2"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "HEADER3"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "HEADER4"
                dr("tipo") = "char(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "BLQMULTI"
                dr("tipo") = "int"
                ' BLQMULTI is the only column across these builders whose default text is not
                ' empty. The value is written as the string "0", matching the text form of the
                ' other default entries.
                dr("default") = "0"
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "SERVIDOR"
                ' SERVIDOR is the only varchar column in this file, which makes it non-Unicode, so
                ' characters outside the database code page are not kept as entered.
                dr("tipo") = "varchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                '-------------------
                dr = .NewRow
                dr("campo") = "BASEDATOS"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "USUARIO"
                ' USUARIO, PASSWORD and TIPOBD each hold up to 20 Unicode characters, against 50
                ' for BASEDATOS.
                dr("tipo") = "nvarchar(20)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "PASSWORD"
                dr("tipo") = "nvarchar(20)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "TIPOBD"
                dr("tipo") = "nvarchar(20)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            Return dt

        Catch ex As Exception
            ' As in the other builders, on failure the user sees the message and the function
            ' returns Nothing.
            MessageBox.Show("getEstructura_dbTAB_EST : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the twelve-column layout for dbIDRELACIONAL, whose rows fall into the groups
    ''' separated by the dashed comments. The first group is ID and the four ayuda columns, the
    ''' second is CVE_BLOQ with TAB_BLOQ, and the third is NUM_DOC with tiposec, enc_det, campo and
    ''' dato.
    ''' </summary>
    Private Function getEstructura_book_dbIDRELACIONAL() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbIDRELACIONAL"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                ' The lower-case names here are stored in campo exactly as written, unlike the
                ' upper-case names used in most other builders.
                dr("campo") = "tab_ayuda"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "campo_ayuda"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "enc_detayuda"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)




                dr = .NewRow
                dr("campo") = "tipo_ayuda"
                ' nvarchar(1) holds a single character, so tipo_ayuda, and tiposec further down,
                ' can carry only a one-character code.
                dr("tipo") = "nvarchar(1)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)
                '-----------------
                dr = .NewRow
                dr("campo") = "CVE_BLOQ"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "TAB_BLOQ"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)
                '-----------------
                dr = .NewRow
                dr("campo") = "NUM_DOC"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "tiposec"
                dr("tipo") = "nvarchar(1)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "enc_det"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "campo"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "dato"
                ' dato here is numeric(18,0) and holds whole numbers only, whereas the DATO
                ' columns of dbMULTIPLE are 500-character text.
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


            End With
            Return dt

        Catch ex As Exception
            MessageBox.Show("getEstructura_book_dbIDRELACIONAL : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the eleven-column layout for dbFILEsUPLOADED. It holds a binary image column filedata
    ''' next to name, size, date and content-type columns, followed by CVE_BLOQ, ENC_DET, USUARIO,
    ''' tiposec and campo.
    ''' </summary>
    Private Function getEstructura_book_dbFILEsUPLOADED() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbFILEsUPLOADED"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "filename"
                dr("tipo") = "nvarchar(255)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "silesize"
                ' real is a 4-byte floating type with about seven significant digits, so a size
                ' such as 123456789 is stored as 123456792.
                dr("tipo") = "real"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "filedata"
                ' image is the legacy SQL Server type for large binary content, and like text it
                ' takes no length in the type string.
                dr("tipo") = "image"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "uploaddate"
                ' datetime keeps time to roughly 3-millisecond precision, so stored times are
                ' rounded to steps of .000, .003 or .007 seconds.
                dr("tipo") = "datetime"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "contenttype"
                ' contenttype allows 30 Unicode characters, so longer values do not fit this
                ' column.
                dr("tipo") = "nvarchar(30)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                '-----------------
                dr = .NewRow
                dr("campo") = "CVE_BLOQ"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "ENC_DET"
                ' ENC_DET is int here but numeric(18,0) as enc_det in dbIDRELACIONAL, so the two
                ' columns accept different ranges.
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "USUARIO"
                ' USUARIO allows 50 characters here, while the USUARIO column of dbTAB_EST allows
                ' only 20.
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "tiposec"
                dr("tipo") = "nvarchar(1)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "campo"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            Return dt

        Catch ex As Exception
            MessageBox.Show("getEstructura_book_dbFILEsUPLOADED : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds dbCAT_OBJ with sixteen columns: the identity ID and FIELD01 through FIELD15, all
    ''' nvarchar(100). FIELD12 is added right after ID and before FIELD01, so its position in the
    ''' returned rows does not follow its number.
    ''' </summary>
    Private Function getEstructura_book_dbCAT_OBJ() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbCAT_OBJ"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "FIELD12"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                ' Apart from the identity keys, FIELD12 is the only column in this file with null
                ' set to False.
                dr("null") = False
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD01"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD02"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD03"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD04"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD05"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD06"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD07"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD08"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD09"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "FIELD10"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD11"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD13"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD14"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "FIELD15"
                dr("tipo") = "nvarchar(100)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            ' Returns the sixteen rows in the order they were added, with FIELD12 second.
            Return dt

        Catch ex As Exception
            MessageBox.Show("getEstructura_book_dbCAT_OBJ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds dbNOTAS_CAMPO: the identity ID, CVE_BLOQ and NUM_DOC, then campo, a one-character
    ''' tipo_sec, an int renglon and a nota of up to 500 characters. Unlike NOTA in dbNOTAS, which
    ''' uses text, notes here are capped at 500 characters.
    ''' </summary>
    Private Function getEstructura_book_dbNOTAS_CAMPO() As DataTable

        Try

            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbNOTAS_CAMPO"
            Dim dr As DataRow
            With dt

                dr = .NewRow
                dr("campo") = "ID"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = False
                dr("IDENTITY") = True
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "CVE_BLOQ"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "NUM_DOC"
                dr("tipo") = "numeric(18,0)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "campo"
                dr("tipo") = "nvarchar(50)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                ' This column is spelled tipo_sec, with an underscore, while dbIDRELACIONAL and
                ' dbFILEsUPLOADED use tiposec. Names are taken as written, so code shared across
                ' these tables must use each table's spelling.
                dr("campo") = "tipo_sec"
                dr("tipo") = "nvarchar(1)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

                dr = .NewRow
                dr("campo") = "renglon"
                dr("tipo") = "int"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)


                dr = .NewRow
                dr("campo") = "nota"
                dr("tipo") = "nvarchar(500)"
                dr("default") = ""
                dr("null") = True
                dr("IDENTITY") = False
                .Rows.Add(dr)

            End With
            Return dt

        Catch ex As Exception
            ' As in the other builders, the message names the table and the caller receives
            ' Nothing.
            MessageBox.Show("getEstructura_book_dbNOTAS_CAMPO : " & ex.Message)
        End Try

    End Function

#End Region

End Class
