' Defines the payroll calculation-concept book for the eBook framework and manages its records,
' stored procedures and import/export. GetBookStructure packages the field layout from
' GetTemplateFieldCollection with the header and detail table names. GetOrCreateDefaultSubset,
' GetFilter_TipoCalculo, GetHelpId and SetHelpDefault register the browsing subset, its buttons, a
' filter and lookup help on first use, and reuse them afterwards. Each concept points to a
' framework stored procedure through IdProcedimiento. NewConceptoCalculo creates that procedure
' and its ten parameters before saving the concept, and Delete removes both using one Id.
' Exporta/Importa and ExportaToXML/ImportaFromXML round-trip the list, and both import paths first
' delete every concept returned by GetConceptosCalculo(0).
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace BusinessLayer
''' <summary>
''' Business layer over CLS_ConseptosCalculoDAL. Most data methods build a fresh DAL on each call;
''' only Save uses the instance created in the constructor.
''' </summary>
Public Class CLS_ConceptosCalculoBAL
    ''' <summary>
    ''' Key used to look up the book, its template and its help record; GetBookStructure also uses
    ''' it as the template description.
    ''' </summary>
    Public Const BookName As String = "Nom_ConceptosCalculo"
    ''' <summary>
    ''' Code under which GetOrCreateDefaultSubset searches for the subset and saves it, so later
    ''' calls find the subset created first.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-Nom_ConceptosCalculo"
    Private m_EntityObjectDAL As GarreVel.DataLayer.CLS_ConseptosCalculoDAL
    ''' <summary>
    ''' Stored as the template version by GetBookStructure.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.6.2"

    Sub New()
        ' Created once here and used only by Save, for both Insert and Update.
        m_EntityObjectDAL = New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
    End Sub

#Region "PlantillaEbook"
    ''' <summary>
    ''' Builds the eleven template fields, all in header section E and all optional. Clave and
    ''' Descripcion are visible text fields with BaseField 1 and 2 and are the only ones given a
    ''' Length. Orden, TipoCalculo and IdProcedimiento are visible, and the six amount fields from
    ''' Cap1 to Grabado are hidden.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim oRes As New CLS_Template_Field_Collection
        Dim Field As New CLS_Template_Fields
        Dim Y_Mov_Header As Double = 5
        Dim Y_Mov As Double = 20
        Dim t_Mov_Header As Double = 0
        Dim t_Mov As Double = 5
        ' The first field is placed after one step, not at the start values. Clave gets Y 25 and
        ' tab 5, Descripcion gets 45 and 10, and Grabado, the eleventh, ends at 225 and 55.
        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.BaseField = 1
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Clave"
        Field.FieldName = "Clave"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = False
        Field.Length = 50
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov
        Field = New CLS_Template_Fields
        Field.BaseField = 2
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Descripcion"
        Field.FieldName = "Descripcion"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 300
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Orden"
        Field.FieldName = "Orden"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = False
        Field.Read_Only = False
        Field.DefaultValue = ""
        ' Letter is set only on the nine fields after Descripcion, starting with A for Orden.
        Field.Letter = "A"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "TipoCalculo"
        Field.FieldName = "TipoCalculo"
        ' SetHelpDefault later finds this field by FieldName TipoCalculo, section E and
        ' ActualizaChecka True, and attaches the calculation-type help to it.
        Field.FieldType = "CLAVE"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = False
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "B"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "IdProcedimiento"
        Field.FieldName = "IdProcedimiento"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = False
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "C"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)
        '@CAP1, @CAP2, @CAP3, @TOTAL, @EXENTO, @GRAVADO
        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Cap1"
        Field.FieldName = "Cap1"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        ' Cap1 through Grabado are hidden. The comment above lists the matching output parameters
        ' that NewConceptoCalculo creates for each procedure.
        Field.Hide = True
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "D"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Cap2"
        Field.FieldName = "Cap2"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = True
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "E"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Cap3"
        Field.FieldName = "Cap3"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = True
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "E"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        'TOTAL
        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Total"
        Field.FieldName = "Total"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = True
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "F"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Exento"
        Field.FieldName = "Exento"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = True
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "G"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Y_Mov_Header += Y_Mov
        t_Mov_Header += t_Mov

        Field = New CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = Y_Mov_Header
        Field.Description = "Grabado"
        Field.FieldName = "Grabado"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = t_Mov_Header
        Field.Width = 112
        Field.Hide = True
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.Letter = "H"
        Field.SectionType = "E"
        Field.ActualizaChecka = True
        oRes.Add(Field)

        Return oRes
    End Function
    ''' <summary>
    ''' Bundles the book info, the template built by GetTemplateFieldCollection and TemplateVersion
    ''' into one structure for AssemblyName. Any failure is rethrown with the method name prefixed
    ''' and the original kept as the inner exception.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        'Te regresa toda la información necesaria para la creación del libro en eBook
        Dim oRes As CLS_BookStructure = Nothing

        Try

            Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
            oBookInfo.Description = "Nomina Conceptos Para Calculo"
            oBookInfo.HeaderTableName = "Nom_ConceptosCalculoENC"
            oBookInfo.DetailTableName = "Nom_ConceptosCalculoDET"
            oBookInfo.Name = BookName
            ' IsForModule together with ModuleName ties the book to the calling assembly.
            oBookInfo.IsForModule = True
            oBookInfo.ModuleName = AssemblyName

            Dim oTemplateInfo As New eBook.BusinessLayer.CLS_Template
            oTemplateInfo.Description = BookName
            oTemplateInfo.Fields = GetTemplateFieldCollection()
            oTemplateInfo.Version = TemplateVersion

            oRes = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, "Book para el registro de Conceptos pra el Calculo de Nomina", oTemplateInfo)

        Catch ex As Exception
            Throw New Exception(String.Format("CLS_ConceptosCalculoBAL.GetBookStructure: {0}", ex.Message), ex)
        End Try

        Return oRes
    End Function
