' Defines the "Reglas conceptos" book for the eBook framework and loads its rule rows from a
' spreadsheet. GetTemplateFieldCollection turns a fixed list of comma-joined field specs into
' positioned template fields. GetBookStructure wraps those fields with the header and detail table
' names dbRulesConcepts and dbRulesConceptsDet. UpdateReglasConceptosZalbeno runs GetData, which
' downloads the workbook or falls back to an embedded copy, and then SaveRegla. SaveRegla turns
' the sheet rows into header and detail rows, truncates the book and bulk inserts both tables.
' Save and GetEntityObject handle single records through data-layer classes.
Imports Microsoft.VisualBasic
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports System.Net

Namespace BusinessLayer

    ''' <summary>
    ''' Most public methods create their own data-layer objects; only Save uses the instance DAL
    ''' field, so the other members behave the same whichever constructor ran.
    ''' </summary>
    Public Class CLS_ReglasConceptos_Zalbeno_BAL

        ''' <summary>
        ''' Used as the book's name and description, and as the key passed to GetStructure and
        ''' AlterColumns, so changing it points those calls at a different book.
        ''' </summary>
        Public Const BookName As String = "Reglas conceptos"
        Public Const SubSetName As String = "SubSet-Reglas conceptos"

        ''' <summary>
        ''' Created by the constructors and used only by Save; SaveRegla and AlterColumnsReglasDet
        ''' each create their own DAL with the parameterless constructor.
        ''' </summary>
        Private m_EntityObjectDAL As CLS_ReglasConceptos_Zalbeno_DAL
        Private m_ConnectionString As String

        ''' <summary>
        ''' Copied into the template's Version in GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.5"

        ''' <summary>
        ''' Set by the string constructor or this property, but no method in this class reads it;
        ''' SaveRegla opens the master table with the global system connection string instead.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves ConnectionString as Nothing and builds the DAL with its own default settings.
        ''' </summary>
        Public Sub New()
            m_EntityObjectDAL = New CLS_ReglasConceptos_Zalbeno_DAL
        End Sub
        ''' <summary>
        ''' Stores the connection string and hands it to the DAL as an Object.
        ''' </summary>
        Public Sub New(ByVal Con As String)
            m_ConnectionString = Con
            m_EntityObjectDAL = New CLS_ReglasConceptos_Zalbeno_DAL(CObj(Con))
        End Sub
        ''' <summary>
        ''' Each spec is "name,label,type,length,base,section". The loop below splits it on commas,
        ''' so a label containing a comma would shift every later part and break the mapping.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Dim listFields As New List(Of String)

            'Primer sección del template (Encabezado)
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", 'Nombre del Campo
                                       "Clave Concepto", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
            ' The label keeps its leading space because nothing below trims the split parts.
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONCEPTO", 'Nombre del Campo
                                       " Concepto", 'Etiqueta del Campo
                                       "Texto", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "TIPO", 'Nombre del Campo
                                        "Tipo conceptos", 'Etiqueta del Campo
                                        "Texto", 'Tipo de Campo
                                        "50", 'Longitud de Campo
                                        "0", 'Campo Base (Opcional)
                                        "E")) 'Sección del Template
            ' SINO fields get length 1. EXISTECONCEPTO is the header flag, while EXISTCONCEPTO in
            ' the detail section is a 50-character text field.
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "EXISTECONCEPTO", 'Nombre del Campo
                                        "Existe Concepto", 'Etiqueta del Campo
                                        "SINO", 'Tipo de Campo
                                        "1", 'Longitud de Campo
                                        "0", 'Campo Base (Opcional)
                                        "E")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "EXCLUSIVO_TRABAJADOR", 'Nombre del Campo
                                        "Exclusivo trabajador", 'Etiqueta del Campo
                                        "Texto", 'Tipo de Campo
                                        "100", 'Longitud de Campo
                                        "0", 'Campo Base (Opcional)
                                        "E")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "DOBLE_REFERENCIA", 'Nombre del Campo
                                       "Doble referencia", 'Etiqueta del Campo
                                       "Texto", 'Tipo de Campo
                                       "100", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONSERVARTODO", 'Nombre del Campo
                                       "Conservar todo", 'Etiqueta del Campo
                                       "SINO", 'Tipo de Campo
                                       "1", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CATALOGO", 'Nombre del Campo
                                    "Catalogo", 'Etiqueta del Campo
                                    "Texto", 'Tipo de Campo
                                    "20", 'Longitud de Campo
                                    "0", 'Campo Base (Opcional)
                                    "E")) 'Sección del Template 
            'Segunda Sección (Detalle)
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO_DET", 'Nombre del Campo
                                        "Clave Concepto", 'Etiqueta del Campo
                                        "Clave", 'Tipo de Campo
                                        "50", 'Longitud de Campo
                                        "0", 'Campo Base (Opcional)
                                        "D")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONCEPTO_DET", 'Nombre del Campo
                           " Concepto", 'Etiqueta del Campo
                           "Texto", 'Tipo de Campo
                           "50", 'Longitud de Campo
                           "0", 'Campo Base (Opcional)
                           "D")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "TIPO_DET", 'Nombre del Campo
                           "Tipo conceptos", 'Etiqueta del Campo
                           "Texto", 'Tipo de Campo
                           "50", 'Longitud de Campo
                           "0", 'Campo Base (Opcional)
                           "D")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "OPERACION", 'Nombre del Campo
                                      "Operacion", 'Etiqueta del Campo
                                      "SINO", 'Tipo de Campo
                                      "1", 'Longitud de Campo
                                      "0", 'Campo Base (Opcional)
                                      "D")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONSERVAR", 'Nombre del Campo
                                       "Conservar", 'Etiqueta del Campo
                                       "SINO", 'Tipo de Campo
                                       "1", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "D")) 'Sección del Template
            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "EXISTCONCEPTO", 'Nombre del Campo
                                      "Verificar Existe Concepto", 'Etiqueta del Campo
                                      "Texto", 'Tipo de Campo
                                      "50", 'Longitud de Campo
                                      "0", 'Campo Base (Opcional)
                                      "D")) 'Sección del Template 

            listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CATALOGO_DET", 'Nombre del Campo
                                     "Catalogo", 'Etiqueta del Campo
                                     "Texto", 'Tipo de Campo
                                     "20", 'Longitud de Campo
                                     "0", 'Campo Base (Opcional)
                                     "D")) 'Sección del Template 

            ' Fields go in one column at X 5, each 20 units below the previous one with a tab
            ' index 5 higher, counting straight through header and detail. The first field gets Y
            ' 25 and tab index 5, and the fifteenth and last, CATALOGO_DET, gets Y 305 and tab
            ' index 75.
            Dim Campos As New CLS_Template_Field_Collection()
            Dim startY As Double = 5
            Dim incY As Double = 20
            Dim Ty As Double = 0
            Dim Tincy As Double = 5
            Dim newTemplateField As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            For Each strField As String In listFields
                newTemplateField = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
                Dim arrayField As String() = strField.Split(CChar(","))
                startY += incY
                Ty += Tincy
                With newTemplateField
                    .Coord_X = 5
                    .Coord_Y = CInt(startY)
                    .TabIndex = CInt(Ty)
                    .Hide = False
                    .isMandatory = False
                    .FieldName = arrayField(0)
                    .Description = arrayField(1)
                    ' Types not listed leave FieldType at whatever the CLS_Template_Fields
                    ' constructor sets, and only Numero also clears Letter.
                    Select Case arrayField(2)
                        Case "Texto"
                            .FieldType = "TEXTO"
                        Case "Clave"
                            .FieldType = "CLAVE"
                        Case "Numero"
                            .FieldType = "NUMERO"
                            .Letter = ""
                        Case "Fecha"
                            .FieldType = "FECHA"
                        Case "Archivo"
                            .FieldType = "ARCHIVO"
                        Case "SINO"
                            .FieldType = "SINO"
                    End Select
                    ' A length or base of "0" means the property keeps its default rather than
                    ' being set to zero.
                    If arrayField(3) <> "0" Then
                        newTemplateField.Length = CInt(arrayField(3))
                    End If
                    If arrayField(4) <> "0" Then
                        newTemplateField.BaseField = CInt(arrayField(4))
                    End If
                    newTemplateField.Width = 112
                    newTemplateField.Read_Only = False
                    newTemplateField.DefaultValue = ""
                    ' Any section other than E or D leaves SectionType and ActualizaChecka unset.
                    If arrayField(5) = "E" Then
                        newTemplateField.SectionType = "E"
                        newTemplateField.ActualizaChecka = True
                    ElseIf arrayField(5) = "D" Then
                        newTemplateField.SectionType = "D"
                        newTemplateField.ActualizaChecka = True
                    End If
                End With 'True para que se visualice en el control
                Campos.Add(newTemplateField)
            Next
            Return Campos
        End Function
        ''' <summary>
        ''' Builds the book info with this class's table names and the template from
        ''' GetTemplateFieldCollection. Any failure is rethrown with the method name prefixed and
        ''' the original as inner exception, so reaching the Return means the structure was built.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim bookEntityObject As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo()
                Dim bookTemplate As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
                With bookEntityObject
                    .Description = CLS_ReglasConceptos_Zalbeno_BAL.BookName
                    ' SaveRegla compares the DAL's detail table name with the literal
                    ' dbRulesConceptsDet to choose which built table to insert, so renaming the
                    ' table here needs the same change there.
                    .HeaderTableName = "dbRulesConcepts"
                    .DetailTableName = "dbRulesConceptsDet"
                    .Name = CLS_ReglasConceptos_Zalbeno_BAL.BookName
                    .IsForModule = True
                    .ModuleName = AssemblyName
                End With
                bookTemplate = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template()
                With bookTemplate
                    .Description = CLS_ReglasConceptos_Zalbeno_BAL.BookName
                    .Fields = GetTemplateFieldCollection()
                    .Version = CLS_ReglasConceptos_Zalbeno_BAL.TemplateVersion
                End With
                BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookEntityObject, _
                                                                                  "Book para el registro de ABCTrabajadores", bookTemplate)
            Catch ex As Exception
                Dim Message As String = String.Format("CLS_ReglasConceptos_Zalbeno_BAL.GetBookStructure: {0}", ex.Message)
                Throw New Exception(Message, ex)
            End Try

            Return BookStructure
        End Function
        ''' <summary>
        ''' Reads through a new CLS_ABCTrabajadoresDAL rather than the instance DAL. Errors are
        ''' written to the console and rethrown with only the prefixed message, without the original
        ''' as inner exception.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_ABCTrabajadoresInfo
            Try
                Dim m_DAL As New CLS_ABCTrabajadoresDAL()
                Return m_DAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim Message As String = String.Format("CLS_ReglasConceptos_Zalbeno_BAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' An Id of 0 marks a new record, and Insert's return value becomes the result; any other
        ''' Id is updated and returned unchanged, so Id 42 updates and returns 42. A Nothing
        ''' argument throws, and that exception is caught below and rewrapped with the method prefix
        ''' like any DAL error.
        ''' </summary>
        Public Function Save(EntityObject As CLS_ReglasConceptos_Zalbeno_INFO) As Integer
            Dim Id As Integer = 0
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        If EntityObject.Id = 0 Then
                            Id = m_EntityObjectDAL.Insert(EntityObject)
                        Else
                            m_EntityObjectDAL.Update(EntityObject)
                            Id = .Id
                        End If
                    End With
                    Return Id
                Else
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("CLS_ReglasConceptos_Zalbeno_BAL.Save: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' GetData must produce the workbook before SaveRegla replaces the stored rules with the
        ''' contents of its first sheet.
        ''' </summary>
        Public Sub UpdateReglasConceptosZalbeno()
            Dim _dt As DataSet = GetData()
            SaveRegla(_dt)
        End Sub
        ''' <summary>
        ''' Downloads the workbook into the current directory under a fixed file name, reads it,
        ''' then deletes the file so a later run does not find a leftover copy.
        ''' </summary>
        Private Function GetData() As DataSet
            Dim nameExcelFile As String = "ReglasConceptosZalbeno.xls"
            Dim PathFile As String = IO.Path.Combine(Environment.CurrentDirectory, CStr(nameExcelFile))
            ' The file name is appended directly to the resource prefix, so that prefix has to end
            ' with a path separator for the URL to be valid.
            Dim url As String = String.Format("{0}{1}", My.Resources.FolderCatalogueSAT, CStr(nameExcelFile))
            Dim webclient As New WebClient
            Dim success As Boolean = False
            ' Any download failure is swallowed, so success stays False and the embedded copy
            ' below is written to the same path.
            Try
                webclient.DownloadFile(New Uri(url), PathFile)
                success = True
            Catch ex As Exception
            End Try
            ' Reached on both paths because the Catch does not rethrow.
            webclient.Dispose()

            If Not success Then
                LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(PathFile, My.Resources.ReglasConceptosEspirit)
            End If
            ' The delete runs only after GetExcelData returns, so the data set is already in
            ' memory; if reading throws, the exception propagates and the file stays on disk.
            Dim dt = LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(PathFile)
            If IO.File.Exists(PathFile) Then
                IO.File.Delete(PathFile)
            End If
            Return dt
        End Function
        ''' <summary>
        ''' Builds every header and detail row in memory first, then truncates the book and bulk
        ''' inserts both tables. Returns 1 on success and rethrows any error with only its message
        ''' under the class prefix.
        ''' </summary>
        Public Function SaveRegla(Data As DataSet) As Integer
            Try
                Dim BalBook As New LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.CLS_StructureBook_DAL

                Dim DataBAj As New DataLayer.CLS_ReglasConceptos_Zalbeno_DAL

                Dim _Maestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}

                ' The book id is looked up from the header table name reported by the DAL and is
                ' stamped into CVE_BLOQ on every header and detail row.
                Dim idBook As Integer = _Maestra.GetBookIdbyTableName(DataBAj.GetNameTableHeader())
                Dim dateToday = DateTime.Now.ToShortDateString()
                ' Today's date as text in the current culture, without a time part.
                Dim DateTD As String = dateToday

                ' Only the first sheet is read. The columns used below (CLAVE_CONCEPTO, PADRE,
                ' CONCEPTO, TIPO and the flag columns) must exist in it, or the row indexer
                ' throws.
                Dim dtMaestraDev As DataTable = Data.Tables(0)
                ' Rows built below are added to these two tables, which are then bulk inserted as
                ' they stand.
                Dim dtSchemaENC As DataTable = BalBook.GetStructure(CLS_ReglasConceptos_Zalbeno_BAL.BookName, 1)
                Dim dtSchemaDET As DataTable = BalBook.GetStructure(CLS_ReglasConceptos_Zalbeno_BAL.BookName, 2)
                ' Header pass: a row with a CLAVE_CONCEPTO and an empty PADRE becomes a header,
                ' numbered by numDoc from 1 in sheet order. Rows without a key are skipped in both
                ' passes.
                If dtMaestraDev IsNot Nothing AndAlso dtMaestraDev.Rows.Count > 0 Then
                    Dim numDoc As Integer = 1
                    For Each row As DataRow In dtMaestraDev.Rows
                        If Not String.IsNullOrEmpty(row("CLAVE_CONCEPTO").ToString.Trim()) Then
                            If (String.IsNullOrEmpty(row("PADRE").ToString.Trim())) Then

                                Dim rowENC As DataRow = dtSchemaENC.NewRow()
                                rowENC("CVE_BLOQ") = idBook
                                rowENC("NUM_DOC") = numDoc
                                rowENC("FHA_ALTA") = DateTD
                                rowENC("USUARIO") = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login

                                rowENC("CLAVE_CONCEPTO") = row("CLAVE_CONCEPTO").ToString.Trim()
                                rowENC("CONCEPTO") = row("CONCEPTO").ToString.Trim()
                                rowENC("TIPO") = row("TIPO").ToString.Trim()
                                ' A non-blank flag is parsed as an integer and then as a Boolean,
                                ' so 0 gives False and any other number gives True. Text such as
                                ' "Si" throws FormatException, and a blank cell leaves the column
                                ' unassigned.
                                If Not String.IsNullOrWhiteSpace(row("EXISTECONCEPTO").ToString()) Then
                                    rowENC("EXISTECONCEPTO") = Convert.ToBoolean(Convert.ToInt32(row("EXISTECONCEPTO")))
                                End If
                                rowENC("EXCLUSIVO_TRABAJADOR") = row("EXCLUSIVO_TRABAJADOR").ToString.Trim()
                                rowENC("DOBLE_REFERENCIA") = row("DOBLE_REFERENCIA").ToString.Trim()
                                If Not String.IsNullOrWhiteSpace(row("CONSERVARTODO").ToString()) Then
                                    rowENC("CONSERVARTODO") = Convert.ToBoolean(Convert.ToInt32(row("CONSERVARTODO")))
                                End If
                                rowENC("CATALOGO") = row("CATALOGO").ToString.Trim()
                                dtSchemaENC.Rows.Add(rowENC)
                                numDoc += 1
                            End If
                        End If
                    Next

                    Dim dataRows As DataRow() = New DataRow() {}
                    ' Detail pass: every keyed row, header rows included, gets one detail row. For
                    ' example, A with no PADRE and B with PADRE A give header A with NUM_DOC 1,
                    ' and detail rows for both A and B with NUM_DOC 1. When several headers match,
                    ' the first one's NUM_DOC is used.
                    For Each row As DataRow In dtMaestraDev.Rows
                        If Not String.IsNullOrEmpty(row("CLAVE_CONCEPTO").ToString.Trim()) Then
                            Dim rowDET As DataRow = dtSchemaDET.NewRow
                            If (String.IsNullOrEmpty(row("PADRE").ToString.Trim())) Then
                                ' A header row finds itself by key, concept and type, while a
                                ' child row finds its parent header by matching PADRE to the
                                ' header's CLAVE_CONCEPTO. Single quotes are doubled so values
                                ' with apostrophes stay inside the filter literals.
                                dataRows = dtSchemaENC.Select(String.Format("CLAVE_CONCEPTO = '{0}' and CONCEPTO = '{1}' and TIPO = '{2}'", row("CLAVE_CONCEPTO").ToString.Trim().Replace("'", "''"), row("CONCEPTO").ToString.Trim().Replace("'", "''"), row("TIPO").ToString.Trim().Replace("'", "''")))
                            Else
                                dataRows = dtSchemaENC.Select(String.Format("CLAVE_CONCEPTO = '{0}'", row("PADRE").ToString.Trim().Replace("'", "''")))
                            End If
                            rowDET("CVE_BLOQ") = idBook
                            ' Throws IndexOutOfRangeException when no header matched, which aborts
                            ' the load before TrucateBook runs.
                            rowDET("NUM_DOC") = Convert.ToInt32(dataRows(0)("NUm_DOC"))
                            rowDET("FHA_ALTA") = DateTD
                            rowDET("USUARIO") = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                            rowDET("Num_Doc") = Convert.ToInt32(dataRows(0)("NUm_DOC"))
                            rowDET("CLAVE_CONCEPTO_DET") = row("CLAVE_CONCEPTO").ToString.Trim()
                            rowDET("CONCEPTO_DET") = row("CONCEPTO").ToString.Trim()
                            rowDET("TIPO_DET") = row("TIPO").ToString.Trim()

                            ' OPERACION becomes False when the cell is empty, whereas CONSERVAR
                            ' below is left unassigned when blank.
                            rowDET("OPERACION") = (Not String.IsNullOrEmpty(row("OPERACION").ToString()) AndAlso Convert.ToBoolean(Convert.ToInt32(row("OPERACION"))))
                            If Not String.IsNullOrWhiteSpace(row("CONSERVAR").ToString()) Then
                                rowDET("CONSERVAR") = Convert.ToBoolean(Convert.ToInt32(row("CONSERVAR")))
                            End If
                            ' Copied as the raw cell object, untrimmed and unconverted, into the
                            ' 50-character text column.
                            rowDET("EXISTCONCEPTO") = row("EXISTCONCEPTO")
                            rowDET("CATALOGO_DET") = row("CATALOGO").ToString.Trim()

                            dtSchemaDET.Rows.Add(rowDET)


                        End If
                    Next
                    ' Runs only when the sheet has rows, after every row is built and before any
                    ' is inserted. An exception while building leaves the book untouched.
                    DataBAj.TrucateBook()
                End If
                'Guardando el Book
                Dim AllNames As New List(Of String)
                ' The header is inserted before the detail. The If picks the detail rows only when
                ' the name equals dbRulesConceptsDet exactly, and any other name gets the header
                ' rows.
                AllNames.Add(DataBAj.GetNameTableHeader())
                AllNames.Add(DataBAj.GetNameTableDet())
                Dim tableNameBook As String
                Dim tableFinal As DataTable
                For Each tableNameBook In AllNames
                    tableFinal = If(tableNameBook = "dbRulesConceptsDet", dtSchemaDET, dtSchemaENC)
                    BalBook.BulkIns(tableNameBook, tableFinal)
                    ' UpdateFolAct receives the count of rows just inserted into each table.
                    BalBook.UpdateFolAct(tableNameBook, tableFinal.Rows.Count)
                Next
                Return 1
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ReglasConceptos_Zalbeno_BAL:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Passes the book name to a new DAL's AlterColumns, which uses the DAL's default settings
        ''' rather than ConnectionString.
        ''' </summary>
        Public Sub AlterColumnsReglasDet()
            Dim DataBAj As New DataLayer.CLS_ReglasConceptos_Zalbeno_DAL
            DataBAj.AlterColumns(CLS_ReglasConceptos_Zalbeno_BAL.BookName)
        End Sub
    End Class
End Namespace
