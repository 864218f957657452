' Builds in-memory descriptions of database tables, one DataTable per table, where each row gives
' a column's name in "campo", its SQL type text in "tipo", and its "default", "null" and
' "IDENTITY" settings. Every function follows the same path: clone the column layout of the shared
' dtESTRUCTURA table, give the clone the table's name, add one row per column in a fixed order,
' and return it. dtESTRUCTURA has to hold those five columns before any of these functions runs,
' since each one reads it. Any exception inside a function's Try is shown in a message box
' labelled for that function, and the function then returns Nothing instead of a partial layout.
Partial Public Class CLS_DbSTRUCTURE

    ''' <summary>
    ''' Layout of dbNIVMEN00, one row per column. "null" True allows NULL, and IDENTITY True marks
    ''' the single auto-numbered column.
    ''' </summary>
    Private Function getEstructura_estuder_dbNIVMEN00() As DataTable
        ' The Try also wraps the Clone call, so a dtESTRUCTURA that is Nothing ends in the same
        ' message-and-Nothing path as a failure while adding rows.
        Try
            ' Clone copies only the columns, not the rows, so each call starts with an empty
            ' layout. Changes to the returned table never reach dtESTRUCTURA.
            Dim dt As DataTable = dtESTRUCTURA.Clone
            ' The clone keeps the template's name unless it is set here. This name is what ties
            ' the layout to its table.
            dt.TableName = "dbNIVMEN00"
            ' Inside the With block, .NewRow builds a row with the cloned columns, but the row
            ' only becomes part of the table when .Rows.Add runs, so a row that is created and
            ' never added leaves no trace.
            With dt
                ' One variable serves every column. Each .NewRow replaces the reference, while the
                ' row already handed to .Rows.Add stays in the table, so the order of these lines
                ' is the order of rows in the result.
                Dim nRow As DataRow
                ' numeric(18,0) holds whole numbers of up to 18 digits, so the largest ID is
                ' 999,999,999,999,999,999.
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                ' IDPADRE00 uses the same numeric(18,0) type as ID, so any ID value fits in it.
                nRow = .NewRow : nRow("campo") = "IDPADRE00" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' nvarchar(10) caps claves00 at 10 characters, so an 11-character value does not
                ' fit the column as declared.
                nRow = .NewRow : nRow("campo") = "claves00" : nRow("tipo") = "nvarchar(10)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' opcion00 holds up to 20 characters and descri00 up to 50, and both are optional.
                nRow = .NewRow : nRow("campo") = "opcion00" : nRow("tipo") = "nvarchar(20)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "descri00" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' Apart from ID, activa00 is the only column here declared NOT NULL, so every
                ' insert into dbNIVMEN00 has to give it a value.
                nRow = .NewRow : nRow("campo") = "activa00" : nRow("tipo") = "bit" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' sistem00 and permit00 are int, so each takes whole numbers from -2,147,483,648
                ' to 2,147,483,647, a far smaller range than the numeric(18,0) ID.
                nRow = .NewRow : nRow("campo") = "sistem00" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "permit00" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' acceso00 is a nullable bit, so it can be 1, 0 or NULL, while activa00, being NOT
                ' NULL, is always 1 or 0.
                nRow = .NewRow : nRow("campo") = "acceso00" : nRow("tipo") = "bit" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Reached only after all nine rows, ID through acceso00, are in the table.
            Return dt
        Catch ex As Exception
            ' After the message the function runs off its end and returns Nothing, and any rows
            ' already added are lost. Callers get either the complete layout or Nothing, and have
            ' to check for Nothing.
            MessageBox.Show("getEstructura_dbNIVMEN00 : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the dbNIVMEN00 layout, for dbPERMITMENU with four rows: the identity ID,
    ''' INICPW, ID_ITEM and permiso.
    ''' </summary>
    Private Function getEstructura_estuder_dbPERMITMENU() As DataTable
        Try
            ' The template is cloned afresh on each call, so two calls return two separate tables
            ' that can be changed independently of each other.
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbPERMITMENU"
            With dt
                Dim nRow As DataRow
                ' In dbPERMITMENU every column except ID allows NULL, so an insert needs no value
                ' for any of them.
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                ' INICPW accepts at most 10 characters.
                nRow = .NewRow : nRow("campo") = "INICPW" : nRow("tipo") = "nvarchar(10)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' ID_ITEM has the numeric(18,0) type used by most ID columns here, so a whole
                ' number of up to 18 digits fits without conversion.
                nRow = .NewRow : nRow("campo") = "ID_ITEM" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' permiso is a nullable bit, so it has three possible states: 1, 0 and NULL.
                nRow = .NewRow : nRow("campo") = "permiso" : nRow("tipo") = "bit" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' The returned table holds exactly four rows.
            Return dt
        Catch ex As Exception
            ' MessageBox.Show is modal, so the function does not return to its caller until the
            ' user closes the message.
            MessageBox.Show("getEstructura_estuder_dbPERMITMENU : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the nine-row JOInTIPOS layout, whose columns are all either int or nvarchar.
    ''' </summary>
    Private Function getEstructura_estuder_JOInTIPOS() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "JOInTIPOS"
            With dt
                Dim nRow As DataRow
                ' Unlike the other layouts, ID here is int, which tops out at 2,147,483,647.
                ' IDPADRE01 is int as well, so every ID value fits in it.
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "IDPADRE01" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' tipo01 is a nullable int, so a row may leave it NULL.
                nRow = .NewRow : nRow("campo") = "tipo01" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' archivo01, ruta02 and icon02 each allow up to 80 characters.
                nRow = .NewRow : nRow("campo") = "archivo01" : nRow("tipo") = "nvarchar(80)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' descct01 takes up to 30 characters and desclg01 up to 200.
                nRow = .NewRow : nRow("campo") = "descct01" : nRow("tipo") = "nvarchar(30)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "desclg01" : nRow("tipo") = "nvarchar(200)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' param01 holds at most 50 characters.
                nRow = .NewRow : nRow("campo") = "param01" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "ruta02" : nRow("tipo") = "nvarchar(80)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "icon02" : nRow("tipo") = "nvarchar(80)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Returned with nine rows, ID first and icon02 last.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_estuder_JOInTIPOS : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the ten-row dbCONF_ACCESODIREC layout, with ID as the identity and every other column
    ''' nullable.
    ''' </summary>
    Private Function getEstructura_estuder_dbCONF_ACCESODIREC() As DataTable
        Try
            ' Cloning reads dtESTRUCTURA without changing it, so these functions can be called in
            ' any order and as often as needed.
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbCONF_ACCESODIREC"
            With dt
                Dim nRow As DataRow
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "nombre" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' descripcion and archivo both allow 200 characters, the widest text columns in
                ' this layout.
                nRow = .NewRow : nRow("campo") = "descripcion" : nRow("tipo") = "nvarchar(200)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "archivo" : nRow("tipo") = "nvarchar(200)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' filename takes at most 50 characters and parametros, on the next line, at most
                ' 100.
                nRow = .NewRow : nRow("campo") = "filename" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "parametros" : nRow("tipo") = "nvarchar(100)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' IDFILE is int, not numeric(18,0) like ID, so it accepts only values from
                ' -2,147,483,648 to 2,147,483,647.
                nRow = .NewRow : nRow("campo") = "IDFILE" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' coordx and coordy are separate nullable int columns, so a row can have neither,
                ' one or both set.
                nRow = .NewRow : nRow("campo") = "coordx" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "coordy" : nRow("tipo") = "int" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' USUARIO holds at most 50 characters.
                nRow = .NewRow : nRow("campo") = "USUARIO" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Returned with ten rows.
            Return dt
        Catch ex As Exception
            ' The message begins with the function's own name, which shows which layout failed.
            MessageBox.Show("getEstructura_estuder_dbCONF_ACCESODIREC : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the 36-row FALLAS__ layout, the largest here, and one of only two layouts, with
    ''' FOLFAL__, in which no row has IDENTITY set True.
    ''' </summary>
    Private Function getEstructura_abcp_FALLAS__() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "FALLAS__"
            With dt
                Dim nRow As DataRow
                ' ID is NOT NULL but not an identity, so the database will not number FALLAS__
                ' rows. Every insert has to supply ID itself.
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' float is approximate. Whole numbers stay exact only up to 2^53
                ' (9,007,199,254,740,992), and larger values stored here would be rounded.
                nRow = .NewRow : nRow("campo") = "FOLIO___" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' CVESIS__, SISREA__, STATUS__ and CVEPUE__ share the float type of FOLIO___, so
                ' the same 2^53 limit on exact whole numbers applies to each of them.
                nRow = .NewRow : nRow("campo") = "CVESIS__" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' NOMSIS__, NOMREA__, NOMBRE__ and NOMRES__ are all nvarchar(30).
                nRow = .NewRow : nRow("campo") = "NOMSIS__" : nRow("tipo") = "nvarchar(30)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "SISREA__" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "NOMREA__" : nRow("tipo") = "nvarchar(30)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' INICIA__ and INIRES__ take at most four characters each.
                nRow = .NewRow : nRow("campo") = "INICIA__" : nRow("tipo") = "nvarchar(4)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "NOMBRE__" : nRow("tipo") = "nvarchar(30)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' TIPEVE__, STAREM__ and TIPRES__ are nvarchar(1), so each holds a single
                ' character or NULL.
                nRow = .NewRow : nRow("campo") = "TIPEVE__" : nRow("tipo") = "nvarchar(1)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' nvarchar lengths count characters at two bytes each, so each of these
                ' 250-character columns can take up to 500 bytes.
                nRow = .NewRow : nRow("campo") = "DESCR1__" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "DESCR2__" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "DESCR3__" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "DESCR4__" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "DESCR5__" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' smalldatetime keeps only minutes, so seconds are rounded, and its range is
                ' narrower than datetime. The nvarchar(8) column after it is plain text, and the
                ' database does not check its content.
                nRow = .NewRow : nRow("campo") = "FECHA___" : nRow("tipo") = "smalldatetime" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' Each of the five smalldatetime rows in this layout is immediately followed by an
                ' nvarchar(8) row: FECHA___ and HORA____, FHARES__ and HRARES__, FHALEC__ and
                ' HRALEC__, FHATRX__ and HRATRX__, FHARXX__ and HRARXX__. The text column accepts
                ' at most eight characters.
                nRow = .NewRow : nRow("campo") = "HORA____" : nRow("tipo") = "nvarchar(8)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "STATUS__" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "INIRES__" : nRow("tipo") = "nvarchar(4)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "NOMRES__" : nRow("tipo") = "nvarchar(30)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' Like FECHA___, FHARES__ keeps minutes only: a time of 10:15:40 is stored as
                ' 10:16, while 10:15:20 becomes 10:15.
                nRow = .NewRow : nRow("campo") = "FHARES__" : nRow("tipo") = "smalldatetime" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "HRARES__" : nRow("tipo") = "nvarchar(8)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' The five RESP columns match the five DESCR columns in type and length, each
                ' nvarchar(250).
                nRow = .NewRow : nRow("campo") = "RESP1___" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "RESP2___" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "RESP3___" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "RESP4___" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "RESP5___" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "FHALEC__" : nRow("tipo") = "smalldatetime" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "HRALEC__" : nRow("tipo") = "nvarchar(8)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' CLIENT__ takes at most eight characters.
                nRow = .NewRow : nRow("campo") = "CLIENT__" : nRow("tipo") = "nvarchar(8)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "STAREM__" : nRow("tipo") = "nvarchar(1)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "FHATRX__" : nRow("tipo") = "smalldatetime" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "HRATRX__" : nRow("tipo") = "nvarchar(8)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "TIPRES__" : nRow("tipo") = "nvarchar(1)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "FHARXX__" : nRow("tipo") = "smalldatetime" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "HRARXX__" : nRow("tipo") = "nvarchar(8)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "CVEPUE__" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Returned with 36 rows, ID first and CVEPUE__ last.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_FALLAS__ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the three-row FOLFAL__ layout: the required ID and two nullable float columns.
    ''' </summary>
    Private Function getEstructura_abcp_FOLFAL__() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "FOLFAL__"
            With dt
                Dim nRow As DataRow
                ' Same rule as FALLAS__: ID is required and is not auto-numbered, so inserts into
                ' FOLFAL__ must provide it.
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' NUMFOL__ and NUMFO2__ are float like FOLIO___ in FALLAS__, so values move
                ' between them without a type change.
                nRow = .NewRow : nRow("campo") = "NUMFOL__" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "NUMFO2__" : nRow("tipo") = "float" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Returned with three rows.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_FOLFAL__ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the eleven-row dbAGENDA layout, which writes its 18-digit types as decimal(18,0).
    ''' </summary>
    Private Function getEstructura_abcp_dbAGENDA() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbAGENDA"
            With dt
                Dim nRow As DataRow
                ' decimal(18,0) behaves the same as numeric(18,0) in SQL Server, but the type text
                ' differs from every other layout here. Anything that compares "tipo" as a string
                ' will see a different value.
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "decimal(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                ' NOMBRE takes at most 50 characters.
                nRow = .NewRow : nRow("campo") = "NOMBRE" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' DIRECCION takes up to 100 characters and CIUDAD up to 50.
                nRow = .NewRow : nRow("campo") = "DIRECCION" : nRow("tipo") = "nvarchar(100)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "CIUDAD" : nRow("tipo") = "nvarchar(50)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' TELEFONO and CELULAR allow 15 characters each, FAX 20.
                nRow = .NewRow : nRow("campo") = "TELEFONO" : nRow("tipo") = "nvarchar(15)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "FAX" : nRow("tipo") = "nvarchar(20)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "CELULAR" : nRow("tipo") = "nvarchar(15)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' COMENTARIO allows up to 250 characters.
                nRow = .NewRow : nRow("campo") = "COMENTARIO" : nRow("tipo") = "nvarchar(250)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' USRREG has the same decimal(18,0) type as ID, so any ID value fits in it.
                nRow = .NewRow : nRow("campo") = "USRREG" : nRow("tipo") = "decimal(18,0)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' FHAREG is datetime, not smalldatetime as in FALLAS__, so it keeps seconds and
                ' fractions of a second.
                nRow = .NewRow : nRow("campo") = "FHAREG" : nRow("tipo") = "datetime" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' EMAIL takes up to 200 characters and is the last row added.
                nRow = .NewRow : nRow("campo") = "EMAIL" : nRow("tipo") = "nvarchar(200)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
            End With
            ' Returned with eleven rows.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbAGENDA : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the four-row dbCONSIS99 layout with an identity ID and three nullable text columns.
    ''' </summary>
    Private Function getEstructura_abcp_dbCONSIS99() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbCONSIS99"
            With dt
                Dim nRow As DataRow
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                ' CVESIS99 is text of up to 10 characters, not a numeric column.
                nRow = .NewRow : nRow("campo") = "CVESIS99" : nRow("tipo") = "nvarchar(10)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "DESSIS99" : nRow("tipo") = "nvarchar(100)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' DIRTRA99 allows 200 characters, twice the 100 of DESSIS99.
                nRow = .NewRow : nRow("campo") = "DIRTRA99" : nRow("tipo") = "nvarchar(200)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Returned with four rows.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbCONSIS99 : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the four-row dbHELP_HH layout with an identity ID and three nullable text columns.
    ''' </summary>
    Private Function getEstructura_abcp_dbHELP_HH() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbHELP_HH"
            With dt
                Dim nRow As DataRow
                nRow = .NewRow : nRow("campo") = "ID" : nRow("tipo") = "numeric(18,0)" : nRow("default") = "" : nRow("null") = False : nRow("IDENTITY") = True : .Rows.Add(nRow)
                ' FORMA and CONTROL are both capped at 25 characters.
                nRow = .NewRow : nRow("campo") = "FORMA" : nRow("tipo") = "nvarchar(25)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                nRow = .NewRow : nRow("campo") = "CONTROL" : nRow("tipo") = "nvarchar(25)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)
                ' DESCRIPCION takes at most 80 characters.
                nRow = .NewRow : nRow("campo") = "DESCRIPCION" : nRow("tipo") = "nvarchar(80)" : nRow("default") = "" : nRow("null") = True : nRow("IDENTITY") = False : .Rows.Add(nRow)

            End With
            ' Returned with four rows.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbHELP_HH : " + ex.Message)
        End Try
    End Function

End Class