#End Region

#Region "DataBase"
#Region "Operaciones Estándar"
    ''' <summary>
    ''' Thin pass-through to a new DAL. On error the message is written to the console and a new
    ''' Exception carrying only the prefixed message is thrown, so the original exception is not
    ''' attached.
    ''' </summary>
    Public Function GetEntityObject(ByVal ConceptoCalculoInfo As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo) As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo
        Try
            Return New GarreVel.DataLayer.CLS_ConseptosCalculoDAL().GetEntityObject(ConceptoCalculoInfo)
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function
    ''' <summary>
    ''' Looks up one concept by Id; what a missing Id returns is decided by the DAL.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo
        Try
            Return New GarreVel.DataLayer.CLS_ConseptosCalculoDAL().GetEntityObject(Id)
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function ' Regresa un entity object a partir de la clave
    ''' <summary>
    ''' Returns the concepts for a calculation type. Within this class every call passes 0, both
    ''' when exporting and before an import clears the list.
    ''' </summary>
    Public Function GetConceptosCalculo(ByVal TipoCalculo As Double) As List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
        Try
            Return New GarreVel.DataLayer.CLS_ConseptosCalculoDAL().GetConceptosCalculo(TipoCalculo)
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function
    ''' <summary>
    ''' DataTable form of the same query, used by ExportaToXML so the schema can be written together
    ''' with the data.
    ''' </summary>
    Public Function GetConceptosCalculoDT(ByVal TipoCalculo As Double) As DataTable
        Try
            Return New GarreVel.DataLayer.CLS_ConseptosCalculoDAL().GetConceptosCalculoDT(TipoCalculo)
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest Orden for a calculation type as reported by the DAL, wrapped like the
    ''' other pass-throughs.
    ''' </summary>
    Public Function GetMaxOrden(ByVal TipoCalculo As Double) As Integer
        Try
            Return New GarreVel.DataLayer.CLS_ConseptosCalculoDAL().GetMaxOrden(TipoCalculo)
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function 'Regresa el número de orden maximo para el tipo de nomina capturado.

    ''' <summary>
    ''' Id 0 means a new record, and the value returned by Insert becomes the result. Any other Id
    ''' is updated in place and returned unchanged; for example, Id 12 returns 12. A Nothing
    ''' argument throws inside the Try and surfaces as 'CLS_ConceptosCalculoBAL.Save: ...'.
    ''' </summary>
    Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo) As Integer
        Dim Res As Integer = 0
        Try
            If EntityObject IsNot Nothing Then

                'Funciones DAL
                Dim SavedEntityObject As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo
                ' Holds the same object reference, so Res reads the Id of the object just updated.
                SavedEntityObject = EntityObject
                If EntityObject.Id = 0 Then
                    Res = m_EntityObjectDAL.Insert(EntityObject)
                Else
                    m_EntityObjectDAL.Update(EntityObject)
                    Res = SavedEntityObject.Id
                End If

            Else
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.Save: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return Res
    End Function ' Graba el objeto en la base de datos
    ''' <summary>
    ''' Removes the concept row and then the framework procedure, passing the same integer to both
    ''' deletes; the importers call it with each concept's IdProcedimiento. The result is the value
    ''' returned by the procedure delete. If the first delete throws, the second never runs.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim Res As Integer = 0

            Dim oConseptosCalculoDAL As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL()
            oConseptosCalculoDAL.Delete(Id)


            Dim oProcedimientosBAL As New eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
            Res = oProcedimientosBAL.Delete(Id)

            Return Res
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.Save: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the reset to the DAL. No Return statement runs, so callers always receive the
    ''' Integer default 0.
    ''' </summary>
    Public Function ResetCalculo() As Integer
        Try
            Dim oConseptosCalculoDAL As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL()
            oConseptosCalculoDAL.ResetCalculo()
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_ConceptosCalculoBAL.ResetCalculo: {0}", ex.Message)
            System.Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function
