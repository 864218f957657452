' Checks SQL Server databases against table definitions held in DataTables and brings each one
' into line by creating missing tables or adding missing columns. Each VerificaEstructura method
' sets the connection string, then passes every definition table to UpdateStructura.
' UpdateStructura asks getExisteTabla whether the table exists, then calls CreateTable or the
' getModificaciones/AlterTable pair. Every step writes a progress row into the shared dtEVENTOS
' log, which callers read through Eventos, and calls Application.DoEvents so a bound view can
' repaint while the work runs on the UI thread.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Partial Public Class CLS_DbSTRUCTURE

    ''' <summary>
    ''' Definition template and current working table. Its columns are campo (column name), tipo
    ''' (SQL type text), default, null, IDENTITY and nuevo. Each VerificaEstructura method reassigns
    ''' it to the table being checked, and the builder functions Clone it, so they copy whatever
    ''' columns it holds at that moment.
    ''' </summary>
    Private dtESTRUCTURA As DataTable
    ''' <summary>
    ''' Reusable buffer with the template's columns. For each table, getModificaciones clears it and
    ''' refills it with only the columns the database lacks, then hands it to AlterTable.
    ''' </summary>
    Private dtALTERnew As DataTable
    ''' <summary>
    ''' Progress log. Every operation adds a row with estado "En curso..." and overwrites it with
    ''' "Correcto" only when the operation finishes without an exception.
    ''' </summary>
    Private dtEVENTOS As DataTable
    ''' <summary>
    ''' Target database for every SQL helper below. Each helper opens its own connection from this
    ''' value, so a VerificaEstructura method must set it before calling UpdateStructura.
    ''' </summary>
    Private CurrentConnectionString As String

    ''' <summary>
    ''' Returns the live log table rather than a snapshot, so a grid bound to it shows rows as they
    ''' are added.
    ''' </summary>
    ReadOnly Property Eventos() As DataTable
        Get
            Return dtEVENTOS
        End Get
    End Property

    ''' <summary>
    ''' Builds the empty definition template, the ALTER buffer and the event log. No database work
    ''' happens here.
    ''' </summary>
    Public Sub New()
        Dim dtCOL As DataColumn
        dtESTRUCTURA = New DataTable
        With dtESTRUCTURA
            dtCOL = New DataColumn
            dtCOL.ColumnName = "campo"
            dtCOL.DataType = GetType(String)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "tipo"
            dtCOL.DataType = GetType(String)
            .Columns.Add(dtCOL)

            dtCOL = New DataColumn
            dtCOL.ColumnName = "default"
            dtCOL.DataType = GetType(String)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "null"
            dtCOL.DataType = GetType(Boolean)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "IDENTITY"
            dtCOL.DataType = GetType(Boolean)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "nuevo"
            dtCOL.DataType = GetType(Boolean)
            ' Every definition row starts as new. getModificaciones sets this to False for each
            ' column it finds in the database, and only rows still True get an ALTER.
            dtCOL.DefaultValue = True
            .Columns.Add(dtCOL)
        End With

        ' Clone copies the column layout but no rows, so dtALTERnew accepts ImportRow from any
        ' definition table with the same columns.
        dtALTERnew = dtESTRUCTURA.Clone()

        dtEVENTOS = New DataTable
        With dtEVENTOS
            dtCOL = New DataColumn
            dtCOL.ColumnName = "ID"
            dtCOL.DataType = GetType(Integer)
            ' In the rows written below, estatus is 2 for a table check and 3 for a create or
            ' add-column step. New rows that don't set it get 1.
            dtCOL.DefaultValue = 0
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "sistema"
            dtCOL.DataType = GetType(String)
            dtCOL.DefaultValue = ""
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "accion"
            dtCOL.DataType = GetType(String)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "estado"
            dtCOL.DataType = GetType(String)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "mensaje"
            dtCOL.DataType = GetType(String)
            .Columns.Add(dtCOL)
            dtCOL = New DataColumn
            dtCOL.ColumnName = "estatus"
            dtCOL.DataType = GetType(Integer)
            dtCOL.DefaultValue = 1
            .Columns.Add(dtCOL)
            ' No DataType is set, so this column stays String, the DataColumn default.
            dtCOL = New DataColumn
            dtCOL.ColumnName = "icono"
            .Columns.Add(dtCOL)
        End With

        ' Blocks bound grids from adding blank rows. The code still adds rows through Rows.Add.
        dtEVENTOS.DefaultView.AllowNew = False
    End Sub

    ''' <summary>
    ''' Checks the database behind EstuderConnectionString against each table in the DataSet from
    ''' CLS_TableStruct, in DataSet order. A Nothing or empty DataSet does nothing. Afterwards
    ''' dtESTRUCTURA points at the last table processed.
    ''' </summary>
    Public Sub VerificaEstructuraEstuder()
        CurrentConnectionString = MOD_GLOBAL.gCONFIG.EstuderConnectionString
        Dim dsDATOSDIC As DataSet = CLS_TableStruct.getTableStruct()
        If dsDATOSDIC IsNot Nothing AndAlso dsDATOSDIC.Tables.Count > 0 Then
            For Each dt As DataTable In dsDATOSDIC.Tables
                dtESTRUCTURA = dt
                UpdateStructura(dtESTRUCTURA)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same flow as VerificaEstructuraEstuder, but it targets PassConnectionString and takes its
    ''' definitions from CLS_ABCPSTRUCT.
    ''' </summary>
    Public Sub VerificaEstructuraAbcp()
        CurrentConnectionString = MOD_GLOBAL.gCONFIG.PassConnectionString

        Dim dsDATOSDIC As DataSet = CLS_ABCPSTRUCT.getTableStruct()
        If dsDATOSDIC IsNot Nothing AndAlso dsDATOSDIC.Tables.Count > 0 Then
            For Each dt As DataTable In dsDATOSDIC.Tables
                dtESTRUCTURA = dt
                UpdateStructura(dtESTRUCTURA)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same flow against SystemConnectionString with definitions from CLS_EBOOKSTRUCT.
    ''' InitDatosLicencia runs afterwards, even when the DataSet was empty or Nothing.
    ''' </summary>
    Public Sub VerificaEstructuraBook()
        CurrentConnectionString = MOD_GLOBAL.gCONFIG.SystemConnectionString
        Dim dsDATOSDIC As DataSet = CLS_EBOOKSTRUCT.getTableStruct()
        If dsDATOSDIC IsNot Nothing AndAlso dsDATOSDIC.Tables.Count > 0 Then
            For Each dt As DataTable In dsDATOSDIC.Tables
                dtESTRUCTURA = dt
                UpdateStructura(dtESTRUCTURA)
            Next
        End If
        InitDatosLicencia()
    End Sub

    ''' <summary>
    ''' Uses the same SystemConnectionString as VerificaEstructuraBook, with a fixed list of builder
    ''' calls. Each call replaces dtESTRUCTURA and checks that table at once, so the tables are
    ''' processed strictly in this order.
    ''' </summary>
    Public Sub VerificaEstructuraEspirit()
        CurrentConnectionString = MOD_GLOBAL.gCONFIG.SystemConnectionString
        dtESTRUCTURA = getEstructura_espirit_dbPARAMS02()
        UpdateStructura(dtESTRUCTURA)

        'getEstructura_espirit_dbPERcDEDUC
        dtESTRUCTURA = getEstructura_espirit_dbPERcDEDUC()
        UpdateStructura(dtESTRUCTURA)

        'getEstructura_espirit_dbTRABEXTRA
        dtESTRUCTURA = getEstructura_espirit_dbTRABEXTRA()
        UpdateStructura(dtESTRUCTURA)

        'getEstructura_espirit_dbSUELDOS_NETOS
        dtESTRUCTURA = getEstructura_espirit_dbSUELDOS_NETOS()
        UpdateStructura(dtESTRUCTURA)

        'getEstructura_espirit_dbRECONFIG
        dtESTRUCTURA = getEstructura_espirit_dbRECONFIG()
        UpdateStructura(dtESTRUCTURA)

        'getEstructura_espirit_dbTRABHUELLAs
        dtESTRUCTURA = getEstructura_espirit_dbTRABHUELLAs()
        UpdateStructura(dtESTRUCTURA)

        '/dbo/dbTRAbACUM
        dtESTRUCTURA = getEstructura_espirit_dbTRAbACUM()
        UpdateStructura(dtESTRUCTURA)

    End Sub


    ''' <summary>
    ''' Handles one definition table: it logs a check row, then creates the table if it is missing,
    ''' or else adds any missing columns. An exception rethrown by getExisteTabla is caught here and
    ''' shown, which skips both create and alter and leaves the row at "En curso...".
    ''' </summary>
    Private Sub UpdateStructura(ByVal dt As DataTable)
        Try
            Dim dr As DataRow

            dr = dtEVENTOS.NewRow
            dr("sistema") = ""
            dr("accion") = String.Concat("Revisando estrucutra catálogo [", dt.TableName, "]")
            dr("estado") = "En curso..."
            dr("mensaje") = ""
            dr("estatus") = 2
            dtEVENTOS.Rows.Add(dr)
            ' Lets the UI thread repaint the bound log before the database round trips block it.
            Application.DoEvents()

            If getExisteTabla(dt) = False Then
                CreateTable(dt)
            Else
                getModificaciones(dt)
            End If

            ' CreateTable and getModificaciones show and swallow their own errors, so reaching
            ' this line only means no exception escaped them.
            dr("estado") = "Correcto"
            Application.DoEvents()

        Catch ex As Exception
            MessageBox.Show("UpdateStructura : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds and runs one CREATE TABLE batch from the definition rows. Only campo, tipo, IDENTITY
    ''' and null feed the SQL. For example, rows ID numeric(18,0) identity not null and nombre
    ''' nvarchar(50) null on dbCONFIG99 give "CREATE TABLE dbo.[dbCONFIG99] ([ID] numeric(18,0)
    ''' IDENTITY(1,1) NOT NULL,[nombre] nvarchar(50) NULL,CONSTRAINT [PK_dbCONFIG99] PRIMARY KEY
    ''' CLUSTERED ([ID] Asc) WITH (IGNORE_DUP_KEY = OFF) ON [PRIMARY]) ON [PRIMARY]".
    ''' </summary>
    Private Sub CreateTable(ByVal dt As DataTable)
        Dim createSTR, cpk, initQuery As String
        Dim result As Integer
        Dim conn As SqlConnection
        Dim objCmd As SqlCommand
        Dim newRow As DataRow

        initQuery = String.Empty

        Try
            cpk = ""
            createSTR = "CREATE TABLE dbo.[" & dt.TableName & "] ("
            For Each dr As DataRow In dt.Rows
                ' A row with a blank campo is not a column. Its initQuery text is collected and
                ' appended after the CREATE statement, so it runs in the same batch.
                If dr("campo").ToString.Trim <> String.Empty Then
                    createSTR = createSTR & "[" & dr("campo") & "]" & " "
                    createSTR = createSTR & dr("tipo") & " "
                    createSTR = createSTR & IIf(dr("IDENTITY"), "IDENTITY(1,1) ", "")
                    createSTR = createSTR & IIf(Not dr("null"), "NOT NULL", "NULL")

                    ' Each column ends with a comma. That comma separates the last column from the
                    ' constraint, or is trimmed when there is no constraint.
                    createSTR = createSTR & ","

                    ' The primary key goes on the identity column. If several rows are marked
                    ' IDENTITY, the last one decides the key.
                    If dr("IDENTITY") Then
                        cpk = "CONSTRAINT [PK_" & dt.TableName & "] PRIMARY KEY CLUSTERED ([" & dr("campo") & "] Asc) " & "WITH (IGNORE_DUP_KEY = OFF) ON [PRIMARY]"
                    End If
                Else
                    initQuery &= dr("initQuery").ToString.Trim()
                End If
            Next

            ' With a key, the trailing comma is kept in front of the constraint. Without one, Mid
            ' drops the final character, which is that trailing comma, before the bracket is
            ' closed.
            If cpk.Trim <> String.Empty Then
                createSTR = String.Concat(createSTR, cpk, ") ON [PRIMARY]")
            Else
                createSTR = String.Concat(Mid(createSTR, 1, Len(createSTR) - 1), ")")
            End If

            'Inicializar query de creación
            createSTR &= " " & initQuery

            ' Logs the creation step separately from the check row added by UpdateStructura.
            newRow = dtEVENTOS.NewRow
            newRow("sistema") = ""
            newRow("accion") = String.Concat("Creación de catálogo [", dt.TableName, "]")
            newRow("estado") = "En curso..."
            newRow("mensaje") = ""
            newRow("estatus") = 3
            dtEVENTOS.Rows.Add(newRow)
            Application.DoEvents()

            conn = New SqlConnection(CurrentConnectionString)
            conn.Open()

            objCmd = New SqlCommand
            With objCmd
                .Connection = conn
                .CommandType = CommandType.Text
                .CommandText = createSTR

                result = .ExecuteNonQuery
            End With

            ' Reached only when ExecuteNonQuery did not throw. On failure the row stays "En
            ' curso..." and a message box shows the error.
            newRow("estado") = "Correcto"
            Application.DoEvents()

        Catch ex As Exception
            MessageBox.Show("CLS_DbSTUDER.CreateTable : " & ex.Message)
        Finally
            ' conn and objCmd are still Nothing if the failure came before they were assigned,
            ' hence the checks before closing and disposing.
            If conn IsNot Nothing Then conn.Close()
            If objCmd IsNot Nothing Then objCmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Works out which defined columns are missing from the existing table. FillSchema on "select
    ''' *" reads column metadata only, without fetching rows. Each physical column marks its
    ''' matching definition row nuevo False, and the rows still nuevo with a non-blank campo go to
    ''' AlterTable. For example, if ID, nombre and imagen are defined and the table has ID and
    ''' nombre, only imagen is added.
    ''' </summary>
    Private Sub getModificaciones(ByVal dt As DataTable)
        Dim dtFIND, dtTABLE As DataTable
        Dim conn As SqlConnection
        Dim komando As SqlCommand
        Dim adaptador As SqlDataAdapter
        Dim dtCAMPO As DataColumn
        Dim fila As DataRow()
        Dim newRow As DataRow

        Try
            dtFIND = dt
            dtTABLE = New DataTable
            ' AlterTable takes the table name from the buffer, so the name must be copied across
            ' before the rows are.
            dtALTERnew.TableName = dt.TableName

            conn = New SqlConnection(CurrentConnectionString)
            conn.Open()

            ' Doubling "]" keeps a name that contains a bracket inside the bracket quoting.
            komando = New SqlCommand("select * from [" & dtFIND.TableName.Replace("]", "]]") & "]", conn)
            adaptador = New SqlDataAdapter(komando)
            'conoce todos los campos que existen físicamente, y se crea un schema de referencia
            adaptador.FillSchema(dtTABLE, SchemaType.Mapped)
            For Each dtCAMPO In dtTABLE.Columns
                fila = dtFIND.Select("campo='" & dtCAMPO.ColumnName & "'")
                ' This changes the caller's definition table itself. The False marks remain if the
                ' same DataTable is checked again.
                If fila.Length > 0 Then fila(0).Item("nuevo") = False
            Next
            ' Removes the previous table's missing columns, because the buffer is shared across
            ' calls.
            dtALTERnew.Clear()
            For Each newRow In dtFIND.Rows
                If newRow.Item("nuevo") AndAlso newRow.Item("campo").ToString.Trim <> String.Empty Then dtALTERnew.ImportRow(newRow)
            Next
            'aqui hace el alter correspondiente:
            AlterTable(dtALTERnew)
        Catch ex As Exception
            MessageBox.Show("getModificaciones : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If komando IsNot Nothing Then komando.Dispose()
            If adaptador IsNot Nothing Then adaptador.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs one ALTER TABLE ... add per row over a single connection, for example "ALTER table
    ''' [dbCONFIG99] add [imagen] image". Only campo and tipo go into the statement; null, IDENTITY
    ''' and default are not included. The loop sits inside the Try, so the first failing ALTER stops
    ''' the remaining columns and leaves its log row at "En curso...". An empty buffer opens and
    ''' closes the connection without running any statement.
    ''' </summary>
    Private Sub AlterTable(ByVal dt As DataTable)
        Dim createSTR As String
        Dim conn As SqlConnection
        Dim komando As SqlCommand
        Dim opRow As DataRow
        Try
            conn = New SqlConnection(CurrentConnectionString)
            conn.Open()

            komando = New SqlCommand
            With komando
                .Connection = conn
                .CommandType = CommandType.Text
            End With
            For Each dr As DataRow In dt.Rows

                opRow = dtEVENTOS.NewRow
                opRow("sistema") = ""
                opRow("accion") = String.Concat("Se agrega nueva columna `[", dr("campo"), "] a catálogo [", dt.TableName, "]")
                opRow("estado") = "En curso..."
                opRow("mensaje") = ""
                opRow("estatus") = 3
                dtEVENTOS.Rows.Add(opRow)
                Application.DoEvents()


                createSTR = "ALTER table [" & dt.TableName.Replace("]", "]]") & "] add "
                createSTR = createSTR & "[" & dr("campo").ToString().Replace("]", "]]") & "] "
                createSTR = createSTR & dr("tipo")
                komando.CommandText = createSTR
                komando.ExecuteNonQuery()

                opRow("estado") = "Correcto"
                Application.DoEvents()
            Next
        Catch ex As Exception
            MessageBox.Show("AlterTable : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If komando IsNot Nothing Then komando.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether a user table (sys.objects type U) named dbo.[name] exists. The query returns
    ''' 1 or 0 and VB converts the scalar to Boolean. Unlike the other helpers it rethrows after
    ''' showing the message, so UpdateStructura neither creates nor alters a table whose existence
    ''' could not be confirmed.
    ''' </summary>
    Private Function getExisteTabla(ByVal dt As DataTable) As Boolean
        Dim conn As SqlConnection
        Dim komando As SqlCommand

        Try
            Dim resp As Boolean
            Dim sqlSTR As String = "IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(@tabla) AND type in (N'U')) select 1 ELSE select 0"

            conn = New SqlConnection(CurrentConnectionString)
            conn.Open()

            komando = New SqlCommand
            komando.Connection = conn
            komando.CommandType = CommandType.Text
            komando.CommandText = sqlSTR
            ' The name is passed as a parameter and bracketed for OBJECT_ID. The schema is fixed
            ' to dbo to match the CREATE TABLE statement.
            komando.Parameters.AddWithValue("@tabla", "[dbo].[" & dt.TableName & "]")
            resp = komando.ExecuteScalar()
            Return resp

        Catch ex As Exception
            MessageBox.Show("getExisteTabla : " & ex.Message)
            Throw
        Finally
            If conn IsNot Nothing Then conn.Close()
            If komando IsNot Nothing Then komando.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Builds the definition of dbBITACORA, one row per column, with ID as the identity and
    ''' therefore the primary key. The getdate() default is stored in the row, but CreateTable and
    ''' AlterTable do not read the default column. If an exception occurs, it is shown and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function getEstructura_estuder_dbBITACORA() As DataTable
        Try
            Dim dtRET As DataTable
            Dim newRow As DataRow

            ' Precondition: dtESTRUCTURA must still have the campo, tipo, default, null and
            ' IDENTITY columns, as it does after the constructor, or the assignments below throw.
            dtRET = dtESTRUCTURA.Clone
            dtRET.TableName = "dbBITACORA"

            With dtRET
                newRow = .NewRow
                newRow("campo") = "ID"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = False
                newRow("IDENTITY") = True
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "userbita"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "horabita"
                newRow("tipo") = "nvarchar(14)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "fhabita"
                newRow("tipo") = "datetime"
                newRow("default") = "getdate()"
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "tipobita"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "descbita"
                newRow("tipo") = "nvarchar(150)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "netbita"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

            End With

            Return dtRET

        Catch ex As Exception
            MessageBox.Show("getEstructura_dbBITACORA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Defines dbCONFIG99. The default "''" is SQL text for an empty string literal, kept in the
    ''' row only. As in the other builders, an exception returns Nothing after the message.
    ''' </summary>
    Private Function getEstructura_estuder_dbCONFIG99() As DataTable
        Try
            Dim dtRET As DataTable
            Dim newRow As DataRow

            dtRET = dtESTRUCTURA.Clone
            dtRET.TableName = "dbCONFIG99"

            With dtRET
                newRow = .NewRow
                newRow("campo") = "ID"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = False
                newRow("IDENTITY") = True
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "nombre"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = "''"
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "direccion"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = "''"
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "empresa"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = "''"
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "nombreIMG"
                newRow("tipo") = "nvarchar(20)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "imagen"
                newRow("tipo") = "image"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)
            End With

            Return dtRET

        Catch ex As Exception
            MessageBox.Show("getEstructura_dbCONFIG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Defines dbDBEXEC02: an identity ID plus three nullable nvarchar columns. Like the other
    ''' builders, it leaves nuevo at True on every row until getModificaciones compares the rows
    ''' with the database.
    ''' </summary>
    Private Function getEstructura_estuder_dbDBEXEC02() As DataTable
        Try
            Dim dtRET As DataTable
            Dim newRow As DataRow

            dtRET = dtESTRUCTURA.Clone
            dtRET.TableName = "dbDBEXEC02"

            With dtRET
                newRow = .NewRow
                newRow("campo") = "ID"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = False
                newRow("IDENTITY") = True
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "tipo02"
                newRow("tipo") = "nvarchar(10)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "ruta02"
                newRow("tipo") = "nvarchar(80)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "icon02"
                newRow("tipo") = "nvarchar(80)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

            End With

            Return dtRET

        Catch ex As Exception
            MessageBox.Show("getEstructura_dbDBEXEC02 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Defines dbDBFILE01 with fifteen columns. ID is the only non-nullable column and the
    ''' identity, so CreateTable makes it the clustered primary key. The three image columns and the
    ''' datetime and int columns are all nullable, which lets AlterTable add any of them to a table
    ''' that already has rows.
    ''' </summary>
    Private Function getEstructura_estuder_dbDBFILE01() As DataTable
        Try
            Dim dtRET As DataTable
            Dim newRow As DataRow

            dtRET = dtESTRUCTURA.Clone
            dtRET.TableName = "dbDBFILE01"

            With dtRET
                newRow = .NewRow
                newRow("campo") = "ID"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = False
                newRow("IDENTITY") = True
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "IDPADRE01"
                newRow("tipo") = "numeric(18,0)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "tipo01"
                newRow("tipo") = "int"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "archivo01"
                newRow("tipo") = "nvarchar(80)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "descct01"
                newRow("tipo") = "nvarchar(30)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "desclg01"
                newRow("tipo") = "nvarchar(200)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "param01"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "icono01"
                newRow("tipo") = "image"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "fhaalta01"
                newRow("tipo") = "datetime"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "fhamod01"
                newRow("tipo") = "datetime"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "USRALTA01"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "USRMOD01"
                newRow("tipo") = "nvarchar(50)"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "fhafile01"
                newRow("tipo") = "datetime"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "filelen01"
                newRow("tipo") = "int"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)

                newRow = .NewRow
                newRow("campo") = "file01"
                newRow("tipo") = "image"
                newRow("default") = ""
                newRow("null") = True
                newRow("IDENTITY") = False
                .Rows.Add(newRow)
            End With

            Return dtRET

        Catch ex As Exception
            MessageBox.Show("getEstructura_dbDBFILE01 : " & ex.Message)
        End Try
    End Function

End Class
