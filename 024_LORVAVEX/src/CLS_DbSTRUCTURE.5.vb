' Builds in-memory column descriptions for four database tables, each returned as a DataTable with
' one row per column: the column name in campo, a SQL type string in tipo, a default text, a
' nullable flag and an identity flag. Every builder starts from a schema-only copy of the shared
' dtESTRUCTURA table, so that table must already exist with those five columns before any builder
' runs. Rows are appended in a fixed order. On any exception a builder shows a message box and
' returns Nothing rather than a partial table. The three dbDOC builders repeat a common core of
' columns and an identical tail block, each with a few columns of its own.
Imports LORVAVEX.StartModule
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

Partial Public Class CLS_DbSTRUCTURE

    ''' <summary>
    ''' Describes dbCONF_VARIABLESX in nine rows. Only ID is non-nullable, and it is also the
    ''' identity column; every other column accepts nulls.
    ''' </summary>
    Private Function getEstructura_book_dbCONF_VARIABLESX() As DataTable
        Dim dTB As DataTable
        Try
            ' Clone copies dtESTRUCTURA's columns and constraints but none of its rows, so each
            ' call starts empty. Rows added here never reach the shared template or tables
            ' returned by earlier calls. If dtESTRUCTURA is Nothing, the resulting
            ' NullReferenceException is caught by the Catch below.
            dTB = dtESTRUCTURA.Clone
            ' The column rows never repeat the table name, so this TableName is the only link
            ' between the returned rows and dbCONF_VARIABLESX.
            dTB.TableName = "dbCONF_VARIABLESX"
            '31/10/2014 
            Dim RW As DataRow
            With dTB
                ' Every row line follows one pattern: NewRow gives a fresh detached row with the
                ' clone's columns, the five fields are set, and Rows.Add attaches it. Reassigning
                ' the same variable each time is harmless because each NewRow returns a new row.
                ' Indexing by a name the template lacks throws ArgumentException, which the Catch
                ' reports. Nothing here checks for a repeated campo value.
                RW = .NewRow : RW("campo") = "ID" : RW("tipo") = "int" : RW("default") = "" : RW("null") = False : RW("IDENTITY") = True : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "VARIABLE" : RW("tipo") = "nvarchar(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "DESCRIPCION" : RW("tipo") = "nvarchar(60)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "TIPO_DATO" : RW("tipo") = "nvarchar(20)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "TABLADATO" : RW("tipo") = "nvarchar(20)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "CAMPO" : RW("tipo") = "nvarchar(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "COMPARATIVO" : RW("tipo") = "nvarchar(30)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                ' DEFVALUE here is nvarchar(1000) with the same blank default as its neighbours.
                ' The dbDOC descriptions below declare a DEFVALUE of nvarchar(50) with a quoted
                ' default instead.
                RW = .NewRow : RW("campo") = "DEFVALUE" : RW("tipo") = "nvarchar(1000)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                ' ID_CONF is an int like ID, but it is nullable and not an identity. Nothing in
                ' this description marks it as a key or a reference.
                RW = .NewRow : RW("campo") = "ID_CONF" : RW("tipo") = "int" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
            End With
            ' Reached only after all nine rows were added, so this path never hands back a partly
            ' filled table.
            Return dTB
        Catch ex As Exception
            ' After the user closes the modal box, the function falls off its end and returns
            ' Nothing, so a caller has to test for Nothing. The message prefix leaves out book_
            ' from the method name, so search for this exact text when tracing a reported message
            ' back here.
            MessageBox.Show("getEstructura_dbCONF_VARIABLESX : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbDOC_CVE02 in 31 rows. ID_CVE02 is the identity column and CVE_DOC is the only
    ''' other non-nullable column; all the rest accept nulls.
    ''' </summary>
    Private Function getEstructura_book_dbDOC_CVE02() As DataTable
        Dim dTB As DataTable
        Try
            ' Same schema-only copy as in the other builders, so each call returns its own
            ' independent table.
            dTB = dtESTRUCTURA.Clone
            dTB.TableName = "dbDOC_CVE02"
            '17/08/2017 ------------------------------------------------
            Dim RW As DataRow
            With dTB
                ' tipo holds only the SQL type text, numeric(18,0). The fact that values are
                ' generated is carried by the IDENTITY flag alone, so a reader of the rows needs
                ' both fields.
                RW = .NewRow : RW("campo") = "ID_CVE02" : RW("tipo") = "numeric(18,0)" : RW("default") = "" : RW("null") = False : RW("IDENTITY") = True : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "CVE_DOC" : RW("tipo") = "numeric(18,0)" : RW("default") = "" : RW("null") = False : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "CLAVE" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "C_CLAVE" : RW("tipo") = "numeric(18,0)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "O_CLAVE" : RW("tipo") = "char(1)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "COORD_X" : RW("tipo") = "smallint" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "COORD_Y" : RW("tipo") = "smallint" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                ' TIPO_SEC is int in this table but char(1) in dbDOC_GRL01 and dbDOC_NUM03. Code
                ' that handles this column the same way across the three tables will therefore
                ' meet different types.
                RW = .NewRow : RW("campo") = "TIPO_SEC" : RW("tipo") = "int" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "IDX_TAB" : RW("tipo") = "smallint" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "WIDTH" : RW("tipo") = "smallint" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "NOM_COL" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "CMP_PADRE" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "CMP_FILTRO" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "PLANTILLA" : RW("tipo") = "numeric(18,0)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "CMP_BINDING" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "LLAVE" : RW("tipo") = "char(2)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "TAB_BNG" : RW("tipo") = "numeric(18,0)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                ' PASSWORD, TABPASSWORD and WEBSERVICE appear only in this description among the
                ' three dbDOC builders.
                RW = .NewRow : RW("campo") = "PASSWORD" : RW("tipo") = "char(2)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "OCULTO" : RW("tipo") = "char(2)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "TABPASSWORD" : RW("tipo") = "numeric(18,0)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "WEBSERVICE" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "UNICO" : RW("tipo") = "char(1)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "SOLOLECTURA" : RW("tipo") = "char(2)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                '01/08/2020
                RW = .NewRow : RW("campo") = "CMPBASE" : RW("tipo") = "char(1)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                ' Together with CMPBASE just above, this row opens the tail block. The block has
                ' the same names, types and flags in all three dbDOC descriptions, except that
                ' dbDOC_NUM03 inserts LINKVISTA before DEFVALUE.
                RW = .NewRow : RW("campo") = "REL_DEF" : RW("tipo") = "char(1)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                'DEFINICION
                RW = .NewRow : RW("campo") = "NOMBRE" : RW("tipo") = "char(50)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                ' The DEFINICION rows, NOMBRE through FUNCIONAUTOMATICA, are written out
                ' separately in each dbDOC builder. A change made here is not carried to the other
                ' two builders.
                RW = .NewRow : RW("campo") = "DOCUMENTACION" : RW("tipo") = "nvarchar(200)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "VALIDACIONESP" : RW("tipo") = "nvarchar(100)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "FUNCIONESP" : RW("tipo") = "nvarchar(100)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                RW = .NewRow : RW("campo") = "FUNCIONAUTOMATICA" : RW("tipo") = "nvarchar(2)" : RW("default") = "" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
                '29/06/2022
                RW = .NewRow : RW("campo") = "DEFVALUE" : RW("tipo") = "nvarchar(50)" : RW("default") = "''" : RW("null") = True : RW("IDENTITY") = False : .Rows.Add(RW)
            End With
            ' Returns 31 rows: 23 core rows, CMPBASE and REL_DEF, five DEFINICION rows and
            ' DEFVALUE, giving 23 + 2 + 5 + 1 = 31. DEFVALUE is the only row here whose default is
            ' the two-character text of two single quotes.
            Return dTB
        Catch ex As Exception
            ' Same failure path as the other builders: the modal message blocks until it is
            ' closed, and then Nothing is returned.
            MessageBox.Show("getEstructura_dbDOC_CVE02 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Describes dbDOC_GRL01 in 31 rows, with ID_DATO01 as the identity column and CVE_DOC as the
    ''' only other non-nullable column.
    ''' </summary>
    Private Function getEstructura_book_dbDOC_GRL01() As DataTable
        Dim dTB As DataTable
        Try
            ' Independent schema-only copy of the template; the rows below fill only this copy.
            dTB = dtESTRUCTURA.Clone
            dTB.TableName = "dbDOC_GRL01"
            '17/08/2017 ------------------------------------------------
            Dim R As DataRow
            With dTB
                ' Same row pattern as above, with R as the reused row variable. The count is 20
                ' core rows, then UNICO, MULTIPLE and SOLOLECTURA, two rows after the 01/08/2020
                ' marker, five DEFINICION rows and DEFVALUE: 20 + 3 + 2 + 5 + 1 = 31.
                R = .NewRow : R("campo") = "ID_DATO01" : R("tipo") = "numeric(18,0)" : R("default") = "" : R("null") = False : R("IDENTITY") = True : .Rows.Add(R)
                R = .NewRow : R("campo") = "CVE_DOC" : R("tipo") = "numeric(18,0)" : R("default") = "" : R("null") = False : R("IDENTITY") = False : .Rows.Add(R)
                ' DATO_GEN is stored as text, char(50), and the flags below it follow the same
                ' nullable, non-identity pattern as every later row.
                R = .NewRow : R("campo") = "DATO_GEN" : R("tipo") = "char(50)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                ' F_OBS appears only in this description among the three dbDOC builders.
                R = .NewRow : R("campo") = "F_OBS" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "C_DATO" : R("tipo") = "numeric(18,0)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "O_DATO" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "COORD_X" : R("tipo") = "smallint" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "COORD_Y" : R("tipo") = "smallint" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                ' TIPO_SEC is char(1) here, matching dbDOC_NUM03 but not the int used in
                ' dbDOC_CVE02.
                R = .NewRow : R("campo") = "TIPO_SEC" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                ' LONGITUD is a column only this description has; dbDOC_CVE02 and dbDOC_NUM03 go
                ' straight from TIPO_SEC to IDX_TAB.
                R = .NewRow : R("campo") = "LONGITUD" : R("tipo") = "smallint" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "IDX_TAB" : R("tipo") = "smallint" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "WIDTH" : R("tipo") = "smallint" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "NOM_COL" : R("tipo") = "char(50)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "CMP_PADRE" : R("tipo") = "char(50)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "CMP_FILTRO" : R("tipo") = "char(50)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "PLANTILLA" : R("tipo") = "numeric(18,0)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "CMP_BINDING" : R("tipo") = "char(50)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "LLAVE" : R("tipo") = "char(2)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "TAB_BNG" : R("tipo") = "numeric(18,0)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "OCULTO" : R("tipo") = "char(2)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)

                R = .NewRow : R("campo") = "UNICO" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                ' MULTIPLE exists only here. It sits between UNICO and SOLOLECTURA, which the
                ' other dbDOC builders place next to different neighbours.
                R = .NewRow : R("campo") = "MULTIPLE" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "SOLOLECTURA" : R("tipo") = "char(2)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                '01/08/2020
                R = .NewRow : R("campo") = "CMPBASE" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "REL_DEF" : R("tipo") = "char(1)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                'DEFINICION
                R = .NewRow : R("campo") = "NOMBRE" : R("tipo") = "char(50)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                ' DOCUMENTACION is nvarchar, where most text columns in the core block are char.
                ' The whole DEFINICION block uses nvarchar after NOMBRE.
                R = .NewRow : R("campo") = "DOCUMENTACION" : R("tipo") = "nvarchar(200)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "VALIDACIONESP" : R("tipo") = "nvarchar(100)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "FUNCIONESP" : R("tipo") = "nvarchar(100)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                R = .NewRow : R("campo") = "FUNCIONAUTOMATICA" : R("tipo") = "nvarchar(2)" : R("default") = "" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)
                '29/06/2022
                R = .NewRow : R("campo") = "DEFVALUE" : R("tipo") = "nvarchar(50)" : R("default") = "''" : R("null") = True : R("IDENTITY") = False : .Rows.Add(R)

            End With
            ' Reached only when every row was added without error, so a non-Nothing result always
            ' holds all 31 rows.
            Return dTB
        Catch ex As Exception
            ' On failure, this shows the prefixed message and returns Nothing.
            MessageBox.Show("getEstructura_dbDOC_GRL01 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Describes dbDOC_NUM03 in 32 rows: the shared core plus VALIDA, FORMULA, LETRA and
    ''' ORDENCALCULO, then the shared tail with LINKVISTA inserted before DEFVALUE.
    ''' </summary>
    Private Function getEstructura_book_dbDOC_NUM03() As DataTable
        Dim dTB As DataTable
        Try
            ' Schema-only copy again, so this table shares no rows with those built by the other
            ' builders.
            dTB = dtESTRUCTURA.Clone
            dTB.TableName = "dbDOC_NUM03"
            '17/08/2017 ------------------------------------------------
            Dim A As DataRow
            With dTB
                ' ID_NUM is the identity column, and CVE_DOC on the next row is the only other
                ' column with null set to False. The row variable is named A here, with the same
                ' NewRow, set, Rows.Add pattern.
                A = .NewRow : A("campo") = "ID_NUM" : A("tipo") = "numeric(18,0)" : A("default") = "" : A("null") = False : A("IDENTITY") = True : .Rows.Add(A)
                A = .NewRow : A("campo") = "CVE_DOC" : A("tipo") = "numeric(18,0)" : A("default") = "" : A("null") = False : A("IDENTITY") = False : .Rows.Add(A)
                ' DATO_NUM is declared as char(50) text, not as a numeric type, in the same slot
                ' where dbDOC_GRL01 has DATO_GEN.
                A = .NewRow : A("campo") = "DATO_NUM" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "O_NUM" : A("tipo") = "char(1)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "C_NUM" : A("tipo") = "numeric(18,0)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "COORD_X" : A("tipo") = "smallint" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "COORD_Y" : A("tipo") = "smallint" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "TIPO_SEC" : A("tipo") = "char(1)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "IDX_TAB" : A("tipo") = "smallint" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "WIDTH" : A("tipo") = "smallint" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "NOM_COL" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                ' VALIDA appears only in this description, placed between NOM_COL and CMP_PADRE.
                A = .NewRow : A("campo") = "VALIDA" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "CMP_PADRE" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "CMP_FILTRO" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "PLANTILLA" : A("tipo") = "numeric(18,0)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "CMP_BINDING" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "LLAVE" : A("tipo") = "char(2)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "TAB_BNG" : A("tipo") = "numeric(18,0)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "OCULTO" : A("tipo") = "char(2)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                ' FORMULA is char(100), the widest char column in these builders. FORMULA and
                ' LETRA appear only in this description.
                A = .NewRow : A("campo") = "FORMULA" : A("tipo") = "char(100)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "LETRA" : A("tipo") = "char(1)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                '20/09/2018
                A = .NewRow : A("campo") = "ORDENCALCULO" : A("tipo") = "numeric(18,0)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                ' SOLOLECTURA follows ORDENCALCULO, which was added under the 20/09/2018 marker
                ' and exists only in this table.
                A = .NewRow : A("campo") = "SOLOLECTURA" : A("tipo") = "char(2)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                '01/08/2020
                A = .NewRow : A("campo") = "CMPBASE" : A("tipo") = "char(1)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                ' REL_DEF closes the two-row block that starts with CMPBASE, which is identical
                ' across the three dbDOC descriptions.
                A = .NewRow : A("campo") = "REL_DEF" : A("tipo") = "char(1)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                'DEFINICION
                A = .NewRow : A("campo") = "NOMBRE" : A("tipo") = "char(50)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                ' The DEFINICION rows match those in dbDOC_CVE02 and dbDOC_GRL01 field for field.
                A = .NewRow : A("campo") = "DOCUMENTACION" : A("tipo") = "nvarchar(200)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "VALIDACIONESP" : A("tipo") = "nvarchar(100)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "FUNCIONESP" : A("tipo") = "nvarchar(100)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                A = .NewRow : A("campo") = "FUNCIONAUTOMATICA" : A("tipo") = "nvarchar(2)" : A("default") = "" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                ' LINKVISTA is the only row in this file whose default text is 0. It makes this
                ' description's tail one row longer: 25 rows through REL_DEF, plus 5 DEFINICION
                ' rows, LINKVISTA and DEFVALUE, gives 32.
                A = .NewRow : A("campo") = "LINKVISTA" : A("tipo") = "int" : A("default") = "0" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
                '29/06/2022
                A = .NewRow : A("campo") = "DEFVALUE" : A("tipo") = "nvarchar(50)" : A("default") = "''" : A("null") = True : A("IDENTITY") = False : .Rows.Add(A)
            End With
            ' Returns the full 32-row description only when no exception occurred.
            Return dTB
        Catch ex As Exception
            ' Same failure path as the other builders: the modal message is shown and the function
            ' returns Nothing to its caller.
            MessageBox.Show("getEstructura_dbDOC_NUM03 : " & ex.Message)
        End Try
    End Function

End Class
