' Defines the "Reglas conceptos" book and reloads its contents from a spreadsheet.
' GetTemplateFieldCollection turns a fixed list of comma-separated descriptors into header (E) and
' detail (D) template fields. GetBookStructure wraps those fields, together with the
' dbRulesConcepts/dbRulesConceptsDet table names, into a book structure.
' UpdateReglasConceptosEspirit gets the spreadsheet, either by download or from an embedded
' resource when the download fails, and SaveRegla turns its rows into header and detail rows,
' empties the book and bulk-inserts both tables. Save and GetEntityObject handle single records
' through data-access objects.
Imports System.IO
Imports System.Net
Imports GarreVel.DataAccessLayer
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
	''' <summary>
	''' Objeto de acceso a datos BAL para la entidad CLS_ReglasConceptos_Espirit.
	''' </summary>
    Public Class CLS_ReglasConceptos_Espirit_BAL

#Region "Attributes"

        ''' <summary>
        ''' Nombre del libro.
        ''' </summary>
        Public Const BookName As String = "Reglas conceptos"

        ''' <summary>
        ''' Nombre del subconjunto.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-Reglas conceptos"

        ''' <summary>
        ''' Used only by Save. It is built once in the constructor, so changing ConnectionString
        ''' afterwards does not affect it.
        ''' </summary>
        Private m_EntityObjectDAL As CLS_ReglasConceptos_Espirit_DAL

        Private m_ConnectionString As String

#End Region

        ''' <summary>
        ''' Holds the value given to the constructor. The property itself is not passed to any
        ''' data-access object created later.
        ''' </summary>
        Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Copied into the template's Version by GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.5"