#End Region
#End Region

#Region "Métodos Libro."
    ''' <summary>
    ''' Returns the subset saved under SubSetName, creating it only when it is missing and the book
    ''' already exists. If GetId gives 0 or less, nothing is created and Nothing is returned, so the
    ''' book must be registered first.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
        'Creación del subset para organización de la consulta de los libros

        'Hay que crear el subconjunto de libros
        Dim oRes As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = Nothing
        Dim oSubSetBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet
        Dim oSubSet As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = oSubSetBAL.GetSubSetConfiguration(SubSetName)

        If oSubSet IsNot Nothing Then
            oRes = oSubSet
        Else
            'Hay que crearlo
            Dim oBookBAL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
            Dim BookId As Integer = oBookBAL.GetId(BookName)
            If BookId > 0 Then
                'Se crea un nuevo subconjunto
                oSubSet = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                ' The subset is browse-only: editing and new rows are turned off, Excel export and
                ' preview are shown, and the email button is hidden. All changes go through the
                ' program buttons below.
                oSubSet.AllowEdit = False
                oSubSet.AllowNew = False
                oSubSet.Code = SubSetName
                oSubSet.DisplayEmailButton = False
                oSubSet.DisplayExcelButton = True
                oSubSet.DisplayPreviewButton = True
                oSubSet.SourceId = BookId
                oSubSet.SourceType = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.BOOK
                oSubSet.Title = "Conceptos para Calculo"
                ' The filter is found or created before the subset is saved, so the saved record
                ' carries its FilterId.
                oSubSet.FilterId = GetFilter_TipoCalculo(BookName)
                ' The Id returned by Save is stored back because every button below links to the
                ' subset through IdConfiguracion.
                oSubSet.Id = oSubSetBAL.Save(oSubSet)

                'Nuevo concepto para el cálculo
                Dim oNewButton As New eBook.BusinessLayer.InternalBooks.CLS_Button
                ' One button service saves six configurations in turn. Each gets a fresh
                ' ButtonInfo, so an already saved object is never modified and saved again.
                Dim oNewBtnCnf As New eBook.EntityObjects.InternalBooks.CLS_ButtonInfo
                oNewBtnCnf.ProgramName = "Consoft"
                oNewBtnCnf.ProgramSectionName = "Subconjunto"
                oNewBtnCnf.Prompt = "Nuevo"
                oNewBtnCnf.Description = "Agregar cálculo a un concepto."
                oNewBtnCnf.ProcessType = eBook.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.PROGRAM_EJECUTION
                oNewBtnCnf.ExeFullPath = "espirit1.exe"
                ' Parameters are passed as a single string of tokens. New, Import and Export pass
                ' only &USR, &PASS and an action word; Edit and Delete add &IDPROCEDIMIENTO, and
                ' Order adds &TIPOCALCULO.
                oNewBtnCnf.ExeParameters = "&USR &PASS CONCEPTONUEVO"
                oNewBtnCnf.IdConfiguracion = oSubSet.Id
                oNewButton.Save(oNewBtnCnf)

                oNewBtnCnf = New eBook.EntityObjects.InternalBooks.CLS_ButtonInfo
                oNewBtnCnf.ProgramName = "Consoft"
                oNewBtnCnf.ProgramSectionName = "Subconjunto"
                oNewBtnCnf.Prompt = "Editar"
                oNewBtnCnf.Description = "Editar cálculo de un concepto."
                oNewBtnCnf.ProcessType = eBook.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.PROGRAM_EJECUTION
                oNewBtnCnf.ExeFullPath = "Espirit1.exe"
                oNewBtnCnf.ExeParameters = "&USR &PASS CONCEPTOEDITAR &IDPROCEDIMIENTO"
                oNewBtnCnf.IdConfiguracion = oSubSet.Id
                oNewButton.Save(oNewBtnCnf)

                oNewBtnCnf = New eBook.EntityObjects.InternalBooks.CLS_ButtonInfo
                oNewBtnCnf.ProgramName = "Consoft"
                oNewBtnCnf.ProgramSectionName = "Subconjunto"
                oNewBtnCnf.Prompt = "Eliminar"
                oNewBtnCnf.Description = "Eliminar concepto del cálculo."
                oNewBtnCnf.ProcessType = eBook.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.PROGRAM_EJECUTION
                oNewBtnCnf.ExeFullPath = "Espirit1.exe"
                oNewBtnCnf.ExeParameters = "&USR &PASS CONCEPTOELIMINAR &IDPROCEDIMIENTO"
                oNewBtnCnf.IdConfiguracion = oSubSet.Id
                oNewButton.Save(oNewBtnCnf)

                oNewBtnCnf = New eBook.EntityObjects.InternalBooks.CLS_ButtonInfo
                oNewBtnCnf.ProgramName = "Consoft"
                oNewBtnCnf.ProgramSectionName = "Subconjunto"
                oNewBtnCnf.Prompt = "Importar"
                oNewBtnCnf.Description = "Importa Todos los conceptostomando de archivos preconfigurados."
                oNewBtnCnf.ProcessType = eBook.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.PROGRAM_EJECUTION
                oNewBtnCnf.ExeFullPath = "Espirit1.exe"
                oNewBtnCnf.ExeParameters = "&USR &PASS CONCEPTOIMPORTAR"
                oNewBtnCnf.IdConfiguracion = oSubSet.Id
                oNewButton.Save(oNewBtnCnf)

                oNewBtnCnf = New eBook.EntityObjects.InternalBooks.CLS_ButtonInfo
                oNewBtnCnf.ProgramName = "Consoft"
                oNewBtnCnf.ProgramSectionName = "Subconjunto"
                oNewBtnCnf.Prompt = "Exportar"
                oNewBtnCnf.Description = "Exporta Todos los conceptos a archivos preconfigurados."
                oNewBtnCnf.ProcessType = eBook.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.PROGRAM_EJECUTION
                oNewBtnCnf.ExeFullPath = "Espirit1.exe"
                oNewBtnCnf.ExeParameters = "&USR &PASS CONCEPTOEXPORTAR"
                oNewBtnCnf.IdConfiguracion = oSubSet.Id
                oNewButton.Save(oNewBtnCnf)

                oNewBtnCnf = New eBook.EntityObjects.InternalBooks.CLS_ButtonInfo
                oNewBtnCnf.ProgramName = "Consoft"
                oNewBtnCnf.ProgramSectionName = "Subconjunto"
                oNewBtnCnf.Prompt = "Ordenar"
                oNewBtnCnf.Description = "Ordena Conceptos de un tipo de nomina para su calculo."
                oNewBtnCnf.ProcessType = eBook.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.PROGRAM_EJECUTION
                oNewBtnCnf.ExeFullPath = "Espirit1.exe"
                oNewBtnCnf.ExeParameters = "&USR &PASS CONCEPTOORDENAR &TIPOCALCULO"
                oNewBtnCnf.IdConfiguracion = oSubSet.Id
                oNewButton.Save(oNewBtnCnf)

                ' The same subset object, now holding its saved Id, is returned.
                oRes = oSubSet


            End If
        End If
        Return oRes
    End Function

    ''' <summary>
    ''' Finds the TipoCalculo filter of this book's template by its description, which embeds the
    ''' template Id, and builds the filter only when none exists. For template Id 7 the key is
    ''' 'Conceptos por tipo de calculo Book: 7'. The parameter shadows the BookName constant.
    ''' </summary>
    Public Function GetFilter_TipoCalculo(ByVal BookName As String) As Integer
        Try
            Dim FilterId As Integer
            'Los filtros pueden crear sólo desde el servidor
            Dim TemplateId As Integer = New eBook.BusinessLayer.CLS_Template(BookName).Id

            Dim oFilterBAL As New eBook.BusinessLayer.InternalBooks.CLS_TemplateFilters
            oFilterBAL.FilterDescription = "Conceptos por tipo de calculo Book: " & TemplateId.ToString
            Dim oFilters As List(Of eBook.BusinessLayer.InternalBooks.CLS_TemplateFilters) = eBook.BusinessLayer.InternalBooks.CLS_TemplateFilters.FindBy(oFilterBAL)

            If oFilters IsNot Nothing AndAlso oFilters.Count > 0 Then
                ' When several filters match, the first one in the list wins.
                FilterId = oFilters(0).FilterId
            Else
                oFilterBAL.TemplateId = TemplateId
                ' The selection compares TipoCalculo with the variable @ftro1, which the single
                ' detail below defines.
                oFilterBAL.FilterSelection = "[TipoCalculo] = @ftro1"

                Dim oFilterDetBal As New eBook.BusinessLayer.CLS_TemplateFilters_Detail
                ' The detail binds @ftro1 to the TipoCalculo header field with operator =, and its
                ' lookup help comes from CLS_TipoCalculoBAL.GetHelpId.
                oFilterDetBal.VariableName = "@ftro1"
                oFilterDetBal.Concatena = "Y"
                oFilterDetBal.FieldName = "TipoCalculo"
                oFilterDetBal.FieldDescription = "TipoCalculo"
                oFilterDetBal.FieldBookType = "NUMERO"
                oFilterDetBal.SectionType = "E"
                oFilterDetBal.Operator = "="
                oFilterDetBal.DefValue = "@ftro1"
                oFilterDetBal.Ask = True
                'TipoCalculo
                oFilterDetBal.FieldHelpId = New GarreVel.BusinessLayer.CLS_TipoCalculoBAL().GetHelpId

                oFilterBAL.FilterCollection = New List(Of eBook.BusinessLayer.CLS_TemplateFilters_Detail)
                oFilterBAL.FilterCollection.Add(oFilterDetBal)

                ' Save returns the new filter's Id. That Id becomes this method's result and,
                ' through GetOrCreateDefaultSubset, the subset's FilterId.
                FilterId = oFilterBAL.Save()

            End If
            Return FilterId
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Id of this book's lookup help, creating it on first use. When the book is
    ''' missing or its Id is 0 or less, the Integer default 0 is returned.
    ''' </summary>
    Public Function GetHelpId() As Integer
        Try
            Dim oRes As Integer
            Dim oBook As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            oBook = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook(BookName)

            If oBook IsNot Nothing AndAlso oBook.Id > 0 Then
                Dim oFilter As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
                Dim oHelpBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_HELP

                ' The description is the search key. Because oFilter is reused for the save, it
                ' also becomes the description of a newly created record, so the next call finds
                ' that record. Here the key is 'AYUDA-Nom_ConceptosCalculo'.
                oFilter.Description = String.Format("AYUDA-{0}", BookName)
                Dim oFiltered As List(Of eBook.EntityObjects.CLS_TabEstInfo) = oHelpBAL.FindBy(oFilter)

                If oFiltered IsNot Nothing AndAlso oFiltered.Count > 0 Then
                    oRes = oFiltered(0).Id
                Else
                    ' The help lists Clave and Descripcion from the book's header table.
                    oFilter.Field1 = "Clave"
                    oFilter.Field2 = "Descripcion"
                    oFilter.Header1 = "Clave"
                    oFilter.Header2 = "Descripcion"
                    oFilter.TableName = oBook.HeaderTableName  'Hay un Bug que toma la tabla del detail y eso está mal
                    ' Code joins 'AF4-' and the book Id; for example, book 9 gives 'AF4-9'.
                    oFilter.Code = "AF4-" + oBook.Id.ToString
                    oFilter.Status = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo.eStatus.ACTIVE
                    oRes = oHelpBAL.Save(oFilter)
                End If
            End If
            Return oRes
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Attaches the calculation-type help to this book's TipoCalculo template field. The book is
    ''' fetched before the Try and oBook.TemplateId is read without a Nothing check, so the book
    ''' must already exist.
    ''' </summary>
    Public Sub SetHelpDefault()
        'El registro de un libro se refiere a si el libro existe o no en la aplicación
        Dim oBook As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
        oBook = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook(BookName)
        Try

            'Vamos a crear los helpId
            Dim oTipoCalculoBAL As New GarreVel.BusinessLayer.CLS_TipoCalculoBAL
            'Tipo de Calculo
            Dim Field As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = _
                eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "TipoCalculo", .SectionType = "E", .ActualizaChecka = True, .TemplateId = oBook.TemplateId})

            ' Only the first matching field is updated and saved; with no match nothing changes.
            If Field IsNot Nothing AndAlso Field.Count > 0 Then
                Dim oField As eBook.BusinessLayer.CLS_Template_Fields
                oField = Field(0)
                oField.HelpId = oTipoCalculoBAL.GetHelpId
                oField.Save()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Exportar importar"

    ''' <summary>
    ''' Writes Calculo.txt with one pipe-separated line per concept, plus one .txt file per
    ''' procedure holding its SQL text, all in Directorio, which is created if absent. Existing
    ''' files with the same names are deleted first. Returns 1 on success; errors propagate to the
    ''' caller.
    ''' </summary>
    Public Function Exporta(ByVal Directorio As String) As Integer
        Try
            If IO.Directory.Exists(Directorio) = False Then
                IO.Directory.CreateDirectory(Directorio)
            End If

            Dim FileName As String = String.Format("{0}\Calculo.txt", Directorio)

            If IO.File.Exists(FileName) = True Then
                IO.File.Delete(FileName)
            End If
            ' The main file stays open for the whole loop and is closed in Finally, even when a
            ' concept fails.
            Dim mFile As IO.FileStream = IO.File.Create(FileName)
            Try
            Dim mFileInfo As New IO.FileInfo(FileName)

            Dim Line As String = ""

            Dim oConceptosCalculo As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            Dim oProcedimientosBAL As New eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
            oConceptosCalculo = GetConceptosCalculo(0)

            For Each oConcepto As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo In oConceptosCalculo
                Dim oProcedimiento As New eBook.EntityObjects.InternalBooks.CLS_ProceduresDbInfo
                With oConcepto
                    ' The procedure is loaded by the concept's IdProcedimiento. Its Name, which
                    ' NewConceptoCalculo builds as Clave_TipoCalculo, names the SQL file.
                    oProcedimiento = oProcedimientosBAL.GetEntityObjects(oConcepto.IdProcedimiento)
                    Dim SPNewFileName As String = String.Format("{0}\{1}.txt", mFileInfo.Directory, oProcedimiento.Name)
                    ' The fields are Id, Clave, Descripcion, Orden, TipoCalculo, IdProcedimiento
                    ' and the SQL file name. For example, Id 3, Clave P01, Descripcion Sueldo,
                    ' Orden 1, type 2 and procedure 15 named P01_2 give
                    ' '3|P01|Sueldo|1|2|15|P01_2.txt'. Importa reads positions 1 to 4 and 6, and
                    ' text containing '|' would split into extra fields there.
                    Line = String.Format("{0}|{1}|{2}|{3}|{4}|{5}|{6}.txt{7}", .Id, .Clave, .Descripcion, .Orden, .TipoCalculo, .IdProcedimiento, oProcedimiento.Name, vbNewLine)

                    ' GetBytes on UTF8Encoding(True) returns no byte-order mark, so the lines
                    ' concatenate as plain UTF-8.
                    Dim Concepto() As Byte = New System.Text.UTF8Encoding(True).GetBytes(Line)
                    mFile.Write(Concepto, 0, Concepto.Length)

                    'Vamos a escribir un archivo de texto para el Procedimiento
                    If IO.File.Exists(SPNewFileName) Then
                        IO.File.Delete(SPNewFileName)
                    End If
                    ' Each procedure file is closed in its own Finally before the next concept
                    ' starts.
                    Dim mFileSP As IO.FileStream = IO.File.Create(SPNewFileName)
                    Try
                    Dim StoredProc() As Byte = New System.Text.UTF8Encoding(True).GetBytes(oProcedimiento.StoredProcedure)
                    mFileSP.Write(StoredProc, 0, StoredProc.Length)
                    Finally
                    mFileSP.Close()
                    mFileSP.Dispose()
                    End Try
                End With
            Next
            Finally
            mFile.Close()
            mFile.Dispose()
            End Try

            Return 1
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Writes GetConceptosCalculoDT(0) as XML including its schema, and File.Create replaces any
    ''' existing file. ImportaFromXML expects the table to carry Clave, Descripcion, Orden,
    ''' TipoCalculo and StoredProcedure columns.
    ''' </summary>
    Public Function ExportaToXML(ByVal FileName As String) As Integer
        Try

            Dim dt As DataTable = GetConceptosCalculoDT(0)
            ' The table name becomes the XML element name for each row.
            dt.TableName = "ConceptosCalculo"

            Dim StrWrt As New IO.StringWriter
            dt.WriteXml(StrWrt, System.Data.XmlWriteMode.WriteSchema, False)

            Dim mFile As IO.FileStream = IO.File.Create(FileName)
            ' The whole document is built in memory by the StringWriter and then encoded once.
            Dim infoReadBuffXML() As Byte = New System.Text.UTF8Encoding(True).GetBytes(StrWrt.ToString)
            mFile.Write(infoReadBuffXML, 0, infoReadBuffXML.Length)
            mFile.Close()
            mFile.Dispose()

            Return 1
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Replaces the stored concepts with those listed in CALCULO.txt under Directorio. All existing
    ''' concepts are deleted before the file is opened, and each line is then re-created through
    ''' NewConceptoCalculo, so new procedure and concept Ids are assigned. Returns True when the
    ''' whole file has been read.
    ''' </summary>
    Public Function Importa(ByVal Directorio As String) As Boolean
        Try
            Dim oBAL As New CLS_ConceptosCalculoBAL

            'Vamos a eliminar los elementos que tenemos en este momento
            Dim ListCalculos As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            ListCalculos = oBAL.GetConceptosCalculo(0)

            For Each item As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo In ListCalculos
                oBAL.Delete(item.IdProcedimiento)
            Next
            'y volvemo a importar


            Dim FileName As String = String.Format("{0}\CALCULO.txt", Directorio)
            ' The file name differs in case from the Calculo.txt written by Exporta, which matters
            ' only on a case-sensitive file system.
            Dim FileInfo As New IO.FileInfo(FileName)
            Dim mFile As New IO.StreamReader(FileName)
            Try
            Dim Line As String
            Line = mFile.ReadLine

            ' VB treats Nothing and an empty string as equal here, so reading stops at the end of
            ' the file or at the first blank line.
            Do While Line <> vbNullString

                ' Each line needs at least seven fields. Index 0 (Id) and index 5
                ' (IdProcedimiento) are ignored because new Ids are created.
                Dim Campos As String() = Line.Split(New Char() {"|"c})
                Dim CalculoInfo As New GarreVel.EntityObjects.CLS_ConceptosCalculoInfo
                CalculoInfo.Clave = Campos(1)
                CalculoInfo.Descripcion = Campos(2)
                ' Orden and TipoCalculo are assigned from strings and converted implicitly.
                CalculoInfo.Orden = Campos(3)
                CalculoInfo.TipoCalculo = Campos(4)

                ' The SQL file is resolved against the import folder and must stay inside it. With
                ' folder C:\exp, 'P01_2.txt' resolves to C:\exp\P01_2.txt and passes, while
                ' '..\x.txt' resolves to C:\x.txt and throws. Lines before a failing one have
                ' already been imported.
                Dim SqlSPFileName As String = IO.Path.GetFullPath(String.Format("{0}\{1}", FileInfo.Directory.FullName, Campos(6)))
                If Not IsInsideFolder(FileInfo.Directory.FullName, SqlSPFileName) Then
                    Throw New Exception(String.Format("El archivo del procedimiento {0} está fuera del directorio de importación.", Campos(6)))
                End If
                Dim SQLCalculoSP As String = IO.File.ReadAllText(SqlSPFileName)

                oBAL.NewConceptoCalculo(CalculoInfo, SQLCalculoSP)

                Line = mFile.ReadLine
            Loop
            Finally
            mFile.Close()
            End Try

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Compares fully resolved paths case-insensitively. The trailing separator is added so that a
    ''' sibling such as C:\exp2\a.txt does not match the base C:\exp.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal FolderPath As String, ByVal FilePath As String) As Boolean
        Dim BaseFolder As String = IO.Path.GetFullPath(FolderPath)
        If Not BaseFolder.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then
            BaseFolder &= IO.Path.DirectorySeparatorChar
        End If
        Return IO.Path.GetFullPath(FilePath).StartsWith(BaseFolder, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' XML counterpart of Importa: deletes every concept first, then re-creates one concept and its
    ''' procedure for each row of the file written by ExportaToXML.
    ''' </summary>
    Public Function ImportaFromXML(ByVal FileName As String) As Boolean
        Try
            Dim oBAL As New CLS_ConceptosCalculoBAL

            'Vamos a eliminar los elementos que tenemos en este momento
            Dim ListCalculos As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            ListCalculos = oBAL.GetConceptosCalculo(0)

            For Each item As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo In ListCalculos
                oBAL.Delete(item.IdProcedimiento)
            Next
            'y volvemo a importar

            Dim dt As New DataTable
            ' ReadXml on an empty DataTable relies on the schema that ExportaToXML embeds; without
            ' it the columns cannot be built.
            dt.ReadXml(FileName)

            For Each row As DataRow In dt.Rows
                Dim CalculoInfo As New GarreVel.EntityObjects.CLS_ConceptosCalculoInfo
                CalculoInfo.Clave = row.Item("Clave")
                CalculoInfo.Descripcion = row.Item("Descripcion")
                CalculoInfo.Orden = row.Item("Orden")
                CalculoInfo.TipoCalculo = row.Item("TipoCalculo")

                ' The SQL text comes from the StoredProcedure column, so the exported table has to
                ' include that column.
                Dim SQLCalculoSP As String = row.Item("StoredProcedure")

                oBAL.NewConceptoCalculo(CalculoInfo, SQLCalculoSP)
            Next

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Manejo del SubSet"
    ''' <summary>
    ''' Creates a framework stored procedure from sqlSP, gives it the ten standard parameters, then
    ''' saves the concept pointing to it. Returns True once the concept is saved. If the procedure
    ''' save returns 0 or less, nothing else happens and the Boolean default False is returned.
    ''' </summary>
    Public Function NewConceptoCalculo(ByVal ConceptoCalculoInfo As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo, ByVal sqlSP As String) As Boolean
        Try
            'Crear el concepto de Calculo y crear el procedimiento para el calculo
            Dim oProcDbBAL As New eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
            Dim oPrgParamBAL As New eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL
            Dim oProcDbInfo As New eBook.EntityObjects.InternalBooks.CLS_ProceduresDbInfo
            Dim oPrgParamColection As List(Of eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo)
            oPrgParamColection = New List(Of eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo)
            With oProcDbInfo
                ' Name, description and code derive from the trimmed Clave and TipoCalculo. Clave
                ' 'P01 ' with type 2 gives Name 'P01_2', Description 'Concepto: P01 TN: 2' and
                ' Code 'Procedure_P01_2'. Exporta later uses Name as the SQL file name.
                .Name = String.Format("{0}_{1}", ConceptoCalculoInfo.Clave.ToString.Trim, ConceptoCalculoInfo.TipoCalculo.ToString.Trim)
                .Description = String.Format("Concepto: {0} TN: {1}", ConceptoCalculoInfo.Clave.ToString.Trim, ConceptoCalculoInfo.TipoCalculo.ToString.Trim)
                .Code = String.Format("Procedure_{0}", .Name)
                .StoredProcedure = sqlSP
            End With

            Dim ProcId As Integer = oProcDbBAL.Save(oProcDbInfo)
            Dim PrgPrmtId As Integer = 0
            ' Parameters are saved only after the procedure has an Id. The first four, @E, @T, @P
            ' and @ISCAP, are ENTRADA text inputs.
            If ProcId > 0 Then

                ' @E, @T, @P, @ISCAP, @CAP1, @CAP2, @CAP3, @TOTAL, @EXENTO, @GRAVADO
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@E", .Description = "Empresa", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@T", .Description = "Trabajadores", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@P", .Description = "Periodo", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@ISCAP", .Description = "Capturado", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "0", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                ' From @CAP1 on, the parameters are numeric SALIDA values with default 0, matching
                ' the hidden template fields Cap1 to Grabado.
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@CAP1", .Description = "Captura 1", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@CAP2", .Description = "Captura 2", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@CAP3", .Description = "Captura 3", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@TOTAL", .Description = "Total", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@EXENTO", .Description = "Exento", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})
                ' PrgPrmtId keeps only the Id returned by the last save, the one for @GRAVADO.
                PrgPrmtId = oPrgParamBAL.Save(New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo With {.ProcedureId = ProcId, .Name = "@GRAVADO", .Description = "Gravado", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                ' The procedure is re-read after its parameters exist and is then passed to
                ' UpdateBaseStoredProcedure.
                oProcDbInfo = oProcDbBAL.GetEntityObjects(ProcId)
                oPrgParamColection = oPrgParamBAL.GetEntityObjectsList(PrgPrmtId)

                oProcDbBAL.UpdateBaseStoredProcedure(oProcDbInfo)

                If ProcId > 0 Then
                    Dim oConseptosCalculoBAL As New CLS_ConceptosCalculoBAL
                    ' The concept's Id is left as passed. Id 0, as both importers supply, makes
                    ' Save insert; an existing Id updates that row with the new procedure.
                    ConceptoCalculoInfo.IdProcedimiento = ProcId
                    oConseptosCalculoBAL.Save(ConceptoCalculoInfo)
                    Return True
                End If
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region


End Class
End Namespace
