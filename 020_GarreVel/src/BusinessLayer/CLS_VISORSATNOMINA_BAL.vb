' Builds the eBook structure and field template for a payroll viewer book, imports a spreadsheet
' of payroll concepts into that book, and assembles DataSets of related header and detail tables
' for display. Every data call goes through the CLS_VisorSatNomina_DAL instance that the
' constructor creates and all instance methods share. An import runs GetDataExcel, which calls
' GetDataInfo, which calls GetDataOfExcel. It then takes a new Bitacora number, deletes the
' existing rows for the sheet's RFC and Periodo, and inserts the books. The background methods
' signal progress through the callback: INIT first, then LOADDATA or FIN, or ERROR where they
' catch failures themselves.
Imports System.IO
Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports System.Data.SqlClient
Imports GarreVel.DataLayer
Imports System.Text.RegularExpressions
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace BusinessLayer
Public Class CLS_VISORSATNOMINA_BAL

    Public Const m_BookDescription As String = ""
    ''' <summary>
    ''' Sets the template Version in both book structures, so both books share one template version.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.7"
    ''' <summary>
    ''' Doubles as the header table name, and with "Det" appended as the detail table name, for the
    ''' book built by GetBookStructure and filled by GetDataExcel.
    ''' </summary>
    Public Const BookName As String = "DetalleVisorSATNomina"
    ''' <summary>
    ''' Used only for the book info in GetBookStructureNomina; that method's template still takes
    ''' its description from BookName.
    ''' </summary>
    Public Const BookNameNomina As String = "DetalleVisorNomina"
    ''' <summary>
    ''' Created once in the constructor; every DAL call in this class goes through this instance.
    ''' </summary>
    Dim DetalleVisorDAL As CLS_VisorSatNomina_DAL

    ''' <summary>
    ''' Builds the same structure as GetBookStructure, but the book info names and tables come from
    ''' BookNameNomina. Both structures take their field list from GetTemplateFieldCollection. A
    ''' failure is rethrown with the prefix "GetBookStructure" and keeps the original as inner
    ''' exception.
    ''' </summary>
    Public Function GetBookStructureNomina(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure
        Dim l_BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure = Nothing
        Try
            Dim bookinfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With bookinfo
                .Description = BookNameNomina
                .Name = BookNameNomina
                .ModuleName = AssemblyName
                .HeaderTableName = BookNameNomina
                ' For example, "DetalleVisorNomina" becomes "DetalleVisorNominaDet".
                .DetailTableName = String.Format("{0}Det", BookNameNomina)
            End With
            Dim l_tempalte As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With l_tempalte
                .Description = BookName
                ' GetTemplateFieldCollection catches its own exceptions and returns Nothing, so in
                ' that case Fields is set to Nothing and no error reaches this Try.
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            ' The book info carries the table names, while the template carries the field layout
            ' and version. The fixed description text is stored as given.
            l_BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookinfo, "Book para el registro de ABCTrabajadores", l_tempalte)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return l_BookStructure
    End Function

    ''' <summary>
    ''' Builds the structure for the book that GetDataExcel fills: header table
    ''' DetalleVisorSATNomina and detail table DetalleVisorSATNominaDet.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure
        Dim l_BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure = Nothing
        Try
            Dim bookinfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With bookinfo
                .Description = BookName
                .Name = BookName
                .ModuleName = AssemblyName
                .HeaderTableName = BookName
                .DetailTableName = String.Format("{0}Det", BookName)
            End With
            Dim l_tempalte As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With l_tempalte
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            l_BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookinfo, "Book para el registro de ABCTrabajadores", l_tempalte)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return l_BookStructure
    End Function

    ''' <summary>
    ''' Returns 19 editable fields stacked in one column at X = 5, in this order: Concepto, Total,
    ''' the twelve month names, RFC, Periodo, Bitacora, Clave and Dependencia. Their FieldName
    ''' values are the column names GetDataExcel writes into each book row.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim FieldsCollection As CLS_Template_Field_Collection
        Try
            FieldsCollection = New CLS_Template_Field_Collection
            ' This first instance is never added; each block below replaces it with a fresh object
            ' before filling it.
            Dim tempField As New CLS_Template_Fields


            ' Row starts at 20 and grows by 20 for each field, and TabIndex starts at 5 and grows
            ' by 5. So the nineteenth field, Dependencia, sits at Y = 20 + 18 × 20 = 380 with tab
            ' index 5 + 18 × 5 = 95.
            Dim Row As Integer = 20
            Dim RowSum As Integer = 20
            Dim TabIndex As Integer = 5
            Dim TabIndexSum As Integer = 5

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Concepto"
                .FieldName = "Concepto"
                ' Concepto and RFC are the only TEXTO fields; all the others are NUMERO.
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            ' Advancing only after Add gives each field its own row and tab stop.
            Row += RowSum
            TabIndex += TabIndexSum


            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Total"
                .FieldName = "Total"
                ' Total holds a stored value. GetDataExcel fills it from the sheet, or from the
                ' sum of the months when the sheet gives 0.
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Enero"
                .FieldName = "Enero"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Febrero"
                .FieldName = "Febrero"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Marzo"
                .FieldName = "Marzo"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Abril"
                .FieldName = "Abril"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Mayo"
                .FieldName = "Mayo"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Junio"
                .FieldName = "Junio"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Julio"
                .FieldName = "Julio"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Agosto"
                .FieldName = "Agosto"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Septiembre"
                .FieldName = "Septiembre"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Octubre"
                .FieldName = "Octubre"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Noviembre"
                .FieldName = "Noviembre"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Diciembre"
                .FieldName = "Diciembre"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "RFC"
                .FieldName = "RFC"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Periodo"
                .FieldName = "Periodo"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Bitacora"
                .FieldName = "Bitacora"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Clave"
                .FieldName = "Clave"
                .FieldType = "NUMERO"
                ' Clave and Dependencia get length 10, where the other fields get 500.
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            FieldsCollection.Add(tempField)
            Row += RowSum
            TabIndex += TabIndexSum

            tempField = New CLS_Template_Fields
            With tempField
                .Coord_X = 5
                .Coord_Y = Row
                .Description = "Dependencia"
                .FieldName = "Dependencia"
                .FieldType = "NUMERO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = TabIndex
                .Width = 112
            End With
            ' The last field needs no further step, so Row and TabIndex are left as they are.
            FieldsCollection.Add(tempField)


            Return FieldsCollection
        Catch ex As Exception
        End Try
        ' Reached only when an exception was swallowed above, so callers receive Nothing rather
        ' than a partial collection.
        Return Nothing
    End Function

    ''' <summary>
    ''' The DAL instance created here is the only one this class uses. None of the data methods work
    ''' until it exists.
    ''' </summary>
    Public Sub New()
        DetalleVisorDAL = New CLS_VisorSatNomina_DAL
    End Sub

    ''' <summary>
    ''' Delegates creation of a stored procedure to the DAL and passes any failure on to the caller.
    ''' </summary>
    Public Sub CreateProcedureDetalleNomina()
        Try
            DetalleVisorDAL.CreateProcedureDetalleVisor()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Declared without a return type and without a Return, so it returns Nothing as Object after
    ''' the DAL call.
    ''' </summary>
    Public Function CreateProcedureDetalleXConceptoNomina()
        Try
            DetalleVisorDAL.CreateProcedureDetalleXconceptoNomVisor()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs two stored procedures with the same RFC, year and Clave parameters, puts the results in
    ''' one DataSet as ENC and DET, and links them. It then hands the ENC table to the callback,
    ''' where the detail is reachable through the table's DataSet and child relation. Failures are
    ''' rethrown; this method fires no ERROR step.
    ''' </summary>
    Public Sub GetDetalleVisorNomina(ByVal CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack, ByVal RFC As String, ByVal Ejercio As Integer, ByVal Clave As Integer)
        Try
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                               .StepCustom = "INIT",
                               .MssgGral = "Verificando",
                               .MssgDet = "Consultando Datos"})
            ' The one Hashtable is passed to both procedures, so both see identical @RFC, @ANIO
            ' and @CLAVE values.
            Dim pars As New Hashtable
            pars.Add("@RFC", RFC)
            pars.Add("@ANIO", Ejercio)
            pars.Add("@CLAVE", Clave)
            ' Both queries pass the same 99999 final argument; LoadDetalleVisorNomina calls the
            ' helper without it.
            Dim dt As DataTable = SqlHelper.GetTableFromStoredProcedure("usp_RPT_REPDETALLEVISOR", pars, CONFIG.SystemConnectionString, 99999)
            Dim DtConceptos As DataTable = SqlHelper.GetTableFromStoredProcedure("usp_RPT_REPDETALLEXCONCEPTONOMINAVISOR", pars, CONFIG.SystemConnectionString, 99999)

            ' The names must be set before the relation is built, because the key columns are
            ' looked up by these table names.
            dt.TableName = "ENC"
            DtConceptos.TableName = "DET"

            Dim ds As New DataSet
            ds.Tables.Add(dt)
            ds.Tables.Add(DtConceptos)

            ' Dim pk(1) creates two slots, indexes 0 and 1, giving a composite key of TIPO plus
            ' CLAVESAT on each side.
            Dim pk(1) As DataColumn
            pk(0) = ds.Tables("ENC").Columns("TIPO")
            pk(1) = ds.Tables("ENC").Columns("CLAVESAT")
            Dim fk(1) As DataColumn
            fk(0) = ds.Tables("DET").Columns("TIPO")
            fk(1) = ds.Tables("DET").Columns("CLAVESAT")
            ' With createConstraints False, the header pair need not be unique, and detail rows
            ' without a matching header do not throw.
            ds.Relations.Add("Desglose Conceptos Nómina", pk, fk, False)

            ' Only dt is sent. Because it now belongs to ds, a consumer can reach DET through
            ' dt.DataSet or dt.ChildRelations.
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                               .StepCustom = "LOADDATA",
                               .TableValue = dt})
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the calculation procedure for one RFC and Periodo. The shape of the result decides the
    ''' outcome: more than one column fires FIN; a single column is read as an error text in "Res";
    ''' no rows is an error. Every failure, including the procedure call itself, is reported as an
    ''' ERROR step with the message in MssgDet, and the function always returns Nothing.
    ''' </summary>
    Public Function LoadDetalleVisorNomina(ByVal CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack, ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim pars As New Hashtable
            pars.Add("@RFC", RFC)
            pars.Add("@PERIODO", Periodo)
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                               .StepCustom = "INIT",
                               .MssgGral = "Vericando Conceptos Visor",
                               .MssgDet = "Este proceso puede demorar varios minutos."})
            Dim dt As DataTable = SqlHelper.GetTableFromStoredProcedure("usp_RPT_CALCULAVISORNOMINA", pars, CONFIG.SystemConnectionString)
            ' Example: a one-row, one-column result whose Res reads "No data" produces an ERROR
            ' step with that text. A one-row result with several columns produces FIN.
            If dt.Rows.Count > 0 Then
                If dt.Columns.Count > 1 Then
                    CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                                       .StepCustom = "FIN"})
                Else
                    Throw New Exception(dt.Rows(0)("Res").ToString)
                End If
            Else
                Throw New Exception("Error")
            End If
        Catch ex As Exception
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                               .StepCustom = "ERROR",
                               .MssgGral = "Error",
                               .MssgDet = ex.Message})
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Thin pass-through to the DAL. A failure is rethrown as a new exception carrying only the
    ''' message, with no inner exception.
    ''' </summary>
    Public Function GetData(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim dt As DataTable
            dt = DetalleVisorDAL.GetData(RFC, Periodo)
            Return dt
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Computes the next log number as the first row's Bitacora plus 1, or 1 when the DAL returns
    ''' no rows. For example, a stored 41 gives 42. A DBNull in that cell makes Convert.ToInt32
    ''' throw, and the exception is rewrapped.
    ''' </summary>
    Public Function GetIdBitacora() As Integer
        Try
            Dim dt As DataTable
            dt = DetalleVisorDAL.GetIdBitacora
            Dim Bitacora As Integer = 1
            If dt.Rows.Count > 0 Then
                Bitacora = Convert.ToInt32(dt.Rows(0)("Bitacora")) + 1
            End If
            Return Bitacora
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Imports one spreadsheet into two books. Each non-blank sheet row becomes a detail row in the
    ''' main book and a row in ConceptosVisorSat. A blank Concepto ends a group. The first concept
    ''' after a blank is looked up among catalog parents and records the current folio. Later
    ''' concepts in the group are looked up among catalog children and store that folio as their
    ''' link. Existing data for the sheet's RFC and Periodo is deleted only after all rows are
    ''' built, and then both books are inserted.
    ''' </summary>
    Public Sub GetDataExcel(ByVal FullName As String)
        ' Declared outside the Try so the error message can report how many sheet rows had been
        ' reached when the failure happened.
        Dim count As Integer = 0
        Try
            Dim data As DataSet
            Dim dtConceptos As DataTable
            Dim dt, dtExcel, dtExcelPadres As DataTable
            Dim dr() As DataRow
            Dim ListBook As List(Of CLS_StructureBook_BAL)
            Dim Book As CLS_StructureBook_BAL
            Dim BookConcepto As CLS_StructureBook_BAL
            Dim StructureBookBAL As CLS_StructureBook_BAL
            Dim Bitacora As Integer
            Dim RFC As String
            Dim Periodo As Integer
            Dim UseConcepto As Boolean
            Dim ConFolio As Integer

            data = GetDataInfo(FullName)
            ' Table 0 is the cleaned sheet from GetDataInfo: its first column is Concepto and the
            ' rest are named from the sheet's header row.
            dtExcel = data.Tables(0)

            dtConceptos = DetalleVisorDAL.GetConceptosCat
            ' The catalog is split into parent rows, with a null Padre, and child rows.
            ' CopyToDataTable throws when a filter matches no rows, so a catalog with no parents
            ' or no children stops the import.
            dtExcelPadres = dtConceptos.Select(String.Format("{0} is null ", "Padre")).CopyToDataTable()
            dt = dtConceptos.Select(String.Format("not {0} is null ", "Padre")).CopyToDataTable()
            dr = Nothing

            ListBook = New List(Of CLS_StructureBook_BAL)

            ' Both books are created here and later inserted together. Find returns the instance
            ' just added, so Book and BookConcepto point into ListBook.
            ListBook.Add(New CLS_StructureBook_BAL(BookName, 1))
            Book = ListBook.Find(Function(item) item.BookName = BookName)

            ListBook.Add(New CLS_StructureBook_BAL("ConceptosVisorSat", 1))
            BookConcepto = ListBook.Find(Function(item) item.BookName = "ConceptosVisorSat")

            ' One Bitacora number is taken up front and written into every row of this import.
            Bitacora = GetIdBitacora()
            ' The INFO table built by GetDataInfo holds exactly one row with the RFC and the
            ' four-character Periodo, which is converted here.
            RFC = data.Tables("INFO").Rows(0)("RFC")
            Periodo = data.Tables("INFO").Rows(0)("Periodo")
            UseConcepto = False
            ConFolio = 0

            For Each row As DataRow In dtExcel.Rows
                count += 1
                ' A blank or whitespace Concepto adds nothing to either book; it only resets the
                ' grouping state in the Else branch.
                If Not String.IsNullOrWhiteSpace(row("Concepto").ToString) Then
                    Dim InfoRow As DataRow = Book.Data.NewRow
                    Dim sub_InfoRow As DataRow = BookConcepto.Data.NewRow

                    ' True only for the first concept after the start of the sheet or after a
                    ' blank row; that row opens a new group.
                    If Not UseConcepto AndAlso ConFolio = 0 Then
                        sub_InfoRow("Concepto") = row("Concepto").ToString.Trim
                        ' Captures BookConcepto.Fol_Act before this row is added, and every later
                        ' row in the group stores this value in Dependecia.
                        ConFolio = BookConcepto.Fol_Act
                        UseConcepto = True
                        ' Single quotes are doubled for the Select filter, so O'Neil is searched
                        ' as 'O''Neil'. Only the first catalog match is used, and a concept not in
                        ' the catalog simply leaves Clave and Dependencia unset.
                        dr = dtExcelPadres.Select(String.Format("Concepto ='{0}'", row("Concepto").ToString.Trim.Replace("'", "''")))
                        If dr.Length > 0 Then
                            InfoRow("Clave") = dr(0)("Clave").ToString
                            If Not String.IsNullOrWhiteSpace(dr(0)("Padre").ToString) Then
                                InfoRow("Dependencia") = dr(0)("Padre").ToString
                            End If
                        End If

                    Else

                        ' A follow-on row of the group. Its Clave and Dependencia come from the
                        ' child part of the catalog instead of the parent part.
                        sub_InfoRow("Concepto") = row("Concepto").ToString.Trim
                        sub_InfoRow("Dependecia") = ConFolio

                        dr = dt.Select(String.Format("Concepto ='{0}'", row("Concepto").ToString.Trim.Replace("'", "''")))
                        If dr.Length > 0 Then
                            InfoRow("Clave") = dr(0)("Clave").ToString
                            If Not String.IsNullOrWhiteSpace(dr(0)("Padre").ToString) Then
                                InfoRow("Dependencia") = dr(0)("Padre").ToString
                            End If
                        End If
                    End If

                    InfoRow("Concepto") = row("Concepto").ToString.Trim
                    ' Blank cells become 0. IIf evaluates both branches, and the chosen value is
                    ' stored as it came from the sheet.
                    InfoRow("Total") = IIf(Not String.IsNullOrWhiteSpace(row("Total").ToString), row("Total"), 0)
                    InfoRow("Enero") = IIf(Not String.IsNullOrWhiteSpace(row("Enero").ToString), row("Enero"), 0)
                    InfoRow("Febrero") = IIf(Not String.IsNullOrWhiteSpace(row("Febrero").ToString), row("Febrero"), 0)
                    InfoRow("Marzo") = IIf(Not String.IsNullOrWhiteSpace(row("Marzo").ToString), row("Marzo"), 0)
                    InfoRow("Abril") = IIf(Not String.IsNullOrWhiteSpace(row("Abril").ToString), row("Abril"), 0)
                    InfoRow("Mayo") = IIf(Not String.IsNullOrWhiteSpace(row("Mayo").ToString), row("Mayo"), 0)
                    InfoRow("Junio") = IIf(Not String.IsNullOrWhiteSpace(row("Junio").ToString), row("Junio"), 0)
                    InfoRow("Julio") = IIf(Not String.IsNullOrWhiteSpace(row("Julio").ToString), row("Julio"), 0)
                    InfoRow("Agosto") = IIf(Not String.IsNullOrWhiteSpace(row("Agosto").ToString), row("Agosto"), 0)
                    InfoRow("Septiembre") = IIf(Not String.IsNullOrWhiteSpace(row("Septiembre").ToString), row("Septiembre"), 0)
                    InfoRow("Octubre") = IIf(Not String.IsNullOrWhiteSpace(row("Octubre").ToString), row("Octubre"), 0)
                    InfoRow("Noviembre") = IIf(Not String.IsNullOrWhiteSpace(row("Noviembre").ToString), row("Noviembre"), 0)
                    InfoRow("Diciembre") = IIf(Not String.IsNullOrWhiteSpace(row("Diciembre").ToString), row("Diciembre"), 0)
                    ' Bitacora, RFC and Periodo are the same on every row of the import, which
                    ' lets DeleteFrom remove a whole RFC and Periodo set later.
                    InfoRow("Bitacora") = Bitacora
                    InfoRow("RFC") = RFC
                    InfoRow("Periodo") = Periodo

                    sub_InfoRow("Bitacora") = Bitacora
                    sub_InfoRow("RFC") = RFC
                    sub_InfoRow("Periodo") = Periodo

                    ' When the sheet's Total is 0 or blank, the months are summed instead. For
                    ' example, Enero 100, Febrero 50 and the rest 0 give Total 150. A zero or
                    ' negative sum leaves Total at 0.
                    If InfoRow("Total") = 0 Then

                        Dim total As Decimal = 0
                        total = InfoRow("Enero") + InfoRow("Febrero") + InfoRow("Marzo") + InfoRow("Abril") +
                            InfoRow("Mayo")
                        total = total + InfoRow("Junio") + InfoRow("Julio") + InfoRow("Agosto") + InfoRow("Septiembre") + InfoRow("Octubre")
                        total = total + InfoRow("Noviembre") + InfoRow("Diciembre")
                        If total > 0 Then
                            InfoRow("Total") = total
                        End If
                    End If


                    ' Both rows are added only after they are fully built, so each main-book row
                    ' has a concept row from the same sheet row.
                    BookConcepto.AddRow(sub_InfoRow)
                    Book.AddRow(InfoRow)
                Else
                    ' Resetting both values makes the next non-blank concept start a new group
                    ' with a fresh folio.
                    UseConcepto = False
                    ConFolio = 0

                End If
            Next

            ' The delete runs only after every row was built without error, and the new books are
            ' inserted right after it, so a re-import replaces the earlier data for that RFC and
            ' Periodo.
            DeleteFrom(RFC, Periodo)
            StructureBookBAL = New CLS_StructureBook_BAL
            StructureBookBAL.InsertBook(ListBook)

        Catch ex As Exception
            ' The message ends with count, the 1-based sheet row being processed when the
            ' exception was thrown, or the last row if a later step failed.
            Throw New Exception(String.Format("GetDataExcel:{0} - {1}", ex.Message, count))
        End Try
    End Sub
    ''' <summary>
    ''' Removes the stored rows for one RFC and Periodo through the DAL, adding the prefix
    ''' "DeleteFrom:" to any error message.
    ''' </summary>
    Public Sub DeleteFrom(ByVal RFC As String, ByVal Periodo As Integer)
        Try
            DetalleVisorDAL.DeleteFrom(RFC, Periodo)
        Catch ex As Exception
            Throw New Exception(String.Format("DeleteFrom:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Reads the sheet and converts a fixed layout into a table. Periodo is the last four
    ''' characters of row 0, Column_4. RFC comes from row 6, Column_11. Row 8 supplies the column
    ''' headers. The top ten rows are then dropped and five leading columns removed. The result is
    ''' returned with an added one-row INFO table.
    ''' </summary>
    Public Function GetDataInfo(ByVal FullName As String) As DataSet
        Try
            Dim dtInfo As DataSet
            dtInfo = GetDataOfExcel(FullName)

            Dim dt As DataTable = New DataTable("INFO")
            dt.Columns.Add("RFC")
            dt.Columns.Add("Periodo")

            Dim tmPeriodo As String
            Dim row As DataRow = dt.NewRow()
            tmPeriodo = dtInfo.Tables(0).Rows(0)("Column_4").ToString.Trim
            ' Example: a cell reading "ABC 1234" gives "1234". Text shorter than four characters
            ' makes Substring throw.
            tmPeriodo = tmPeriodo.Substring(tmPeriodo.Length - 4)
            row("RFC") = dtInfo.Tables(0).Rows(6)("Column_11")
            row("Periodo") = tmPeriodo
            dt.Rows.Add(row)
            dtInfo.Tables.Add(dt)

            Dim count As Integer = 0
            Dim found As Boolean = False
            ' For each column, the cell at row index 8, the ninth row, becomes the column name
            ' when it is not null or blank; the cell is then cleared. A header repeated in two
            ' columns makes the rename throw, because column names in a table must be unique.
            For Each col As DataColumn In dtInfo.Tables(0).Columns
                found = True
                count = 0
                For Each row1 As DataRow In dtInfo.Tables(0).Rows
                    If count = 8 Then
                        If row1(col) IsNot DBNull.Value AndAlso Not String.IsNullOrWhiteSpace(row1(col).ToString) Then
                            col.ColumnName = row1(col).ToString
                            row1(col) = String.Empty
                            found = False
                        End If
                    End If
                    count += 1
                Next
            Next


            count = 0
            ' Deleting Rows(0) ten times removes the rows at indexes 0 to 9, including the header
            ' row, when each Delete takes the row out of the collection, which is the case for
            ' rows still in the Added state.
            For i As Integer = 0 To 9
                dtInfo.Tables(0).Rows(0).Delete()
            Next


            ' Indexes shift after each removal. From columns c0 to c6 onward, this removes c0, c1,
            ' c3, c4 and c5, leaving c2 followed by c6 and later. The later columns must carry the
            ' headers Total and the month names that GetDataExcel reads.
            dtInfo.Tables(0).Columns.RemoveAt(0)
            dtInfo.Tables(0).Columns.RemoveAt(0)
            dtInfo.Tables(0).Columns.RemoveAt(1)
            dtInfo.Tables(0).Columns.RemoveAt(1)
            dtInfo.Tables(0).Columns.RemoveAt(1)


            ' The surviving first column, originally index 2, is renamed Concepto no matter what
            ' header row 8 gave it.
            dtInfo.Tables(0).Columns(0).ColumnName = "Concepto"


            Return dtInfo
        Catch ex As Exception
            Throw New Exception(String.Format("GetDataInfo:{0}", ex.Message))
        End Try
    End Function

    Public Function GetDataOfExcel(ByVal Path As String) As DataSet
        Try
            Dim file As FileInfo

            file = New FileInfo(Path)

            ' Equals here compares ordinally, so only a lowercase ".xls" extension takes the first
            ' reader; ".XLS" and ".xlsx" go to the second.
            If file.Extension.Equals(".xls") Then
                Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(Path)
            Else
                Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetDataOfExcel(Path)
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("GetDataToExcel:{0}", ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' Counts distinct employees: ToTable(True, "NumEmpleado") keeps one row for each distinct
    ''' value, so NumEmpleado values 7, 7 and 9 give 2.
    ''' </summary>
    Public Function GetNumTrab(ByVal RFC As String, ByVal Periodo As Integer) As Integer
        Try
            Dim dt As DataTable
            Dim count As Integer

            dt = DetalleVisorDAL.GetNumTrab(RFC, Periodo)
            Dim second = New DataView(dt)
            Dim third = second.ToTable(True, "NumEmpleado")
            count = third.Rows.Count
            Return count
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Adds up all exempt and taxed perception amounts, then subtracts the deductions whose
    ''' TipoDeduccion appears in the comma list of condition 5. For example, exempt 1000, taxed 4000
    ''' and matching deductions 500 give 4500.
    ''' </summary>
    Public Function GetTotalNomina(ByVal RFC As String, ByVal Periodo As Integer) As Decimal
        Try
            Dim dt, dtd As DataTable
            Dim CurTotal As Decimal
            Dim o As Object
            Dim TpercepEx, TpercepGra As Decimal
            Dim dtCondiciones As DataTable
            Dim sCondiciones As String() 'Arreglo de String
            Dim Condiciones As String
            Dim TdedImpo As Decimal
            Dim i As Integer

            dt = DetalleVisorDAL.GetPercepciones(RFC, Periodo)
            dtd = DetalleVisorDAL.GetDeduccion(RFC, Periodo)
            dtCondiciones = DetalleVisorDAL.GetCondicion(5)

            ' Reads the first row of the condition table, so an empty condition table throws here.
            ' The split pieces are not trimmed, so spaces after commas stay part of each code.
            ReDim sCondiciones(dtCondiciones.Rows(0)("Condicion").ToString.Split(",").Count - 1)
            i = 0
            Condiciones = String.Empty
            For Each Cond As String In dtCondiciones.Rows(0)("Condicion").ToString.Split(",")
                sCondiciones(i) = Cond
                ' Builds a quoted list for the IN filter, so the text "A,B" becomes 'A','B'.
                Condiciones += IIf(Condiciones.Length > 0, ",", "")
                Condiciones += String.Format("'{0}'", Cond)
                i = i + 1
            Next

            CurTotal = 0
            o = Nothing

            TpercepEx = 0
            TpercepGra = 0
            If dt.Rows.Count > 0 Then
                ' Compute returns DBNull when there is nothing to sum, which is why each result is
                ' checked before conversion.
                o = dt.Compute(String.Format("SUM({0})", "ImporteExento"), String.Empty)
                If Not DBNull.Value.Equals(o) Then
                    TpercepEx = CDec(o)
                End If

                o = dt.Compute(String.Format("SUM({0})", "ImporteGravado"), String.Empty)
                If Not DBNull.Value.Equals(o) Then
                    TpercepGra = CDec(o)
                End If
            End If

            TdedImpo = 0
            If dtd.Rows.Count > 0 Then
                ' Only deductions whose type is in the condition-5 list are summed. Types outside
                ' the list do not reduce the total.
                o = dtd.Compute(String.Format("SUM({0})", "Importe"), String.Format("{0} in ({1})", "TipoDeduccion", Condiciones))
                If Not DBNull.Value.Equals(o) Then
                    ' The sum goes through its string form. If TryParse fails, TdedImpo is set to
                    ' 0 and the deduction is ignored.
                    Decimal.TryParse(CStr(o), TdedImpo)
                End If
            End If

            CurTotal = TpercepEx + TpercepGra - TdedImpo
            Return CurTotal
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try


    End Function

    ''' <summary>
    ''' Builds twelve month rows for one RFC and year: net payroll, exempt and ISR figures computed
    ''' from perceptions, deductions and other payments grouped by FechaPago. These become the ENC
    ''' table, linked to month detail, payroll detail and deduction tables. ENC is sent with
    ''' LOADDATA. Any failure fires ERROR with the text in MssgError rather than MssgDet.
    ''' </summary>
    Public Sub GetTotalNominaMesual(ByVal CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack, ByVal RFC As String, ByVal Ejercicio As Integer)
        Try
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                                .StepCustom = "INIT",
                                .MssgGral = "Verificando",
                                .MssgDet = "Consultando Datos"})

            Dim NorberiaConfigBAL As CLS_NorberiaConfig_BAL
            Dim DetalleImportarINomina As DataLayer.CLS_ImportINomina_DAL
            Dim InfoConfiguracion As EntityObjects.CLS_NorberiaConfig_INFO
            Dim data As DataSet
            Dim dtPercepciones, dtDeducciones, dtOtrosPagos As DataTable

            NorberiaConfigBAL = New CLS_NorberiaConfig_BAL
            DetalleImportarINomina = New DataLayer.CLS_ImportINomina_DAL
            ' The configuration is used only for the TypeImport check that decides which year
            ' DetalleNominaMesv2 receives.
            InfoConfiguracion = NorberiaConfigBAL.GetConfig

            ' The DAL result must hold three tables in this order: perceptions, deductions and
            ' other payments.
            data = DetalleVisorDAL.GetConceptos(RFC, Ejercicio)
            dtPercepciones = data.Tables(0)
            dtDeducciones = data.Tables(1)
            dtOtrosPagos = data.Tables(2)
            ' Condition 5 filters the deductions subtracted from TotalNomina, and condition 8
            ' filters the ones subtracted from TotalExento. Each list is read from the first row's
            ' comma-separated Condicion.
            Dim dtCondiciones As DataTable = DetalleVisorDAL.GetCondicion(5)
            Dim dtCondiciones_ISR As DataTable = DetalleVisorDAL.GetCondicion(8)

            ' FechaPago is compared with month numbers 1 to 12 further down. Field(Of Double)
            ' throws if an amount is DBNull or not stored as Double.
            Dim groupQuery =
            From row As DataRow In dtPercepciones
            Group row By
            FechaPago = row.Item("FechaPago") Into dateGroup = Group
            Select FechaPago,
                ImporteExento = dateGroup.Sum(Function(x) x.Field(Of Double)("ImporteExento")),
                ImporteGravado = dateGroup.Sum(Function(x) x.Field(Of Double)("ImporteGravado"))


            ' Keeps only type "002". Each row of the result feeds the ISR table with one amount
            ' per FechaPago.
            Dim groupQueryDeducciones =
            From row As DataRow In dtDeducciones
            Group row By
            FechaPago = row.Item("FechaPago"),
            TipoDeduccion = row.Item("TipoDeduccion") Into dateGroup = Group Where TipoDeduccion = "002"
            Select FechaPago,
                TipoDeduccion,
                Importe = dateGroup.Sum(Function(x) x.Field(Of Double)("Importe"))

            ' Also groups by Clave, Concepto and TipoRegimen, so one concept appears once for each
            ' regime. TipoRegimen is not selected, so those rows look like duplicates in
            ' ISRDETALLE.
            Dim groupQueryDeduccionesD =
            From row As DataRow In dtDeducciones
            Group row By
            FechaPago = row.Item("FechaPago"),
            TipoDeduccion = row.Item("TipoDeduccion"),
            Clave = row.Item("Clave"),
            Concepto = row.Item("Concepto"),
            TipoRegimen = row.Item("TipoRegimen") Into dateGroup = Group Where TipoDeduccion = "002"
            Select FechaPago,
                Clave,
                Concepto,
                Importe = dateGroup.Sum(Function(x) x.Field(Of Double)("Importe"))

            Dim dtNominaMes As New DataTable

            Dim pkId_Mes_N As New DataColumn("IdMes")

            ' IdMes is Int32 here and in dtNominaMesD and dtISR, because related columns in a
            ' DataRelation must have the same type.
            pkId_Mes_N.DataType = System.Type.GetType("System.Int32")
            dtNominaMes.Columns.Add(pkId_Mes_N)
            dtNominaMes.Columns.Add("TipoDeduccion")
            dtNominaMes.Columns.Add("Importe")

            ' Members of the query rows are read by late binding through Object. FechaPago must
            ' convert to Int32 for the IdMes column.
            For Each dedu As Object In groupQueryDeducciones.ToList
                dtNominaMes.Rows.Add(dedu.FechaPago, dedu.TipoDeduccion, dedu.Importe)
            Next


            Dim dtNominaMesD As New DataTable

            Dim pkId_Mes_ND As New DataColumn("IdMes")

            pkId_Mes_ND.DataType = System.Type.GetType("System.Int32")
            dtNominaMesD.Columns.Add(pkId_Mes_ND)
            dtNominaMesD.Columns.Add("Clave")
            dtNominaMesD.Columns.Add("Concepto")
            dtNominaMesD.Columns.Add("Importe")

            For Each dedu As Object In groupQueryDeduccionesD.ToList
                dtNominaMesD.Rows.Add(dedu.FechaPago, dedu.Clave, dedu.Concepto, dedu.Importe)
            Next

            Dim i As Integer

            ' The array gets one slot for each comma-separated piece, so "A,B,C" sizes it to
            ' indexes 0 to 2.
            Dim sCondiciones(dtCondiciones.Rows(0)("Condicion").ToString.Split(",").Count - 1) As String
            i = 0
            For Each cond As String In dtCondiciones.Rows(0)("Condicion").ToString.Split(",")
                sCondiciones(i) = cond
                i += 1
            Next

            Dim groupQueryDeducciones002 =
            From row As DataRow In dtDeducciones
            Where sCondiciones.Contains(CStr(row.Item("TipoDeduccion")))
            Group row By
            FechaPago = row.Item("FechaPago") Into dateGroup = Group
            Select FechaPago,
               Importe = dateGroup.Sum(Function(x) x.Field(Of Double)("Importe"))

            Dim sCondicionesISR(dtCondiciones_ISR.Rows(0)("Condicion").ToString.Split(",").Count - 1) As String
            i = 0
            For Each cond As String In dtCondiciones_ISR.Rows(0)("Condicion").ToString.Split(",")
                sCondicionesISR(i) = cond
                i += 1
            Next

            Dim groupQueryDeduccionesIsr =
            From row As DataRow In dtDeducciones
            Where sCondicionesISR.Contains(CStr(row.Item("TipoDeduccion")))
            Group row By
            FechaPago = row.Item("FechaPago") Into dateGroup = Group
            Select FechaPago,
               Importe = dateGroup.Sum(Function(x) x.Field(Of Double)("Importe"))

            ' Fixed codes "002" and "101", the same pair that GetISR sums.
            Dim sCondicionesRet() As String = New String() {"002", "101"}

            Dim groupQueryDeduccionesRet =
            From row As DataRow In dtDeducciones
            Where sCondicionesRet.Contains(CStr(row.Item("TipoDeduccion")))
            Group row By
            FechaPago = row.Item("FechaPago") Into dateGroup = Group
            Select FechaPago,
               Importe = dateGroup.Sum(Function(x) x.Field(Of Double)("Importe"))

            Dim groupQueryOtrosPagos =
            From row As DataRow In dtOtrosPagos
            Group row By
            FechaPago = row.Item("FechaPago") Into dateGroup = Group
            Select FechaPago,
               Importe = dateGroup.Sum(Function(x) x.Field(Of Double)("Importe"))


            Dim dtISR As New DataTable("Nomina")
            dtISR.Columns.Add("Mes")
            Dim pkId_Mes As New DataColumn("TotalNomina")
            pkId_Mes.DataType = System.Type.GetType("System.Decimal")
            dtISR.Columns.Add(pkId_Mes)
            pkId_Mes = New DataColumn("TotalExento")
            pkId_Mes.DataType = System.Type.GetType("System.Decimal")
            dtISR.Columns.Add(pkId_Mes)
            pkId_Mes = New DataColumn("TotalISR")
            pkId_Mes.DataType = System.Type.GetType("System.Decimal")
            dtISR.Columns.Add(pkId_Mes)
            Dim pkId_Mes_Nomina As New DataColumn("IdMes")
            pkId_Mes_Nomina.DataType = System.Type.GetType("System.Int32")
            dtISR.Columns.Add(pkId_Mes_Nomina)

            ' pos and aCountMes both run from 1 to 12 in step, so the inner If is always true for
            ' groups the Where lets through. Months with no data keep their zeros.
            Dim Meses() As String = New String() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}
            Dim aCountMes As Integer = 1
            Dim t_ImporteOrdinario As Double = 0
            Dim t_ImporteExtra As Double = 0
            Dim t_DedISR As Double = 0
            Dim t_Exento As Double = 0
            Dim t_PercepOtr As Double = 0
            Dim t_RetISR As Double = 0
            Dim pos As Integer = 0

            For Each Mes As String In Meses

                pos += 1
                Dim sr As DataRow = dtISR.NewRow

                t_ImporteOrdinario = 0
                t_ImporteExtra = 0

                ' Only this loop stops at the first match; the later loops keep the last match.
                ' Each holds a single group per month when FechaPago values compare consistently.
                For Each Dat In groupQuery.Where(Function(x) x.FechaPago = pos)
                    If Dat.FechaPago = aCountMes Then
                        t_ImporteOrdinario = Dat.ImporteExento
                        t_ImporteExtra = Dat.ImporteGravado
                        Exit For
                    End If
                Next

                t_DedISR = 0
                For Each Dat In groupQueryDeducciones002.Where(Function(x) x.FechaPago = pos)
                    If Dat.FechaPago = aCountMes Then
                        t_DedISR = Dat.Importe
                        Exit For
                    End If
                Next

                t_Exento = 0
                For Each Dat In groupQueryDeduccionesIsr.Where(Function(x) x.FechaPago = pos)
                    If Dat.FechaPago = aCountMes Then
                        t_Exento = Dat.Importe
                    End If
                Next

                t_RetISR = 0
                For Each Dat In groupQueryDeduccionesRet.Where(Function(x) x.FechaPago = pos)
                    If Dat.FechaPago = aCountMes Then
                        t_RetISR = Dat.Importe
                    End If
                Next

                t_PercepOtr = 0
                For Each Dat In groupQueryOtrosPagos.Where(Function(x) x.FechaPago = pos)
                    If Dat.FechaPago = aCountMes Then
                        t_PercepOtr = Dat.Importe
                    End If
                Next

                sr("Mes") = Mes
                sr("IdMes") = pos
                ' Gravado plus exento minus the condition-5 deductions, matching GetTotalNomina
                ' for one month. For example, 3000 + 1000 − 400 = 3600.
                sr("TotalNomina") = t_ImporteExtra + t_ImporteOrdinario - t_DedISR
                ' Exempt perceptions minus the condition-8 deductions. For example, 1000 − 250 =
                ' 750.
                sr("TotalExento") = t_ImporteOrdinario - t_Exento
                ' Deductions of types 002 and 101 minus other payments, the monthly form of
                ' GetISR. For example, 800 − 50 = 750.
                sr("TotalISR") = t_RetISR - t_PercepOtr

                dtISR.Rows.Add(sr)

                aCountMes += 1
            Next

            ' Called with the real year before the TypeImport check below can change Ejercicio.
            Dim DtMes As DataTable = DetalleVisorDAL.DetalleMes(RFC, Ejercicio)

            ' For the CATALOGOSAT import type, DetalleNominaMesv2 receives 0 instead of the year.
            If InfoConfiguracion.TypeImport.Equals("CATALOGOSAT") Then
                Ejercicio = 0
            End If

            Dim DtNomina As DataTable = DetalleVisorDAL.DetalleNominaMesv2(RFC, Ejercicio)

            ' These names must be set before the relations are built, because the key columns are
            ' looked up by table name.
            dtNominaMes.TableName = "ISR"
            dtNominaMesD.TableName = "ISRDETALLE"
            DtNomina.TableName = "DETNOMINA"
            DtMes.TableName = "DET"
            dtISR.TableName = "ENC"

            Dim ds As New DataSet

            ' ENC is added first, so ds.Tables(0) below is the month summary.
            ds.Tables.Add(dtISR)
            ds.Tables.Add(DtMes)
            ds.Tables.Add(DtNomina)
            ds.Tables.Add(dtNominaMes)
            ds.Tables.Add(dtNominaMesD)

            ' ENC.IdMes is the parent of both DET and ISR. DET's IdMes, Tipo and ClaveSat are the
            ' parent of DETNOMINA's. ISR.IdMes is the parent of ISRDETALLE. The DAL tables must
            ' have the same column types as these to be related.
            Dim pk(0) As DataColumn
            pk(0) = ds.Tables("ENC").Columns("IdMes")
            Dim fk(0) As DataColumn
            fk(0) = ds.Tables("DET").Columns("IdMes")
            Dim fk1(0) As DataColumn
            fk1(0) = ds.Tables("ISR").Columns("IdMes")
            Dim fk2(0) As DataColumn
            fk2(0) = ds.Tables("ISRDETALLE").Columns("IdMes")
            Dim fk3(2) As DataColumn
            fk3(0) = ds.Tables("DET").Columns("IdMes")
            fk3(1) = ds.Tables("DET").Columns("Tipo")
            fk3(2) = ds.Tables("DET").Columns("ClaveSat")
            Dim fk4(2) As DataColumn
            fk4(0) = ds.Tables("DETNOMINA").Columns("IdMes")
            fk4(1) = ds.Tables("DETNOMINA").Columns("Tipo")
            fk4(2) = ds.Tables("DETNOMINA").Columns("ClaveSat")
            Dim fk6(0) As DataColumn
            fk6(0) = ds.Tables("ISR").Columns("IdMes")
            ' createConstraints False means parent keys need not be unique and unmatched child
            ' rows are allowed. This matters for DET, which acts as a parent but can repeat the
            ' composite key.
            ds.Relations.Add("Desglose SAT", pk, fk, False)
            ds.Relations.Add("Desglose SAT ISR", pk, fk1, False)
            ds.Relations.Add("Desglose Conceptos NOMINA", fk3, fk4, False)
            ds.Relations.Add("Desglose Conceptos ISR NOMINA", fk6, fk2, False)

            ' Only ENC is sent; the other four tables are reached through its DataSet and
            ' relations.
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                                    .StepCustom = "LOADDATA",
                                    .Obj = ds.Tables(0)})
        Catch ex As Exception

            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {
                                    .StepCustom = "ERROR",
                                    .MssgError = ex.Message})
        End Try
    End Sub
    ''' <summary>
    ''' Sums all other payments and the deductions of types 002 and 101, and returns deductions
    ''' minus payments. For example, 800 − 50 = 750. A sum that is DBNull or will not parse counts
    ''' as 0.
    ''' </summary>
    Public Function GetISR(ByVal RFC As String, ByVal Periodo As Integer) As Decimal
        Try
            Dim dt, dtd As DataTable
            Dim CurTotal As Decimal
            Dim o As Object
            Dim TotalDed, TPercep As Decimal

            dt = DetalleVisorDAL.GetOtrosPagos(RFC, Periodo)
            dtd = DetalleVisorDAL.GetDeduccion(RFC, Periodo)

            CurTotal = 0
            o = Nothing
            TPercep = 0
            If dt.Rows.Count > 0 Then
                o = dt.Compute(String.Format("SUM({0})", "Importe"), String.Empty)
                If Not DBNull.Value.Equals(o) Then
                    Decimal.TryParse(CStr(o), TPercep)
                End If
            End If

            TotalDed = 0
            If dtd.Rows.Count > 0 Then
                ' The filter keeps only the two fixed types. Other deductions do not affect the
                ' result.
                o = dtd.Compute(String.Format("SUM({0})", "Importe"), String.Format("{0} In ('002','101')", "TipoDeduccion"))
                If Not DBNull.Value.Equals(o) Then
                    Decimal.TryParse(CStr(o), TotalDed)
                End If
            End If

            CurTotal = TotalDed - TPercep
            Return CurTotal
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the DAL. This is the same perception data GetTotalNomina sums; failures keep
    ''' only the message.
    ''' </summary>
    Public Function GetPercepciones(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim dt As DataTable = DetalleVisorDAL.GetPercepciones(RFC, Periodo)
            Return dt
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the DAL for the deduction rows used by GetTotalNomina and GetISR; failures
    ''' keep only the message.
    ''' </summary>
    Public Function GetDeduccion(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim dt As DataTable = DetalleVisorDAL.GetDeduccion(RFC, Periodo)
            Return dt
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the DAL for the other-payment rows that GetISR subtracts; failures keep only
    ''' the message.
    ''' </summary>
    Public Function GetOtrosPagos(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim dt As DataTable = DetalleVisorDAL.GetOtrosPagos(RFC, Periodo)
            Return dt
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Calls DetalleMes with a month argument. The monthly build above calls it with only RFC and
    ''' year to get the whole year.
    ''' </summary>
    Public Function GetDetalle(ByVal RFC As String, ByVal Periodo As Integer, ByVal Mes As Integer) As DataTable
        Try
            Dim dt As DataTable = DetalleVisorDAL.DetalleMes(RFC, Periodo, Mes)
            Return dt
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