#Region "Constructors"

        ''' <summary>
        ''' Creates the data-access object without a connection string, unlike New(Con).
        ''' </summary>
        Public Sub New()
            m_EntityObjectDAL = New CLS_ReglasConceptos_Espirit_DAL()
        End Sub

        Sub New(Con As String)
            m_ConnectionString = Con
            m_EntityObjectDAL = New CLS_ReglasConceptos_Espirit_DAL(Con)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Each descriptor has six comma-separated parts: field name, caption, type, length, base
        ''' field and section. Because the parts are split on commas, a caption cannot contain one.
        ''' Leading spaces in captions such as " Concepto" are kept, because no part is trimmed.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Dim mlstTemplateFields As List(Of String) = New List(Of String)
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", "Clave Concepto", "Clave", "50", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONCEPTO", " Concepto", "Texto", "50", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "TIPO", "Tipo conceptos", "Texto", "50", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "EXISTECONCEPTO", "Existe Concepto", "SINO", "1", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "EXCLUSIVO_TRABAJADOR", "Exclusivo trabajador", "Texto", "100", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "DOBLE_REFERENCIA", "Doble referencia", "Texto", "100", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONSERVARTODO", "Conservar todo", "SINO", "1", "0", "E"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CATALOGO", "Catalogo", "Texto", "20", "0", "E"))

            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO_DET", "Clave Concepto", "Clave", "50", "0", "D"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONCEPTO_DET", " Concepto", "Texto", "50", "0", "D"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "TIPO_DET", "Tipo conceptos", "Texto", "50", "0", "D"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "OPERACION", "Operacion", "SINO", "1", "0", "D"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CONSERVAR", "Conservar", "SINO", "1", "0", "D"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "EXISTCONCEPTO", "Verificar Existe Concepto", "Texto", "50", "0", "D"))
            mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CATALOGO_DET", "Catalogo", "Texto", "20", "0", "D"))
            Dim mCollTemplateFields As New CLS_Template_Field_Collection
            ' x gives the vertical position and z the tab order. Each one grows before it is used,
            ' so the first field gets Coord_Y 25 and TabIndex 5. The fifteenth (CATALOGO_DET) gets
            ' 5+15*20 = 305 and 75.
            Dim x As Double = 5
            Dim y As Double = 20
            Dim z As Double = 0
            Dim t As Double = 5
            For Each itemTemplateField In mlstTemplateFields
                Dim mTemplateField As New CLS_Template_Fields
                Dim mAtributes() As String = itemTemplateField.Split(CChar(","))
                x = x + y
                z = z + t
                mTemplateField.Coord_X = 5
                mTemplateField.Coord_Y = CInt(x)
                mTemplateField.TabIndex = CInt(z)
                mTemplateField.Hide = False
                mTemplateField.isMandatory = False
                mTemplateField.FieldName = mAtributes(0)
                mTemplateField.Description = mAtributes(1)
                ' Maps the descriptor's type word to the stored type code. A word outside these
                ' cases leaves FieldType unset. Only "Numero" also clears Letter.
                Select Case mAtributes(2)
                    Case "Texto"
                        mTemplateField.FieldType = "TEXTO"
                    Case "Clave"
                        mTemplateField.FieldType = "CLAVE"
                    Case "Numero"
                        mTemplateField.FieldType = "NUMERO"
                        mTemplateField.Letter = ""
                    Case "Fecha"
                        mTemplateField.FieldType = "FECHA"
                    Case "Archivo"
                        mTemplateField.FieldType = "ARCHIVO"
                    Case "SINO"
                        mTemplateField.FieldType = "SINO"
                End Select
                ' A length or base field of "0" means the property is not set, so it keeps its
                ' default.
                If mAtributes(3) <> "0" Then
                    mTemplateField.Length = CInt(mAtributes(3))
                End If
                If mAtributes(4) <> "0" Then
                    mTemplateField.BaseField = CInt(mAtributes(4))
                End If
                mTemplateField.Width = 112
                mTemplateField.Read_Only = False
                mTemplateField.DefaultValue = ""
                ' Both sections set ActualizaChecka. Any section letter other than E or D leaves
                ' SectionType and ActualizaChecka unset.
                If mAtributes(5) = "E" Then
                    mTemplateField.SectionType = "E"
                    mTemplateField.ActualizaChecka = True
                ElseIf mAtributes(5) = "D" Then
                    mTemplateField.SectionType = "D"
                    mTemplateField.ActualizaChecka = True

                End If

                mCollTemplateFields.Add(mTemplateField)
            Next
            Return mCollTemplateFields
        End Function

        ''' <summary>
        ''' Fills the book info and template, then builds the structure. Any failure is rethrown
        ''' with the method name in the message and the original exception as the inner one, so the
        ''' result is never returned as Nothing after an error.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Dim mTemplate As CLS_Template = Nothing
            Dim mBookStructure As CLS_BookStructure = Nothing
            Try
                Dim mBookInfo As New CLS_BookInfo
                mBookInfo.Description = BookName
                mBookInfo.HeaderTableName = "dbRulesConcepts"
                mBookInfo.DetailTableName = "dbRulesConceptsDet"
                mBookInfo.Name = BookName
                mBookInfo.IsForModule = True
                mBookInfo.ModuleName = AssemblyName

                mTemplate = New CLS_Template
                mTemplate.Description = BookName
                mTemplate.Fields = GetTemplateFieldCollection()
                mTemplate.Version = TemplateVersion
                mBookStructure = New CLS_BookStructure(AssemblyName, mBookInfo, "Book para el registro de ABCTrabajadores", mTemplate)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ReglasConceptos_Espirit_BAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return mBookStructure
        End Function

		''' <summary>
		''' Reads through a new CLS_ABCTrabajadoresDAL rather than m_EntityObjectDAL. On failure it
		''' writes the message to the console and throws a new exception that carries only the
		''' message text, not the inner exception.
		''' </summary>
		Public Function GetEntityObject(Id As Integer) As CLS_ABCTrabajadoresInfo
			Try
				Dim mobjDAL As CLS_ABCTrabajadoresDAL
				mobjDAL = New CLS_ABCTrabajadoresDAL
				Return mobjDAL.GetEntityObject(Id)
			Catch ex As Exception
				Dim strError As String
				strError = String.Format("CLS_ReglasConceptos_Espirit_BAL.GetEntityObject: {0}", ex.Message)
				Console.WriteLine(strError)
				Throw New Exception(strError)
			End Try
		End Function

		''' <summary>
		''' An Id of 0 means a new record: the id returned by Insert is returned. Any other Id is
		''' updated and returned unchanged. A Nothing argument raises an exception inside the Try,
		''' so the caller sees it prefixed with "CLS_ReglasConceptos_Espirit_BAL.Save:".
		''' </summary>
		Public Function Save(EntityObject As CLS_ReglasConceptos_Espirit_INFO) As Integer
            Dim mintID As Integer = 0
            Try
                If EntityObject IsNot Nothing Then
                    Dim mobjInfo As CLS_ReglasConceptos_Espirit_INFO = EntityObject
                    If EntityObject.Id = 0 Then
                        mintID = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        mintID = mobjInfo.Id
                    End If
                    Return mintID
                Else
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim strError As String
                strError = String.Format("CLS_ReglasConceptos_Espirit_BAL.Save: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try
        End Function

        ''' <summary>
        ''' Full refresh: the sheet is read first, and the book is replaced only after that read
        ''' succeeds.
        ''' </summary>
        Public Sub UpdateReglasConceptosEspirit()
            Dim Data As DataSet = GetData()
            SaveRegla(Data)
        End Sub

        ''' <summary>
        ''' Downloads the spreadsheet into the current directory. If the download fails for any
        ''' reason, the error is discarded and the embedded resource copy is written to the same
        ''' path instead. The file is read into a DataSet and then deleted, so no copy stays on
        ''' disk.
        ''' </summary>
        Private Function GetData() As DataSet
            Dim mFileName As String = "ReglasConceptosEspirit.xls"
            Dim mFilePath As String = Path.Combine(Environment.CurrentDirectory, mFileName)
            Dim mURL As String = String.Format("{0}{1}", My.Resources.FolderCatalogueSAT, mFileName)
            Dim mClient As WebClient = New WebClient
            Dim mDownload As Boolean = False
            Try
                mClient.DownloadFile(New Uri(mURL), mFilePath)
                mDownload = True
            Catch ex As Exception

            End Try
            ' Runs after the Try/Catch, so the client is released whether or not the download
            ' succeeded.
            mClient.Dispose()
            If Not mDownload Then
                CLS_FileAccess.WriteFile(mFilePath, My.Resources.ReglasConceptosEspirit)
            End If


            Dim dtsDataExcel As DataSet = CLS_Excel.GetExcelData(mFilePath)

            If File.Exists(mFilePath) Then
                File.Delete(mFilePath)
            End If

            Return dtsDataExcel
        End Function

        ''' <summary>
        ''' Two passes over the first sheet. The first creates one header row for each row that has
        ''' a CLAVE_CONCEPTO and no PADRE. The second creates a detail row for every row that has a
        ''' CLAVE_CONCEPTO and links it to a header through NUM_DOC. Any error is rethrown with the
        ''' class name as a prefix.
        ''' </summary>
        Function SaveRegla(Data As DataSet) As Integer
            Try

                Dim mBookBD As New CLS_StructureBook_DAL
                Dim ReglasDAL As New CLS_ReglasConceptos_Espirit_DAL()
                Dim objStruct = New CLS_MAESTRA() With {.ConnectionString = CONFIG.SystemConnectionString}
                ' The block key stored in every row is the book id found for the header table
                ' name, looked up on the system connection.
                Dim intCveBloq As Integer = objStruct.GetBookIdbyTableName(ReglasDAL.GetNameTableHeader())
                Dim strFhaActual As DateTime = Date.Now
                ' Today's date, without the time.
                Dim FhaActual As String = strFhaActual.Date
                ' Throws if the DataSet has no tables. mHeader and mDetail take the header (1) and
                ' detail (2) table layouts of this book.
                Dim mDatatable As DataTable = Data.Tables(0)
                Dim mHeader As DataTable = mBookBD.GetStructure(BookName, 1)
                Dim mDetail As DataTable = mBookBD.GetStructure(BookName, 2)
                If mDatatable IsNot Nothing AndAlso mDatatable.Rows.Count > 0 Then
                    ' The book is emptied only when the sheet has rows. An empty sheet leaves the
                    ' stored rules in place, but the bulk inserts below still run.
                    ReglasDAL.TrucateBook()
                    ' NUM_DOC numbers headers 1, 2, 3… in sheet order. Only top-level rows advance
                    ' the counter.
                    Dim intNumDoc As Integer = 1
                    For Each drRow As DataRow In mDatatable.Rows
                        If Not String.IsNullOrEmpty(drRow("CLAVE_CONCEPTO").ToString().Trim()) AndAlso String.IsNullOrEmpty(drRow("PADRE").ToString().Trim()) Then
                            Dim drNewrowHeader As DataRow = mHeader.NewRow
                            drNewrowHeader("CVE_BLOQ") = intCveBloq
                            drNewrowHeader("NUM_DOC") = intNumDoc
                            drNewrowHeader("FHA_ALTA") = FhaActual
                            drNewrowHeader("USUARIO") = gUsuario.Login
                            drNewrowHeader("CLAVE_CONCEPTO") = drRow("CLAVE_CONCEPTO").ToString().Trim()
                            drNewrowHeader("CONCEPTO") = drRow("CONCEPTO").ToString().Trim()
                            drNewrowHeader("TIPO") = drRow("TIPO").ToString().Trim()
                            ' A non-blank flag is read as an integer, so any non-zero value
                            ' becomes True. A blank cell leaves the column at its default.
                            If Not String.IsNullOrWhiteSpace(drRow("EXISTECONCEPTO").ToString()) Then drNewrowHeader("EXISTECONCEPTO") = CType(Convert.ToInt32(drRow("EXISTECONCEPTO")), Boolean)
                            drNewrowHeader("EXCLUSIVO_TRABAJADOR") = drRow("EXCLUSIVO_TRABAJADOR").ToString().Trim()
                            drNewrowHeader("DOBLE_REFERENCIA") = drRow("DOBLE_REFERENCIA").ToString().Trim()
                            If Not String.IsNullOrWhiteSpace(drRow("CONSERVARTODO").ToString()) Then drNewrowHeader("CONSERVARTODO") = CType(Convert.ToInt32(drRow("CONSERVARTODO")), Boolean)
                            drNewrowHeader("CATALOGO") = drRow("CATALOGO").ToString().Trim()
                            mHeader.Rows.Add(drNewrowHeader)
                            intNumDoc += 1
                        End If
                    Next
                    Dim mDrRep As DataRow() = New DataRow() {}
                    For Each drRow As DataRow In mDatatable.Rows
                        If Not String.IsNullOrEmpty(drRow("CLAVE_CONCEPTO").ToString().Trim()) Then
                            Dim drNewRowDet As DataRow = mDetail.NewRow

                            ' Top-level row A finds its own header by key, concept and type. A
                            ' child row B with PADRE = A's key finds header A by key alone. Both
                            ' details then get A's NUM_DOC, for example 1.
                            If String.IsNullOrEmpty(drRow("PADRE").ToString().Trim()) Then
                                ' Single quotes are doubled so that values containing them remain
                                ' valid DataTable.Select filter literals.
                                mDrRep = mHeader.Select(String.Format("CLAVE_CONCEPTO = '{0}' and CONCEPTO = '{1}' and TIPO = '{2}'", drRow("CLAVE_CONCEPTO").ToString().Trim().Replace("'", "''"), drRow("CONCEPTO").ToString().Trim().Replace("'", "''"), drRow("TIPO").ToString().Trim().Replace("'", "''")))
                            Else
                                mDrRep = mHeader.Select(String.Format("CLAVE_CONCEPTO = '{0}'", drRow("PADRE").ToString().Trim().Replace("'", "''")))
                            End If

                            drNewRowDet("CVE_BLOQ") = intCveBloq
                            ' If no header matches, mDrRep is empty and indexing it throws. When
                            ' several headers match, the first one is used. Column names are
                            ' looked up case-insensitively, so "NUm_DOC" and "Num_Doc" refer to
                            ' NUM_DOC.
                            drNewRowDet("NUM_DOC") = Convert.ToInt32(mDrRep(0)("NUm_DOC"))
                            drNewRowDet("FHA_ALTA") = FhaActual
                            drNewRowDet("USUARIO") = gUsuario.Login
                            drNewRowDet("Num_Doc") = Convert.ToInt32(mDrRep(0)("NUm_DOC"))
                            drNewRowDet("CLAVE_CONCEPTO_DET") = drRow("CLAVE_CONCEPTO").ToString().Trim()
                            drNewRowDet("CONCEPTO_DET") = drRow("CONCEPTO").ToString().Trim()
                            drNewRowDet("TIPO_DET") = drRow("TIPO").ToString().Trim()
                            ' An empty cell gives False; otherwise any non-zero integer gives
                            ' True.
                            drNewRowDet("OPERACION") = Not String.IsNullOrEmpty(drRow("OPERACION").ToString()) AndAlso Convert.ToBoolean(Convert.ToInt32(drRow("OPERACION")))
                            If Not String.IsNullOrWhiteSpace(drRow("CONSERVAR").ToString()) Then drNewRowDet("CONSERVAR") = CType(Convert.ToInt32(drRow("CONSERVAR")), Boolean)
                            ' Copied as-is with no trimming or conversion, unlike the other detail
                            ' columns.
                            drNewRowDet("EXISTCONCEPTO") = drRow("EXISTCONCEPTO")
                            drNewRowDet("CATALOGO_DET") = drRow("CATALOGO").ToString().Trim()
                            mDetail.Rows.Add(drNewRowDet)
                        End If
                    Next
                End If

                ' Header table first, then detail. Each table is bulk-inserted, and then its folio
                ' counter is advanced by the number of rows added.
                Dim mTablas As List(Of String) = New List(Of String)
                mTablas.Add(ReglasDAL.GetNameTableHeader())
                mTablas.Add(ReglasDAL.GetNameTableDet())
                For Each itemDatatable In mTablas
                    Dim dtTemp As DataTable
                    ' Only the exact name "dbRulesConceptsDet" selects the detail rows. Any other
                    ' name receives the header rows.
                    If itemDatatable = "dbRulesConceptsDet" Then
                        dtTemp = mDetail
                    Else
                        dtTemp = mHeader
                    End If
                    mBookBD.BulkIns(itemDatatable, dtTemp)
                    mBookBD.UpdateFolAct(itemDatatable, dtTemp.Rows.Count)
                Next
                ' Returns 1 on every successful run. Failures surface only as exceptions.
                Return 1
            Catch ex As Exception
                Throw New Exception($"CLS_ReglasConceptos_Espirit_BAL:{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Changes the columns of this book's tables through a new data-access object, identified
        ''' by BookName.
        ''' </summary>
        Public Sub AlterColumnsReglasDet()
            Dim ReglasDAL As New CLS_ReglasConceptos_Espirit_DAL()
            ReglasDAL.AlterColumns(BookName)
        End Sub

#End Region

    End Class

End Namespace
