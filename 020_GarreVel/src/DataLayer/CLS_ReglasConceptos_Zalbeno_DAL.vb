' Stores and loads the concept-rules book, a header record plus its detail rows, in the system
' database. The physical header and detail table names are looked up from the book name at run
' time, not taken from fixed names. GetEntityObject reads both tables into one entity whose
' Detalle list holds the detail rows. Insert and Update turn that entity back into field/value
' lists and pass them to the shared book routines. The remaining methods empty the book, report
' its table names and rename old detail columns, and each of them also resolves the tables from
' the book name.
Imports LORVAVEX
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace DataLayer
Public Class CLS_ReglasConceptos_Zalbeno_DAL
    ''' <summary>
    ''' Key passed to every table-name lookup and to InsertinBook/UpdateinBook. TrucateBook also
    ''' matches it against DES_BLOQ, so changing this text changes which tables and which counter
    ''' row are used.
    ''' </summary>
    Public Const BookName As String = "Reglas conceptos"
    Public Const SubSetName As String = "SubSet-Reglas conceptos"
    Public Const HeaderTableName As String = "dbRulesConcepts"
    Public Const DetailTableName As String = "dbRulesConceptsDet"
    Private m_ConnectionString As String

    ''' <summary>
    ''' The default constructor takes the global system connection string.
    ''' </summary>
    Public Sub New()
        m_ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
    End Sub

    ''' <summary>
    ''' Con is typed Object but is tested as a string: Nothing, an empty string or whitespace falls
    ''' back to the system connection string, and any other value is stored as given.
    ''' </summary>
    Public Sub New(ByVal Con As Object)
        If String.IsNullOrWhiteSpace(Con) Then
            m_ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Else
            m_ConnectionString = Con
        End If
    End Sub

    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal Value As String)
            m_ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one entity from the header row whose num_doc equals Id, then adds every matching
    ''' detail row to its Detalle list. If no header row matches, the entity keeps its default
    ''' values but detail rows are still queried and added.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO
        Try
            Dim strHeaderTableName As String
            Dim strDetailTableName As String
            ' Both names come from the book definition, so a book whose tables have been renamed
            ' in configuration is still found.
            strHeaderTableName = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            strDetailTableName = Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Dim SQL As String
            Dim DT As DataTable

            ' Id is an Integer, so it is formatted straight into the query as a number without
            ' quotes.
            SQL = String.Format("Select * from {0} where num_doc = {1}", strHeaderTableName, Id)

            DT = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Dim m_Obj As New EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO()

            If Not DT Is Nothing Then
                If DT.Rows.Count > 0 Then
                    Dim drv As DataRow
                    ' Only the first row is read; any further rows with the same num_doc are
                    ' ignored.
                    drv = DT.Rows(0)
                    ' Each null column becomes a default before assignment: text fields get an
                    ' empty string and flag fields (EXISTECONCEPTO, CONSERVARTODO) get False. IIf
                    ' evaluates both branches, which works here because reading a DBNull column
                    ' does not throw.
                    m_Obj.Id = IIf(IsDBNull(drv("Num_Doc")), "", drv("Num_Doc"))
                    m_Obj.CLAVE_CONCEPTO = IIf(IsDBNull(drv("CLAVE_CONCEPTO")), "", drv("CLAVE_CONCEPTO"))
                    m_Obj.CONCEPTO = IIf(IsDBNull(drv("CONCEPTO")), "", drv("CONCEPTO"))
                    m_Obj.TIPO = IIf(IsDBNull(drv("TIPO")), "", drv("TIPO"))
                    m_Obj.EXISTECONCEPTO = IIf(IsDBNull(drv("EXISTECONCEPTO")), False, drv("EXISTECONCEPTO"))
                    m_Obj.EXCLUSIVO_TRABAJADOR = IIf(IsDBNull(drv("EXCLUSIVO_TRABAJADOR")), "", drv("EXCLUSIVO_TRABAJADOR"))
                    m_Obj.DOBLE_REFERENCIA = IIf(IsDBNull(drv("DOBLE_REFERENCIA")), "", drv("DOBLE_REFERENCIA"))
                    m_Obj.CONSERVARTODO = IIf(IsDBNull(drv("CONSERVARTODO")), False, drv("CONSERVARTODO"))
                    m_Obj.CATALOGO = IIf(IsDBNull(drv("CATALOGO")), "", drv("CATALOGO"))
                End If
            End If

            ' The num_doc>0 condition means an Id of zero or less never returns detail rows. For
            ' example, Id = 0 may still match a header row, but Detalle stays empty.
            SQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", strDetailTableName, Id)
            DT = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim lst As List(Of EntityObjects.CLS_ReglasConceptos_Zalbeno_Det_INFO)
            lst = New List(Of EntityObjects.CLS_ReglasConceptos_Zalbeno_Det_INFO)
            Dim itemDet As EntityObjects.CLS_ReglasConceptos_Zalbeno_Det_INFO
            If Not DT Is Nothing Then
                If DT.Rows.Count > 0 Then
                    ' Detail columns carry a _DET suffix in the table and are mapped onto the
                    ' unsuffixed properties, the same names that AlterColumns produces and that
                    ' Insert and Update write.
                    For Each dr As DataRow In DT.Rows
                        itemDet = New EntityObjects.CLS_ReglasConceptos_Zalbeno_Det_INFO()
                        itemDet.CLAVE_CONCEPTO = IIf(IsDBNull(dr("CLAVE_CONCEPTO_DET")), "", dr("CLAVE_CONCEPTO_DET"))
                        itemDet.CONCEPTO = IIf(IsDBNull(dr("CONCEPTO_DET")), "", dr("CONCEPTO_DET"))
                        itemDet.TIPO = IIf(IsDBNull(dr("TIPO_DET")), "", dr("TIPO_DET"))
                        ' OPERACION, CONSERVAR and EXISTCONCEPTO default to False when null. The
                        ' other detail fields default to an empty string.
                        itemDet.OPERACION = IIf(IsDBNull(dr("OPERACION")), False, dr("OPERACION"))
                        itemDet.CONSERVAR = IIf(IsDBNull(dr("CONSERVAR")), False, dr("CONSERVAR"))
                        itemDet.EXISTCONCEPTO = IIf(IsDBNull(dr("EXISTCONCEPTO")), False, dr("EXISTCONCEPTO"))
                        itemDet.CATALOGO = IIf(IsDBNull(dr("CATALOGO_DET")), "", dr("CATALOGO_DET"))

                        m_Obj.Detalle.Add(itemDet)
                    Next
                End If
            End If

            Return m_Obj
        Catch ex As Exception
            Dim Msg As String
            ' Every failure is rethrown as a new exception whose message is prefixed with the
            ' method name, after the message is first written to the console.
            Msg = String.Format("ReglasConceptos_DAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Flattens the entity into one field list for the header and one field list per detail row,
    ''' then lets InsertinBook write them. The Integer it returns is whatever InsertinBook returns.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO) As Integer

        Try
            ' A Nothing argument throws inside the Try, so the caller receives
            ' "ReglasConceptos_DAL.Insert: No recibí el parámetro de Reglas Conceptos".
            If Not EntityObject Is Nothing Then
                Dim m_Obj As EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO
                m_Obj = EntityObject

                Dim itemH As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                itemH = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                ' Each CLS_FieldValues triple pairs a column name, the value and a FieldType. The
                ' column names must stay identical to those read in GetEntityObject, or saved
                ' values will not round-trip.
                With CType(EntityObject, EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO)
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_CONCEPTO", .CLAVE_CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONCEPTO", .CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("TIPO", .TIPO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("EXISTECONCEPTO", .EXISTECONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("EXCLUSIVO_TRABAJADOR", .EXCLUSIVO_TRABAJADOR, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("DOBLE_REFERENCIA", .DOBLE_REFERENCIA, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONSERVARTODO", .CONSERVARTODO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CATALOGO", .CATALOGO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                End With

                Dim listDet As List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                listDet = New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))

                Dim itemDet As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                ' Detail lists are added in the order Detalle enumerates, one inner list per
                ' detail item. An empty Detalle gives an empty outer list.
                For Each Det As EntityObjects.CLS_ReglasConceptos_Zalbeno_Det_INFO In EntityObject.Detalle
                    itemDet = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With Det
                        ' Detail properties are written to the _DET-suffixed columns, matching the
                        ' names read back in GetEntityObject.
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_CONCEPTO_DET", .CLAVE_CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONCEPTO_DET", .CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("TIPO_DET", .TIPO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("OPERACION", .OPERACION, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONSERVAR", .CONSERVAR, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("EXISTCONCEPTO", .EXISTCONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CATALOGO_DET", .CATALOGO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    End With
                    listDet.Add(itemDet)
                Next

                ' The book name, not a table name, is passed, so the book routine resolves the
                ' target tables itself.
                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_ReglasConceptos_Zalbeno_DAL.BookName, itemH, listDet, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Reglas Conceptos")
            End If
        Catch ex As Exception
            Dim Msg As String
            Msg = String.Format("ReglasConceptos_DAL.Insert: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail field lists as Insert and calls UpdateinBook with the
    ''' entity's Id, which selects the record to change. Any mapping change here must be mirrored in
    ''' Insert and GetEntityObject.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim m_Obj As EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO
                ' m_Obj is the same reference as EntityObject. It is kept only to read Id when
                ' calling UpdateinBook.
                m_Obj = EntityObject

                Dim itemH As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                itemH = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                With CType(EntityObject, EntityObjects.CLS_ReglasConceptos_Zalbeno_INFO)
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_CONCEPTO", .CLAVE_CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONCEPTO", .CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("TIPO", .TIPO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("EXISTECONCEPTO", .EXISTECONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("EXCLUSIVO_TRABAJADOR", .EXCLUSIVO_TRABAJADOR, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("DOBLE_REFERENCIA", .DOBLE_REFERENCIA, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONSERVARTODO", .CONSERVARTODO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                    itemH.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CATALOGO", .CATALOGO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                End With

                Dim listDet As List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                listDet = New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))

                Dim itemDet As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                For Each Det As EntityObjects.CLS_ReglasConceptos_Zalbeno_Det_INFO In EntityObject.Detalle
                    itemDet = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With Det
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_CONCEPTO_DET", .CLAVE_CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONCEPTO_DET", .CONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("TIPO_DET", .TIPO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("OPERACION", .OPERACION, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CONSERVAR", .CONSERVAR, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Boolean))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("EXISTCONCEPTO", .EXISTCONCEPTO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                        itemDet.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CATALOGO_DET", .CATALOGO, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Validated))
                    End With
                    listDet.Add(itemDet)
                Next

                ' The record is identified solely by m_Obj.Id, so an entity loaded through
                ' GetEntityObject keeps the num_doc it was read with.
                Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(CLS_ReglasConceptos_Zalbeno_DAL.BookName, itemH, listDet, m_Obj.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Reglas Conceptos.")
            End If
        Catch ex As Exception
            Dim Msg As String
            Msg = String.Format("ReglasConceptos_DAL.Update: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Empties the book: both tables are truncated and the book's FOL_ACT value in DBCONF_BLOQ is
    ''' set back to 1, all in one batch.
    ''' </summary>
    Public Sub TrucateBook()
        Try
            ' CLS_MAESTRA resolves the physical table names. Its ConnectionString is assigned
            ' before any lookup so that the lookups run against the system database.
            Dim objLL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            objLL.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

            Dim StrSQL As String = String.Empty
            ' The statements are joined with trailing spaces into a single batch, e.g. "TRUNCATE
            ' TABLE hdr TRUNCATE TABLE det UPDATE DBCONF_BLOQ ...", sent in one ExecuteNonQuery
            ' call.
            StrSQL += String.Format("TRUNCATE TABLE {0} ", objLL.GetHeaderTableName(BookName))
            StrSQL += String.Format("TRUNCATE TABLE {0} ", objLL.GetDetailTableName(BookName))
            ' The row is matched by DES_BLOQ equal to the BookName constant, so only this book's
            ' FOL_ACT value is reset.
            StrSQL += String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", BookName)

            PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(StrSQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Errors are rethrown with a "TrucateBook:" prefix on the original message.
            Throw New Exception(String.Format("TrucateBook:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Returns the detail table name that the book definition gives for BookName.
    ''' </summary>
    Public Function GetNameTableDet() As String
        Try
            Dim objLL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            objLL.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Return objLL.GetDetailTableName(BookName)
        Catch ex As Exception
            Throw New Exception(String.Format("GetNameTableDet:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Returns the header table name that the book definition gives for BookName.
    ''' </summary>
    Public Function GetNameTableHeader() As String
        Try
            Dim objLL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            objLL.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Return objLL.GetHeaderTableName(BookName)
        Catch ex As Exception
            Throw New Exception(String.Format("GetNameTableDet:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' The BookName parameter shadows the class constant, so the detail table is looked up for
    ''' whatever book the caller passes. The method is Overridable, so a derived class can replace
    ''' the rename logic.
    ''' </summary>
    Public Overridable Sub AlterColumns(ByVal BookName As String)
        Try
            Dim objLL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            objLL.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim strTabla As String = objLL.GetDetailTableName(BookName)
            ' An empty or null table name means no detail table is known, and nothing is run.
            If Not String.IsNullOrEmpty(strTabla) Then
                ' The whole block runs only while a CLAVE_CONCEPTO column still exists. After the
                ' first successful run the check finds no such column, so repeat calls change
                ' nothing. Only CLAVE_CONCEPTO is checked, and the other three columns are
                ' expected to exist alongside it. The resulting _DET names are the ones
                ' GetEntityObject reads and Insert/Update write.
                Dim StrQuery As String = String.Format(
                    "IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.Columns WHERE TABLE_NAME = '{0}' AND COLUMN_NAME = 'CLAVE_CONCEPTO')  
                    BEGIN  
                    EXEC sp_RENAME '{0}.CLAVE_CONCEPTO' , 'CLAVE_CONCEPTO_DET', 'COLUMN'
                    EXEC sp_RENAME '{0}.CONCEPTO' , 'CONCEPTO_DET', 'COLUMN'
                    EXEC sp_RENAME '{0}.TIPO' , 'TIPO_DET', 'COLUMN'
                    EXEC sp_RENAME '{0}.CATALOGO' , 'CATALOGO_DET', 'COLUMN' 
                   END ", strTabla)
                ' The IF EXISTS check and the four sp_RENAME calls are sent as one batch on the
                ' system connection string.
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(StrQuery, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("AlterColumns:{0}", ex.Message))
        End Try
    End Sub
End Class
End Namespace
