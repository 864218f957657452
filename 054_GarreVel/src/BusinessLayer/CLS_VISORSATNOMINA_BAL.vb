' Defines the layout of the DetalleVisorSATNomina book, imports an Excel sheet into it, and builds
' month-by-month totals and detail tables for display. Reads and writes go through the one
' CLS_VisorSatNomina_DAL instance that each object holds. The two long-running views report
' through a CLS_BackgroundCallBack: they fire INIT first, then LOADDATA with the result table, or
' ERROR. An import runs GetDataExcel, which calls GetDataInfo and then GetDataOfExcel to turn the
' sheet into a table of concept lines. It then takes a batch number from GetIdBitacora, calls
' DeleteFrom, and inserts through InsertBook. View results are DataSets whose tables are linked by
' DataRelations on month and concept keys, so a caller can walk from the first table to its
' children.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.GLOBAL.Utils
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' Every public member is an instance member. The data-access object and the CallBack field
    ''' belong to each instance, so two instances share no state.
    ''' </summary>
    Public Class CLS_VISORSATNOMINA_BAL
        Public Const m_BookDescription As String = ""
        ''' <summary>
        ''' Stamped as Template.Version on the templates from both GetBookStructure methods.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.7"
        ''' <summary>
        ''' Used as the header table name, as the detail table name with "Det" appended, as the
        ''' template description in both structures, and as the name of the book that GetDataExcel
        ''' fills.
        ''' </summary>
        Public Const BookName = "DetalleVisorSATNomina"
        Public Const BookNameNomina = "DetalleVisorNomina"
        ''' <summary>
        ''' Created by the field initializer when the object is constructed, which is why the
        ''' constructor body can stay empty. Every DAL call in this class goes through this
        ''' instance.
        ''' </summary>
        Dim DetalleVisorDAL As New CLS_VisorSatNomina_DAL
        ''' <summary>
        ''' Only LoadDetalleVisorNomina reads this field. GetDetalleVisorNomina and
        ''' GetTotalNominaMesual take a parameter with the same name, which hides the field inside
        ''' them. It must be set before LoadDetalleVisorNomina runs. Otherwise both the first
        ''' FireEvent and the one in its Catch hit Nothing, and a NullReferenceException leaves the
        ''' method.
        ''' </summary>
        Public CallBack As CLS_BackgroundCallBack

        ''' <summary>
        ''' Matches GetBookStructure except that the header and detail table names come from
        ''' BookNameNomina, giving DetalleVisorNomina and DetalleVisorNominaDet. The template still
        ''' takes its description from BookName and uses the same field list.
        ''' </summary>
        Public Function GetBookStructureNomina(AssemblyName As String) As CLS_BookStructure
            Dim m_results As CLS_BookStructure = Nothing
            Try
                Dim bookInfo As New CLS_BookInfo
                bookInfo.Description = BookNameNomina
                bookInfo.Name = BookNameNomina
                bookInfo.ModuleName = AssemblyName
                bookInfo.HeaderTableName = BookNameNomina
                ' For example, "DetalleVisorNomina" becomes "DetalleVisorNominaDet".
                bookInfo.DetailTableName = String.Format("{0}Det", BookNameNomina)
                Dim Template = New CLS_Template
                Template.Description = BookName
                ' GetTemplateFieldCollection returns Nothing instead of throwing if building the
                ' list fails, so Fields can be Nothing here with no exception raised.
                Template.Fields = GetTemplateFieldCollection()
                Template.Version = TemplateVersion
                m_results = New CLS_BookStructure(AssemblyName, bookInfo, "Book para el registro de ABCTrabajadores", Template)
            Catch ex As Exception
                ' Both structure methods wrap a failure with the same "GetBookStructure:" prefix
                ' and keep the original as the inner exception.
                Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return m_results
        End Function
        ''' <summary>
        ''' Builds the book descriptor for the DetalleVisorSATNomina tables: header table BookName,
        ''' detail table BookName plus "Det", and the shared nineteen-field template.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Dim m_results As CLS_BookStructure = Nothing
            Try
                Dim bookInfo As New CLS_BookInfo
                bookInfo.Description = BookName
                bookInfo.Name = BookName
                bookInfo.ModuleName = AssemblyName
                bookInfo.HeaderTableName = BookName
                bookInfo.DetailTableName = String.Format("{0}Det", BookName)
                Dim Template = New CLS_Template
                Template.Description = BookName
                Template.Fields = GetTemplateFieldCollection()
                Template.Version = TemplateVersion
                m_results = New CLS_BookStructure(AssemblyName, bookInfo, "Book para el registro de ABCTrabajadores", Template)
            Catch ex As Exception
                Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return m_results
        End Function
        ''' <summary>
        ''' Builds nineteen fields in a fixed order: Concepto, Total, the twelve months, RFC,
        ''' Periodo, Bitacora, Clave and Dependencia. Every field sits at X = 5 with width 112. Each
        ''' field takes the current vertical position and tab index, then both counters advance by
        ''' one step.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Try
                Dim m_LS_FieldOnTemplate = New CLS_Template_Field_Collection
                ' Despite its name, m_Coord_X is written to Coord_Y. The fields stack vertically
                ' at Y = 20, 40, 60 and so on; the nineteenth, Dependencia, lands at 20 + 18 × 20
                ' = 380.
                Dim m_Coord_X As Integer = 20
                Dim m_Coord_X_Step As Integer = 20

                ' Tab order follows the stacking order: 5, 10, 15 and so on up to 95 for the last
                ' field.
                Dim m_TabIndex As Integer = 5
                Dim m_TabIndex_Step As Integer = 5

                Dim Field As New CLS_Template_Fields
                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Concepto"
                Field.FieldName = "Concepto"
                ' Concepto and RFC are the only TEXTO fields; the other seventeen are NUMERO.
                Field.FieldType = "TEXTO"
                ' Every field uses length 500 except Clave and Dependencia, which use 10.
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Total"
                Field.FieldName = "Total"
                ' The field names here must match the column names that GetDataExcel writes into
                ' the book rows, or those assignments fail.
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Enero"
                Field.FieldName = "Enero"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Febrero"
                Field.FieldName = "Febrero"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Marzo"
                Field.FieldName = "Marzo"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Abril"
                Field.FieldName = "Abril"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Mayo"
                Field.FieldName = "Mayo"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Junio"
                Field.FieldName = "Junio"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Julio"
                Field.FieldName = "Julio"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Agosto"
                Field.FieldName = "Agosto"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Septiembre"
                Field.FieldName = "Septiembre"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Octubre"
                Field.FieldName = "Octubre"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Noviembre"
                Field.FieldName = "Noviembre"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Diciembre"
                Field.FieldName = "Diciembre"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "RFC"
                Field.FieldName = "RFC"
                Field.FieldType = "TEXTO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Periodo"
                Field.FieldName = "Periodo"
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Bitacora"
                Field.FieldName = "Bitacora"
                ' Holds the batch number that GetIdBitacora produces; every row from one import
                ' gets the same value.
                Field.FieldType = "NUMERO"
                Field.Length = 500
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Clave"
                Field.FieldName = "Clave"
                Field.FieldType = "NUMERO"
                ' Clave and Dependencia are not read from the sheet. GetDataExcel fills them from
                ' the concept catalog when a match is found.
                Field.Length = 10
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                m_LS_FieldOnTemplate.Add(Field)
                m_Coord_X = m_Coord_X + m_Coord_X_Step
                m_TabIndex = m_TabIndex_Step + m_TabIndex

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = m_Coord_X
                Field.Description = "Dependencia"
                Field.FieldName = "Dependencia"
                Field.FieldType = "NUMERO"
                Field.Length = 10
                Field.Read_Only = False
                Field.SectionType = "E"
                Field.TabIndex = m_TabIndex
                Field.Width = 112
                ' The last field is added without advancing the counters, since nothing follows
                ' it.
                m_LS_FieldOnTemplate.Add(Field)

                Return m_LS_FieldOnTemplate
            Catch ex As Exception

            End Try
            ' Reached only when an exception was caught above; the caller receives Nothing instead
            ' of an error.
            Return Nothing
        End Function
        ''' <summary>
        ''' The constructor does nothing; the DAL field is set up by its initializer.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Asks the DAL to create its detail procedure. A failure is rethrown as the same exception
        ''' object, so its stack trace restarts here.
        ''' </summary>
        Public Sub CreateProcedureDetalleNomina()
            Try

                DetalleVisorDAL.CreateProcedureDetalleVisor()
            Catch ex As Exception
                Throw (ex)
            End Try

        End Sub
        ''' <summary>
        ''' Asks the DAL to create the per-concept procedure, with the same rethrow behaviour as
        ''' CreateProcedureDetalleNomina.
        ''' </summary>
        Public Function CreateProcedureDetalleXConceptoNomina()
            Try
                DetalleVisorDAL.CreateProcedureDetalleXconceptoNomVisor()
            Catch ex As Exception
                Throw (ex)
            End Try

        End Function
        ''' <summary>
        ''' Runs two stored procedures with the same parameters and links their results into one
        ''' DataSet. It sends the header table to the callback, from which a caller can reach the
        ''' matching detail rows.
        ''' </summary>
        Public Sub GetDetalleVisorNomina(CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack, RFC As String, Ejercio As Integer, Clave As Integer)
            Try

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Verificando", .MssgDet = "Consultando Datos"})
                ' Both procedures receive this one Hashtable, so each must accept @RFC, @ANIO and
                ' @CLAVE.
                Dim ht As New Hashtable
                ht.Add("@RFC", RFC)
                ht.Add("@ANIO", Ejercio)
                ht.Add("@CLAVE", Clave)
                Dim dt_ENC = SqlHelper.GetTableFromStoredProcedure("usp_RPT_REPDETALLEVISOR", ht, CONFIG.SystemConnectionString, 99999)
                Dim dt_DET = SqlHelper.GetTableFromStoredProcedure("usp_RPT_REPDETALLEXCONCEPTONOMINAVISOR", ht, CONFIG.SystemConnectionString, 99999)
                ' The tables are named before they are added, so the ds.Tables("ENC") and
                ' ds.Tables("DET") lookups below find them.
                dt_ENC.TableName = "ENC"
                dt_DET.TableName = "DET"

                Dim ds As New DataSet
                ds.Tables.Add(dt_ENC)
                ds.Tables.Add(dt_DET)
                ' Both tables must carry TIPO and CLAVESAT, with matching types in parent and
                ' child as DataRelation requires. If a column is missing, the lookup yields
                ' Nothing and Relations.Add throws.
                Dim REL_MES() As DataColumn = {ds.Tables("ENC").Columns("TIPO"), ds.Tables("ENC").Columns("CLAVESAT")}
                Dim REL_MES_DET() As DataColumn = {ds.Tables("DET").Columns("TIPO"), ds.Tables("DET").Columns("CLAVESAT")}
                ' With createConstraints False, no unique key is placed on ENC's TIPO/CLAVESAT
                ' pair and no foreign key on DET. Repeated pairs in ENC and DET rows without a
                ' parent are both accepted.
                ds.Relations.Add("Desglose Conceptos Nómina", REL_MES, REL_MES_DET, False)

                ' Only ENC is sent to the callback. DET can be reached through ENC's DataSet
                ' relation, for example with GetChildRows.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = dt_ENC})
            Catch ex As Exception
                Throw (ex)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the calculation procedure for one RFC and period and reports the outcome only
        ''' through the CallBack field. FIN means success and ERROR means failure; no exception
        ''' leaves the method.
        ''' </summary>
        Public Function LoadDetalleVisorNomina(RFC As String, Periodo As Integer) As DataTable
            Try
                Dim ht As New Hashtable
                ht.Add("@RFC", RFC)
                ht.Add("@PERIODO", Periodo)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Vericando Conceptos Visor", .MssgDet = "Este proceso puede demorar varios minutos."})
                ' Unlike GetDetalleVisorNomina, this call passes no final numeric argument to
                ' SqlHelper.
                Dim dtInfo = SqlHelper.GetTableFromStoredProcedure("usp_RPT_CALCULAVISORNOMINA", ht, CONFIG.SystemConnectionString)

                ' The result shape decides the outcome. Zero rows is a failure with the message
                ' "Error". One row with a single column is a failure whose message is that row's
                ' Res text. More than one column means success, and FIN is fired.
                If dtInfo.Rows.Count > 0 Then
                    If dtInfo.Columns.Count > 1 Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FIN"})
                    Else
                        Throw New Exception(dtInfo.Rows(0)("Res").ToString)
                    End If

                Else
                    Throw New Exception("Error")
                End If

            Catch ex As Exception
                ' Every failure, including one raised by the procedure call, becomes an ERROR
                ' event with the message in MssgDet. It is not rethrown.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgDet = ex.Message})


            End Try
        End Function
        ''' <summary>
        ''' Passes the RFC and period to the DAL's GetData. On failure it throws a new exception
        ''' that carries only the message text, not the original type or inner exception.
        ''' </summary>
        Public Function GetData(RFC As String, Periodo As Integer) As DataTable
            Try
                Return DetalleVisorDAL.GetData(RFC, Periodo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Returns the next batch number. That is the Bitacora value in the first row the DAL
        ''' returns, plus one, or 1 when no row comes back.
        ''' </summary>
        Public Function GetIdBitacora() As Integer
            Try
                Dim dttemp As DataTable = DetalleVisorDAL.GetIdBitacora()
                Dim fol As Integer = 1
                If dttemp.Rows.Count > 0 Then
                    ' For example, a first row holding 41 gives 42. Only row 0 is read, so the DAL
                    ' must place the value to advance from in that row.
                    fol = Convert.ToInt32(dttemp.Rows(0)("Bitacora")) + 1
                End If
                Return fol
            Catch ex As Exception
                Throw New Exception(String.Format("{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Imports one sheet. Every non-blank concept line becomes one row in the detail book and
        ''' one in the concept book, all tagged with a new Bitacora number. Existing rows for the
        ''' sheet's RFC and period are deleted once every line has been read, just before the insert.
        ''' </summary>
        Public Sub GetDataExcel(FullName As String)
            ' Counts every sheet line read, blank ones included. The count is appended to the
            ' error message, so "GetDataExcel:... - 7" means the failure came after seven lines
            ' had been started.
            Dim nPage = 0

            Try
                Dim dtInfo = GetDataInfo(FullName)
                Dim dtTemp As DataTable = dtInfo.Tables(0)
                ' The catalog is split into parent concepts (Padre is null) and child concepts.
                ' CopyToDataTable throws InvalidOperationException when a Select finds no rows, so
                ' the catalog needs at least one of each or the import fails before reading any
                ' line.
                Dim dtCat = DetalleVisorDAL.GetConceptosCat
                Dim dtCatParent = dtCat.Select("Padre is null ").CopyToDataTable
                Dim dtCatChild = dtCat.Select("not Padre is null ").CopyToDataTable
                Dim rowsChild() As DataRow = Nothing
                ' Both books start with the same second argument of 1 and travel together in this
                ' list to InsertBook at the end.
                Dim LS_Bookstruct = New List(Of CLS_StructureBook_BAL)

                LS_Bookstruct.Add(New CLS_StructureBook_BAL(BookName, 1))
                ' Find returns the object just added. Rows added through Book and Book_cat are
                ' therefore in the list that InsertBook receives.
                Dim Book As CLS_StructureBook_BAL = LS_Bookstruct.Find(Function(item) item.BookName = BookName)

                LS_Bookstruct.Add(New CLS_StructureBook_BAL("ConceptosVisorSat", 1))
                Dim Book_cat As CLS_StructureBook_BAL = LS_Bookstruct.Find(Function(item) item.BookName = "ConceptosVisorSat")
                ' Taken once before the loop, so every row of this import shares one batch number.
                Dim Bitacora As Integer = GetIdBitacora()
                ' Read from the INFO table that GetDataInfo appends. CStr and CInt throw if the
                ' RFC cell is DBNull or the period text is not numeric.
                Dim RFC As String = CStr(dtInfo.Tables("INFO").Rows(0)("RFC"))
                Dim Periodo As Integer = CInt(dtInfo.Tables("INFO").Rows(0)("Periodo"))

                ' Non-blank lines are grouped into blocks separated by blank lines. For the lines
                ' A, B, blank, C, D: A is a parent, B is its child, C starts a new block as a
                ' parent, and D is C's child.
                Dim PrimerRegInsertado As Boolean = False
                Dim IdParent As Integer = 0
                For Each rowOfTemp As DataRow In dtTemp.Rows
                    nPage = nPage + 1
                    If Not String.IsNullOrWhiteSpace(rowOfTemp("Concepto").ToString()) Then
                        Dim newrow As DataRow = Book.Data.NewRow()
                        Dim newrowCat = Book_cat.Data.NewRow()
                        ' The first non-blank line of a block is looked up in the parent catalog.
                        ' Its concept row gets no Dependecia value.
                        If (PrimerRegInsertado = False) AndAlso (IdParent = 0) Then
                            newrowCat("Concepto") = rowOfTemp("Concepto").ToString().Trim()
                            ' Takes Book_cat.Fol_Act at the moment this parent's concept row is
                            ' created. The block's following lines store that value as their
                            ' Dependecia.
                            IdParent = Book_cat.Fol_Act
                            PrimerRegInsertado = True
                            ' The concept text is placed inside a quoted filter literal, so any
                            ' single quote in it is doubled. Only the first match is used; with
                            ' no match, Clave and Dependencia stay unset.
                            rowsChild = dtCatParent.Select($"Concepto ='{rowOfTemp("Concepto").ToString().Trim().Replace("'", "''")}'")
                            If rowsChild.Length > 0 Then
                                newrow("Clave") = rowsChild(0)("Clave").ToString()

                                If Not String.IsNullOrWhiteSpace(rowsChild(0)("Padre").ToString()) Then
                                    newrow("Dependencia") = rowsChild(0)("Padre").ToString()
                                End If
                            End If
                        Else
                            ' Any later line in the same block is looked up in the child catalog
                            ' and linked to the block's parent through IdParent.
                            newrowCat("Concepto") = rowOfTemp("Concepto").ToString().Trim()
                            newrowCat("Dependecia") = IdParent
                            ' Quotes are doubled here too. With no match, Clave and Dependencia
                            ' stay unset for this row.
                            rowsChild = dtCatChild.Select($"Concepto ='{rowOfTemp("Concepto").ToString().Trim().Replace("'", "''")}'")
                            If rowsChild.Length > 0 Then
                                newrow("Clave") = rowsChild(0)("Clave").ToString()
                                If Not String.IsNullOrWhiteSpace(rowsChild(0)("Padre").ToString()) Then
                                    newrow("Dependencia") = rowsChild(0)("Padre").ToString()
                                End If
                            End If
                        End If

                        newrow("Concepto") = rowOfTemp("Concepto").ToString().Trim()
                        ' IIf evaluates both branches and returns an Object. A blank or whitespace
                        ' cell becomes 0; otherwise the raw cell value is stored and converted to
                        ' the column's type.
                        newrow("Total") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Total").ToString()), rowOfTemp("Total"), 0)
                        newrow("Enero") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Enero").ToString()), rowOfTemp("Enero"), 0)
                        newrow("Febrero") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Febrero").ToString()), rowOfTemp("Febrero"), 0)
                        newrow("Marzo") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Marzo").ToString()), rowOfTemp("Marzo"), 0)
                        newrow("Abril") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Abril").ToString()), rowOfTemp("Abril"), 0)
                        newrow("Mayo") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Mayo").ToString()), rowOfTemp("Mayo"), 0)
                        newrow("Junio") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Junio").ToString()), rowOfTemp("Junio"), 0)
                        newrow("Julio") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Julio").ToString()), rowOfTemp("Julio"), 0)
                        newrow("Agosto") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Agosto").ToString()), rowOfTemp("Agosto"), 0)
                        newrow("Septiembre") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Septiembre").ToString()), rowOfTemp("Septiembre"), 0)
                        newrow("Octubre") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Octubre").ToString()), rowOfTemp("Octubre"), 0)
                        newrow("Noviembre") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Noviembre").ToString()), rowOfTemp("Noviembre"), 0)
                        newrow("Diciembre") = IIf(Not String.IsNullOrWhiteSpace(rowOfTemp("Diciembre").ToString()), rowOfTemp("Diciembre"), 0)
                        newrow("Bitacora") = Bitacora
                        newrow("RFC") = RFC
                        newrow("Periodo") = Periodo

                        newrowCat("Bitacora") = Bitacora
                        newrowCat("RFC") = RFC
                        newrowCat("Periodo") = Periodo

                        ' A Total that is blank or zero is rebuilt from the twelve months. For
                        ' example, Enero 100 and Febrero 50 with every other month 0 give Total
                        ' 150. A month sum of zero or less leaves Total at 0.
                        If (newrow("Total") = 0) Then
                            Dim total As Decimal = 0D
                            total = newrow("Enero") + newrow("Febrero") + newrow("Marzo") + newrow("Abril") + newrow("Mayo")
                            total = total + newrow("Junio") + newrow("Julio") + newrow("Agosto") + newrow("Septiembre") + newrow("Octubre")
                            total = total + newrow("Noviembre") + newrow("Diciembre")
                            If total > 0 Then
                                newrow("Total") = total
                            End If

                        End If
                        ' Each non-blank line adds exactly one concept row and one detail row;
                        ' blank lines add neither.
                        Book_cat.AddRow(newrowCat)
                        Book.AddRow(newrow)
                    Else
                        ' A blank Concepto ends the current block, so the next non-blank line is
                        ' treated as a parent again.
                        PrimerRegInsertado = False
                        IdParent = 0
                    End If

                Next
                ' Runs after every line has been read, so importing the same RFC and period again
                ' replaces the earlier data. If InsertBook throws, this method does not restore
                ' what was deleted.
                DeleteFrom(RFC, Periodo)
                ' A fresh instance is used only to insert the two books gathered in LS_Bookstruct.
                Dim vn_BARs As New CLS_StructureBook_BAL
                vn_BARs.InsertBook(LS_Bookstruct)
            Catch ex As Exception
                ' The original exception is not kept, only its message and the line count.
                Throw New Exception($"GetDataExcel:{ex.Message} - {nPage}")
            End Try
        End Sub
        ''' <summary>
        ''' Removes the stored rows for one RFC and period through the DAL, prefixing any failure
        ''' message with "DeleteFrom:".
        ''' </summary>
        Public Sub DeleteFrom(RFC As String, Periodo As Integer)
            Try
                DetalleVisorDAL.DeleteFrom(RFC, Periodo)
            Catch ex As Exception
                Throw New Exception($"DeleteFrom:{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Turns the raw sheet into GetDataExcel's input. The period is taken from row 0 and the
        ''' RFC from row 6, the column names come from row 8, the ten leading rows are removed, and
        ''' the remaining columns are trimmed so that column 0 is Concepto. An INFO table holding
        ''' RFC and Periodo is appended to the returned DataSet.
        ''' </summary>
        Public Function GetDataInfo(FullName As String) As DataSet
            Try
                Dim Dts = GetDataOfExcel(FullName)
                Dim dt_INFO As New DataTable("INFO")
                dt_INFO.Columns.Add("RFC")
                dt_INFO.Columns.Add("Periodo")
                Dim dr = dt_INFO.NewRow()
                ' Only the last four characters of row 0's Column_4 are kept. For example,
                ' "Ejercicio 2023" gives "2023". Text shorter than four characters makes Substring
                ' throw.
                Dim Periodo = Dts.Tables(0).Rows(0)("Column_4").ToString().Trim()

                Periodo = Periodo.Substring(Periodo.Length - 4)

                ' The RFC comes from the seventh row of Column_11. Both lookups depend on the
                ' reader naming its columns like Column_4 and Column_11.
                dr("RFC") = Dts.Tables(0).Rows(6)("Column_11")
                dr("Periodo") = Periodo

                dt_INFO.Rows.Add(dr)
                ' INFO is added behind the sheet table, so Tables(0) is still the sheet and
                ' GetDataExcel reaches the values by the name "INFO".
                Dts.Tables.Add(dt_INFO)

                Dim Pos = 0

                ' The ninth row (index 8) supplies the header names. A column whose cell there is
                ' non-blank is renamed to that text and the cell is cleared; a blank cell leaves
                ' the generic name. The text is used exactly as written, so the sheet must read
                ' Total, Enero and so on for GetDataExcel's lookups. Two equal header texts raise
                ' DuplicateNameException.
                For Each columnHead As DataColumn In Dts.Tables(0).Columns
                    Pos = 0
                    For Each row As DataRow In Dts.Tables(0).Rows
                        If (Pos = 8) Then
                            If (Not row(columnHead) Is DBNull.Value) AndAlso (Not String.IsNullOrWhiteSpace(row(columnHead).ToString())) Then
                                columnHead.ColumnName = row(columnHead).ToString()
                                row(columnHead) = String.Empty
                            End If
                        End If
                        Pos = Pos + 1
                    Next
                Next
                Pos = 0
                For index As Integer = 0 To 9
                    Dts.Tables(0).Rows(0).Delete()
                Next


                ' Column trace: starting from [c0, c1, c2, c3, c4, c5, c6, …], two RemoveAt(0)
                ' calls leave [c2, c3, c4, c5, c6, …], and three RemoveAt(1) calls leave [c2, c6,
                ' …]. Whatever the sheet's third column held becomes Concepto.
                Dts.Tables(0).Columns.RemoveAt(0)
                Dts.Tables(0).Columns.RemoveAt(0)
                Dts.Tables(0).Columns.RemoveAt(1)
                Dts.Tables(0).Columns.RemoveAt(1)
                Dts.Tables(0).Columns.RemoveAt(1)
                Dts.Tables(0).Columns(0).ColumnName = "Concepto"

                Return Dts
            Catch ex As Exception

                Throw New Exception($"GetDataInfo:{ex.Message}")

            End Try
        End Function

        ''' <summary>
        ''' Chooses the reader by file extension. The comparison is exact and case-sensitive, so
        ''' only ".xls" goes to GetExcelData. ".XLS", ".xlsx" and every other extension go to
        ''' GetDataOfExcel, whose result is cast to DataSet and throws InvalidCastException if it is
        ''' something else.
        ''' </summary>
        Public Function GetDataOfExcel(Path As String) As DataSet
            Try
                Dim Inf As New IO.FileInfo(Path)
                If Inf.Extension.Equals(".xls") Then
                    Return CLS_Excel.GetExcelData(Path)
                Else
                    Return CType(CLS_Excel.GetDataOfExcel(Path), DataSet)
                End If
            Catch ex As Exception
                Throw New Exception($"GetDataToExcel:{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Counts distinct NumEmpleado values. ToTable(True, …) keeps one row per value, so
        ''' employees 7, 7 and 9 give 2, and an empty table gives 0.
        ''' </summary>
        Public Function GetNumTrab(RFC As String, Periodo As Integer) As Integer
            Try
                Dim NumTrabTodos = DetalleVisorDAL.GetNumTrab(RFC, Periodo)
                Dim dv = New DataView(NumTrabTodos)
                Return dv.ToTable(True, "NumEmpleado").Rows.Count
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Returns the exempt plus taxed perception amounts minus the deductions whose
        ''' TipoDeduccion is in condition list 5. For example, 1000 exempt + 5000 taxed − 800
        ''' deducted = 5200.
        ''' </summary>
        Public Function GetTotalNomina(RFC As String, Periodo As Integer) As Decimal
            Try
                Dim dtPerc = DetalleVisorDAL.GetPercepciones(RFC, Periodo)
                Dim dtDeduc = DetalleVisorDAL.GetDeduccion(RFC, Periodo)

                ' Only the first row's Condicion text is used; if GetCondicion returns no rows,
                ' Rows(0) throws.
                Dim dtCond1 = DetalleVisorDAL.GetCondicion(5)

                Dim TempCondicion(dtCond1.Rows(0)("Condicion").ToString().Split(CChar(",")).Count - 1) As String

                Dim x = 0
                Dim condicion = String.Empty
                ' Each comma-separated code is wrapped in quotes for the IN filter below, so
                ' "002,101" becomes "'002','101'". Split does not trim, so the stored list must
                ' have no spaces around the commas for the codes to match.
                For Each _condicionSeparada In dtCond1.Rows(0)("Condicion").ToString().Split(CChar(","))
                    TempCondicion(x) = _condicionSeparada
                    condicion += IIf(condicion.Length > 0, ",", "") + $"'{_condicionSeparada}'"
                    x = x + 1
                Next

                'ImporteExento
                'ImporteGravado
                Dim dv As Object = Nothing
                Dim ImporteExento As Decimal = 0D
                Dim ImporteGravado As Decimal = 0D
                ' Compute is called only when rows exist. It returns DBNull when every value in
                ' the column is null, and that case leaves the running sum at 0.
                If dtPerc.Rows.Count > 0 Then
                    dv = dtPerc.Compute("SUM(ImporteExento)", String.Empty)
                    If Not System.DBNull.Value.Equals(dv) Then
                        ImporteExento = CDec(dv)
                    End If
                    dv = dtPerc.Compute("SUM(ImporteGravado)", String.Empty)
                    If Not System.DBNull.Value.Equals(dv) Then
                        ImporteGravado = CDec(dv)
                    End If
                End If
                'Importe
                'TipoDeduccion
                Dim ImporteISR As Decimal = 0D
                If dtDeduc.Rows.Count > 0 Then
                    ' Sums Importe only for deductions whose TipoDeduccion is in the quoted list
                    ' built above.
                    dv = dtDeduc.Compute("SUM(Importe)", $"TipoDeduccion in ({condicion})")
                    If Not System.DBNull.Value.Equals(dv) Then
                        ' If the computed value cannot be parsed, TryParse sets ImporteISR to 0
                        ' and the total is returned without any deduction.
                        Decimal.TryParse(dv, ImporteISR)
                    End If
                End If
                Return (ImporteExento + ImporteGravado) - ImporteISR
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Builds one row per month from January to December with net total, net exempt and an ISR
        ''' figure. It attaches detail tables through DataRelations and sends the month table
        ''' through the callback. Failures are reported as ERROR events instead of being thrown.
        ''' </summary>
        Public Sub GetTotalNominaMesual(CallBack As CLS_BackgroundCallBack, RFC As String, Ejercicio As Integer)
            Try

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Verificando", .MssgDet = "Consultando Datos"})

                Dim BAL_cfg As New CLS_NorberiaConfig_BAL
                Dim DAL_cfg As New CLS_ImportINomina_DAL

                ' The configuration is used only to test TypeImport before DetalleNominaMesv2 is
                ' called.
                Dim __NorberiaConfig As CLS_NorberiaConfig_INFO = BAL_cfg.GetConfig()

                ' The DAL result must hold three tables in this order: concept amounts, deduction
                ' lines, and the lines summed as ORD.
                Dim pds As DataSet = CType(DetalleVisorDAL.GetConceptos(RFC, Ejercicio), DataSet)
                Dim DtConceptos = pds.Tables(0)
                Dim DTORDs = pds.Tables(1)
                Dim DTISRs = pds.Tables(2)

                Dim dtCondicion = DetalleVisorDAL.GetCondicion(5)
                Dim dtCondicionISR = DetalleVisorDAL.GetCondicion(8)

                ' Sums exempt and taxed amounts per FechaPago. FechaPago is later compared with
                ' month numbers 1 to 12, so it must hold the month number. Field(Of Double) throws
                ' when a value is DBNull or not stored as Double.
                Dim NominaPorMes = (From row In DtConceptos
                                    Group row By dateGroup = New With {Key .FechaPago = row("FechaPago")} Into Group
                                    Select dateGroup.FechaPago,
                                        ImporteExento = Group.Sum(Function(x) x.Field(Of Double)("ImporteExento")),
                                        ImporteGravado = Group.Sum(Function(x) x.Field(Of Double)("ImporteGravado")))

                ' Per month, the sum of deductions of type "002". These rows fill the ISR table.
                Dim DetPercepcion = (From row In DTORDs
                                     Group row By dateGroup = New With {Key .FechaPago = row("FechaPago"), Key .TipoDeduccion = row("TipoDeduccion")} Into Group
                                     Where dateGroup.TipoDeduccion = "002"
                                     Select dateGroup.FechaPago, dateGroup.TipoDeduccion,
                                         Importe = Group.Sum(Function(x) x.Field(Of Double)("Importe")))


                ' The same "002" sums split further by Clave and Concepto. TipoRegimen is part of
                ' the grouping key but not of the output, so one Clave/Concepto pair can appear as
                ' several rows in a month.
                Dim DetPercepcionVigenciaNorbeRia = (From row In DTORDs
                                                   Group row By dateGroup = New With {Key .FechaPago = row("FechaPago"), Key .TipoDeduccion = row("TipoDeduccion"),
                                                       Key .Clave = row("Clave"), Key .Concepto = row("Concepto"), Key .TipoRegimen = row("TipoRegimen")} Into Group
                                                   Where dateGroup.TipoDeduccion = "002"
                                                   Select dateGroup.FechaPago, dateGroup.Clave, dateGroup.Concepto,
                                                       Importe = Group.Sum(Function(x) x.Field(Of Double)("Importe")))

                Dim Nomina = New DataTable()
                Dim ColumIdMes = New DataColumn("IdMes")
                ColumIdMes.DataType = Type.GetType("System.Int32")
                Nomina.Columns.Add(ColumIdMes)
                ' TipoDeduccion and Importe are added without a DataType, so they are String
                ' columns and Importe is stored as text. Only IdMes is typed, as Int32, to match
                ' ENC for the relation.
                Nomina.Columns.Add("TipoDeduccion")
                Nomina.Columns.Add("Importe")
                For Each Item As Object In DetPercepcion.ToList()
                    Nomina.Rows.Add(Item.FechaPago, Item.TipoDeduccion, Item.Importe)
                Next
                Dim Nomina1 = New DataTable()
                Dim ColumIdMes1 = New DataColumn("IdMes")
                ColumIdMes1.DataType = Type.GetType("System.Int32")
                Nomina1.Columns.Add(ColumIdMes1)
                Nomina1.Columns.Add("Clave")
                Nomina1.Columns.Add("Concepto")
                Nomina1.Columns.Add("Importe")
                For Each Item As Object In DetPercepcionVigenciaNorbeRia.ToList()
                    Nomina1.Rows.Add(Item.FechaPago, Item.Clave, Item.Concepto, Item.Importe)
                Next

                Dim vn = DetPercepcion.ToList()
                ' The array is sized to the number of comma-separated parts of condition list 5,
                ' which holds the deduction types for the ordinary figure.
                Dim Condicion(dtCondicion.Rows(0)("Condicion").ToString().Split(CChar(",")).Count - 1) As String

                Dim idx = 0
                For Each _condicionSeparada In dtCondicion.Rows(0)("Condicion").ToString().Split(CChar(","))
                    Condicion(idx) = _condicionSeparada
                    idx = idx + 1
                Next

                ' Per month, the sum of deductions whose type is in condition list 5; this becomes
                ' isrOrdinario.
                Dim det_isr = (From row In DTORDs
                               Where Condicion.Contains(row("TipoDeduccion"))
                               Group row By dateGroup = New With {Key .FechaPago = row("FechaPago")} Into Group
                               Select dateGroup.FechaPago,
                                   Importe = Group.Sum(Function(x) x.Field(Of Double)("Importe")))

                Dim CondicionISR(dtCondicionISR.Rows(0)("Condicion").ToString().Split(CChar(",")).Count - 1) As String

                idx = 0
                For Each _condicionSeparada In dtCondicionISR.Rows(0)("Condicion").ToString().Split(CChar(","))
                    CondicionISR(idx) = _condicionSeparada
                    idx = idx + 1
                Next
                ' Per month, the sum of deductions whose type is in condition list 8; this becomes
                ' isrComplemento.
                Dim det_isr_complemento = (From row In DTORDs
                                           Where CondicionISR.Contains(row("TipoDeduccion"))
                                           Group row By dateGroup = New With {Key .FechaPago = row("FechaPago")} Into Group
                                           Select dateGroup.FechaPago,
                                               Importe = Group.Sum(Function(x) x.Field(Of Double)("Importe")))

                ' A fixed pair of codes, the same pair GetISR filters on.
                Dim Condicion_Complemento = New String() {"002", "101"}

                Dim DetPercepcionComplemento = (From row In DTORDs
                                                Where Condicion_Complemento.Contains(row("TipoDeduccion"))
                                                Group row By dateGroup = New With {Key .FechaPago = row("FechaPago")} Into Group
                                                Select dateGroup.FechaPago,
                                                    Importe = Group.Sum(Function(x) x.Field(Of Double)("Importe")))

                ' Per month, the sum of every line in the third table, with no type filter; this
                ' becomes ImporteOrd.
                Dim ORD = (From row In DTISRs
                           Group row By dateGroup = New With {Key .FechaPago = row("FechaPago")} Into Group
                           Select dateGroup.FechaPago,
                               Importe = Group.Sum(Function(x) x.Field(Of Double)("Importe")))

                ' The month table, later named ENC. IdMes is Int32 so that it can be related to
                ' the IdMes columns of the child tables.
                Dim Table = New DataTable("Nomina")

                Table.Columns.Add("Mes")
                Dim Colum = New DataColumn("TotalNomina")
                Colum.DataType = Type.GetType("System.Decimal")
                Table.Columns.Add(Colum)
                Colum = New DataColumn("TotalExento")
                Colum.DataType = Type.GetType("System.Decimal")
                Table.Columns.Add(Colum)
                Colum = New DataColumn("TotalISR")
                Colum.DataType = Type.GetType("System.Decimal")
                Table.Columns.Add(Colum)
                Colum = New DataColumn("IdMes")
                Colum.DataType = Type.GetType("System.Int32")
                Table.Columns.Add(Colum)

                Dim meses() As String = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}

                Dim Index As Integer = 1
                Dim NewRow As DataRow
                Dim ImporteExentoMes As Double = 0D
                Dim ImporteGravadoMes As Double = 0D
                Dim isrOrdinario As Double = 0D
                Dim isrComplemento As Double = 0D
                Dim ImporteOrd As Double = 0D
                Dim ImporteComplemento As Double = 0D
                Dim IdMes As Integer = 0
                ' For each month, each figure starts at 0 and takes the matching group's sum if
                ' that month has one. A month missing from a grouping keeps 0.
                For Each mes As String In meses

                    IdMes = IdMes + 1
                    NewRow = Table.NewRow()
                    ImporteExentoMes = 0D
                    ImporteGravadoMes = 0D
                    ' Index and IdMes both run 1 to 12 together, so the inner check matches
                    ' whatever the Where selected. Each grouping is keyed by FechaPago alone, so a
                    ' month has at most one group.
                    For Each nomi In NominaPorMes.Where(Function(x) x.FechaPago = IdMes)
                        If nomi.FechaPago = Index Then
                            ImporteExentoMes = nomi.ImporteExento
                            ImporteGravadoMes = nomi.ImporteGravado
                            Exit For
                        End If
                    Next
                    isrOrdinario = 0D
                    For Each row In det_isr.Where(Function(x) x.FechaPago = IdMes)
                        If row.FechaPago = Index Then
                            isrOrdinario = row.Importe
                            Exit For
                        End If
                    Next
                    isrComplemento = 0D
                    For Each row In det_isr_complemento.Where(Function(x) x.FechaPago = IdMes)
                        If row.FechaPago = Index Then
                            isrComplemento = row.Importe
                        End If
                    Next
                    ImporteComplemento = 0D
                    For Each row In DetPercepcionComplemento.Where(Function(x) x.FechaPago = IdMes)
                        If row.FechaPago = Index Then
                            ImporteComplemento = row.Importe
                        End If
                    Next
                    ImporteOrd = 0D
                    For Each row In ORD.Where(Function(x) x.FechaPago = IdMes)
                        If row.FechaPago = Index Then
                            ImporteOrd = row.Importe
                        End If
                    Next
                    NewRow("Mes") = mes
                    NewRow("IdMes") = IdMes
                    ' For example, exempt 1000, taxed 9000 and isrOrdinario 1200 give TotalNomina
                    ' 8800. With isrComplemento 300, TotalExento is 700; with ImporteComplemento
                    ' 1500 and ImporteOrd 1400, TotalISR is 100.
                    NewRow("TotalNomina") = ImporteGravadoMes + ImporteExentoMes - isrOrdinario
                    NewRow("TotalExento") = ImporteExentoMes - isrComplemento
                    NewRow("TotalISR") = ImporteComplemento - ImporteOrd
                    Table.Rows.Add(NewRow)
                    Index = Index + 1
                Next

                ' Called before Ejercicio can be reset below, so it always receives the requested
                ' year.
                Dim DetalleMesAll As DataTable = DetalleVisorDAL.DetalleMes(RFC, Ejercicio)

                ' When the import type is CATALOGOSAT, DetalleNominaMesv2 receives year 0 instead
                ' of the requested one.
                If __NorberiaConfig.TypeImport.Equals("CATALOGOSAT") Then
                    Ejercicio = 0
                End If
                Dim DetalleNominaMes As DataTable = DetalleVisorDAL.DetalleNominaMesv2(RFC, Ejercicio)

                ' These names are used by the ds.Tables lookups that build the relations below.
                Nomina.TableName = "ISR"
                Nomina1.TableName = "ISRDETALLE"
                DetalleNominaMes.TableName = "DETNOMINA"
                DetalleMesAll.TableName = "DET"
                Table.TableName = "ENC"


                Dim ds = New DataSet
                ds.Tables.Add(Table)
                ds.Tables.Add(DetalleMesAll)
                ds.Tables.Add(DetalleNominaMes)
                ds.Tables.Add(Nomina)
                ds.Tables.Add(Nomina1)

                ' DataRelation needs parent and child columns of the same type. The DET and
                ' DETNOMINA tables from the DAL must therefore have IdMes as Int32, and matching
                ' Tipo and ClaveSat types.
                Dim REL_MES() As DataColumn = {ds.Tables("ENC").Columns("IdMes")}
                Dim REL_MES_DET() As DataColumn = {ds.Tables("DET").Columns("IdMes")}

                Dim REL_MES_ISR() As DataColumn = {ds.Tables("ISR").Columns("IdMes")}
                Dim REL_MES_ISR_DETALLE() As DataColumn = {ds.Tables("ISRDETALLE").Columns("IdMes")}

                Dim REL_MES_DETALLE() As DataColumn = {ds.Tables("DET").Columns("IdMes"), ds.Tables("DET").Columns("Tipo"), ds.Tables("DET").Columns("ClaveSat")}
                Dim REL_MES_DETNOMINA() As DataColumn = {ds.Tables("DETNOMINA").Columns("IdMes"), ds.Tables("DETNOMINA").Columns("Tipo"), ds.Tables("DETNOMINA").Columns("ClaveSat")}

                Dim REL_MES_ISR_NOMINA() As DataColumn = {ds.Tables("ISR").Columns("IdMes")}

                ' Relations are created without constraints, so repeated keys and child rows
                ' without a parent are accepted.
                ds.Relations.Add("Desglose SAT", REL_MES, REL_MES_DET, False)
                ds.Relations.Add("Desglose SAT ISR", REL_MES, REL_MES_ISR, False)

                ' DETNOMINA hangs under DET on the three-column key of month, Tipo and ClaveSat,
                ' not under ENC directly.
                ds.Relations.Add("Desglose Conceptos NOMINA", REL_MES_DETALLE, REL_MES_DETNOMINA, False)
                ds.Relations.Add("Desglose Conceptos ISR NOMINA", REL_MES_ISR_NOMINA, REL_MES_ISR_DETALLE, False)

                ' Tables(0) is ENC. A receiver reaches DET, ISR, DETNOMINA and ISRDETALLE through
                ' the relations of its DataSet.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .Obj = ds.Tables(0)})
            Catch ex As Exception
                ' This method puts the message in MssgError, whereas LoadDetalleVisorNomina uses
                ' MssgDet.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Returns the deductions of type 002 and 101 minus the total of other payments. For
        ''' example, 1500 − 200 = 1300. An empty or all-null table counts as 0, and so does a value
        ''' TryParse rejects.
        ''' </summary>
        Public Function GetISR(RFC As String, Periodo As Integer) As Decimal
            Try
                Dim dtOtherPayments = DetalleVisorDAL.GetOtrosPagos(RFC, Periodo)
                Dim dtDeduc = DetalleVisorDAL.GetDeduccion(RFC, Periodo)

                Dim dv As Object = Nothing
                Dim isrOtrosPagos As Decimal = 0D
                If dtOtherPayments.Rows.Count > 0 Then
                    dv = dtOtherPayments.Compute("SUM(Importe)", String.Empty)
                    If Not System.DBNull.Value.Equals(dv) Then
                        Decimal.TryParse(dv, isrOtrosPagos)
                    End If

                End If
                'Importe
                'TipoDeduccion
                Dim ImporteISR As Decimal = 0D
                If dtDeduc.Rows.Count > 0 Then
                    ' The same fixed pair as Condicion_Complemento in GetTotalNominaMesual; unlike
                    ' GetTotalNomina, it is not read from the condition table.
                    dv = dtDeduc.Compute("SUM(Importe)", "TipoDeduccion In ('002','101')")
                    If Not System.DBNull.Value.Equals(dv) Then
                        Decimal.TryParse(dv, ImporteISR)
                    End If
                End If
                Return ImporteISR - isrOtrosPagos
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try

        End Function

        ''' <summary>
        ''' Passes through to the DAL, keeping only the message text on failure.
        ''' </summary>
        Public Function GetPercepciones(RFC As String, Periodo As Integer) As DataTable
            Try
                Return DetalleVisorDAL.GetPercepciones(RFC, Periodo)
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Returns the DAL's deduction lines for one RFC and period. GetTotalNomina and GetISR sum
        ''' this same data.
        ''' </summary>
        Public Function GetDeduccion(RFC As String, Periodo As Integer) As DataTable
            Try
                Return DetalleVisorDAL.GetDeduccion(RFC, Periodo)
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Returns the DAL's other-payment lines. GetISR subtracts their Importe total from the ISR
        ''' figure.
        ''' </summary>
        Public Function GetOtrosPagos(RFC As String, Periodo As Integer) As DataTable
            Try
                Return DetalleVisorDAL.GetOtrosPagos(RFC, Periodo)
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Calls the DAL's DetalleMes with a month as the third argument, narrowing it to one
        ''' month. GetTotalNominaMesual calls it with only the RFC and year.
        ''' </summary>
        Public Function GetDetalle(RFC As String, Periodo As Integer, Mes As Integer) As DataTable
            Try
                Return DetalleVisorDAL.DetalleMes(RFC, Periodo, Mes)
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function
    End Class
End Namespace
