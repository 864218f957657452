' Maintains the calculation-concept catalog that is stored as the book Nom_ConceptosCalculo. It
' describes the book's form fields and structure, passes reads, saves and deletes to
' CLS_ConseptosCalculoDAL, and creates the subset, filter and help records the first time they are
' requested. Each concept points to a stored-procedure record through IdProcedimiento.
' NewConceptoCalculo creates that record together with its SQL and parameters, then saves the
' concept, and both importers build concepts only through it. Exporta and ExportaToXML write every
' concept and its procedure SQL to a pipe-delimited index plus one file per procedure, or to one
' XML file with a schema. Importa and ImportaFromXML first delete every existing concept, then
' rebuild the catalog from those files.
Imports System.IO
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.ESPIRIT.DataLayer
Imports LORVAVEX.ESPIRIT.EntityObjects

Namespace Zalbeno.BusinessLayer
''' <summary>
''' Business layer for the concept book. BookName and SubSetName are the keys used to look up the
''' book, its subset, its help entry and its template, so renaming either makes the lookup methods
''' create new records on their next call.
''' </summary>
Public Class CLS_ConceptosCalculoBAL
    Public Const BookName As String = "Nom_ConceptosCalculo"
    Public Const SubSetName As String = "SubSet-Nom_ConceptosCalculo"
    ''' <summary>
    ''' Only Save uses this shared DAL instance; every other data method creates its own
    ''' CLS_ConseptosCalculoDAL for each call.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL()
    Public Const TemplateVersion As String = "4.4.6.2"
    ''' <summary>
    ''' Builds the book's eleven header fields in form order: Clave, Descripcion, Orden,
    ''' TipoCalculo, IdProcedimiento, Cap1, Cap2, Cap3, Total, Exento, Grabado. Each field is placed
    ''' 20 units below the previous one, and each tab stop is 5 higher. The steps happen before each
    ''' field is created, so the first field lands at Y 25 with tab 5, and the eleventh at Y 225
    ''' with tab 55.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim _Template_Field_Collection As CLS_Template_Field_Collection = New CLS_Template_Field_Collection
        'Encabezado
        Dim _Template_Fields As CLS_Template_Fields = New CLS_Template_Fields
        Dim yPos As Double = 5
        Dim yPos_Increment As Double = 20
        Dim TabIndex As Double = 0
        Dim TabIndex_Increment As Double = 5
        Dim defaultvalue As String = ""
        ' Advancing here, before the first field, is what moves Clave from the starting Y of 5
        ' down to 25.
        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        ' Only Clave and Descripcion set BaseField, to 1 and 2. The later fields leave it unset
        ' and carry a Letter instead.
        _Template_Fields.BaseField = 1
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Clave"
        _Template_Fields.FieldName = "Clave"
        _Template_Fields.FieldType = "TEXTO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = False
        _Template_Fields.Length = 50
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        ' Every field in this template uses section "E". SetHelpDefault and the TipoCalculo filter
        ' detail search by that same section value.
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.BaseField = 2
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Descripcion"
        _Template_Fields.FieldName = "Descripcion"
        _Template_Fields.FieldType = "TEXTO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 300
        _Template_Fields.Hide = False
        _Template_Fields.Length = 500
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        ' From Orden onward the fields set a Letter and no Length, unlike the two text fields
        ' above.
        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Orden"
        _Template_Fields.FieldName = "Orden"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = False
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "A"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        ' The TipoCalculo field is the one SetHelpDefault later finds by name and section to
        ' attach the calculation-type help. It is also the column the subset filter in
        ' GetFilter_TipoCalculo compares against.
        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "TipoCalculo"
        _Template_Fields.FieldName = "TipoCalculo"
        _Template_Fields.FieldType = "CLAVE"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = False
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "B"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        ' IdProcedimiento holds the id of the stored-procedure record that NewConceptoCalculo
        ' creates and then writes back into the concept.
        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "IdProcedimiento"
        _Template_Fields.FieldName = "IdProcedimiento"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = False
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "C"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        ' Cap1 through Grabado are hidden on the form (Hide = True). NewConceptoCalculo registers
        ' output parameters with similar names, such as @CAP1, @TOTAL and @EXENTO.
        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Cap1"
        _Template_Fields.FieldName = "Cap1"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = True
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "D"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Cap2"
        _Template_Fields.FieldName = "Cap2"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = True
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "E"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Cap3"
        _Template_Fields.FieldName = "Cap3"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = True
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "E"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Total"
        _Template_Fields.FieldName = "Total"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = True
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "F"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Exento"
        _Template_Fields.FieldName = "Exento"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = True
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "G"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        yPos += yPos_Increment
        TabIndex += TabIndex_Increment

        _Template_Fields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
        _Template_Fields.Coord_X = 5
        _Template_Fields.Coord_Y = yPos
        _Template_Fields.Description = "Grabado"
        _Template_Fields.FieldName = "Grabado"
        _Template_Fields.FieldType = "NUMERO"
        _Template_Fields.isMandatory = False
        _Template_Fields.TabIndex = TabIndex
        _Template_Fields.Width = 112
        _Template_Fields.Hide = True
        _Template_Fields.Read_Only = False
        _Template_Fields.DefaultValue = ""
        _Template_Fields.Letter = "H"
        _Template_Fields.SectionType = "E"
        _Template_Fields.ActualizaChecka = True
        _Template_Field_Collection.Add(_Template_Fields)

        ' The collection is rebuilt on each call, so GetBookStructure always receives a new set of
        ' field objects.
        Return _Template_Field_Collection
    End Function

    ''' <summary>
    ''' Assembles the book definition: the book info with its header and detail table names, plus a
    ''' template that holds the fields from GetTemplateFieldCollection. Any failure is rethrown with
    ''' the method name as a prefix, and the original error is kept as the inner exception.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        Dim _Template As CLS_Template
        Dim _EntityBookStrucure As CLS_BookStructure = Nothing
        Try
            Dim _bookinfo As CLS_BookInfo = New CLS_BookInfo()
            With _bookinfo
                .Description = "Nomina Conceptos Para Calculo"
                .HeaderTableName = "Nom_ConceptosCalculoENC"
                .DetailTableName = "Nom_ConceptosCalculoDET"
                .Name = BookName
                .IsForModule = True
                ' AssemblyName is passed both as the module name here and as the first constructor
                ' argument below, so both refer to the same calling module.
                .ModuleName = AssemblyName
            End With
            _Template = New CLS_Template()
            With _Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                ' The template is labelled with TemplateVersion, so a change to the field layout
                ' above normally goes together with a change to that constant.
                .Version = TemplateVersion
            End With
            _EntityBookStrucure = New CLS_BookStructure(AssemblyName, _bookinfo, "Book para el registro de Conceptos pra el Calculo de Nomina", _Template)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(msg, ex)
        End Try

        Return _EntityBookStrucure
    End Function

    ''' <summary>
    ''' Loads one concept from the DAL using the criteria in the given object. Errors are written to
    ''' the console and rethrown as a new Exception that carries only the prefixed message, not the
    ''' original exception.
    ''' </summary>
    Public Function GetEntityObject(ByVal ConceptoCalculoInfo As CLS_ConceptosCalculoInfo) As CLS_ConceptosCalculoInfo
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            Return _DataAccesLayer.GetEntityObject(ConceptoCalculoInfo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Loads one concept by its Id through a new DAL instance. It reports and rethrows errors the
    ''' same way as the criteria overload.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_ConceptosCalculoInfo
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            Return _DataAccesLayer.GetEntityObject(Id)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the concepts for a calculation type as entity objects. Exporta, Importa and
    ''' ImportaFromXML all call it with 0, and how the DAL treats that value decides which concepts
    ''' those methods process.
    ''' </summary>
    Public Function GetConceptosCalculo(TipoCalculo As Double) As List(Of CLS_ConceptosCalculoInfo)
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            Return _DataAccesLayer.GetConceptosCalculo(TipoCalculo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same concepts as a DataTable. ExportaToXML serializes the result directly, so
    ''' the columns this query returns become the XML format that ImportaFromXML reads.
    ''' </summary>
    Public Function GetConceptosCalculoDT(TipoCalculo As Double) As DataTable
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            Return _DataAccesLayer.GetConceptosCalculoDT(TipoCalculo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Asks the DAL for the highest Orden within one calculation type. This class does not compute
    ''' or change the value.
    ''' </summary>
    Public Function GetMaxOrden(TipoCalculo As Double) As Integer
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            Return _DataAccesLayer.GetMaxOrden(TipoCalculo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Chooses insert or update by Id. An Id of 0 means a new row, so Insert runs and its returned
    ''' key becomes the result. Any other Id runs Update and returns that same Id. For example, Id 0
    ''' might come back as 17 from Insert, while Id 42 returns 42. A Nothing argument raises an
    ''' error that is caught below and rethrown with the "CLS_ConceptosCalculoBAL.Save:" prefix.
    ''' </summary>
    Public Function Save(ByVal [EntityObject] As CLS_ConceptosCalculoInfo) As Integer
        Dim _Id As Integer = 0
        Try
            If [EntityObject] IsNot Nothing Then
                With [EntityObject]
                    ' NewConceptoCalculo relies on this branch: the concept objects it receives
                    ' from the importers are new instances, so they reach Insert.
                    If [EntityObject].Id = 0 Then
                        _Id = m_EntityObjectDAL.Insert([EntityObject])
                    Else
                        m_EntityObjectDAL.Update([EntityObject])
                        _Id = .Id
                    End If
                End With
            Else
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
            Return _Id

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.Save: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return _Id
    End Function

    ''' <summary>
    ''' Deletes the concept row, then deletes the stored-procedure record with the same number, and
    ''' returns the result of the second delete. Because one value serves both deletes, Importa and
    ''' ImportaFromXML pass each concept's IdProcedimiento.
    ''' </summary>
    Public Function Delete(Id As Integer) As Integer
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            _DataAccesLayer.Delete(Id)
            ' The procedure delete runs only after the concept delete returns without error; if
            ' the first delete throws, the procedure record is left in place.
            Dim _ProceduresBAL As CLS_ProceduresDbBAL = New CLS_ProceduresDbBAL()
            Return _ProceduresBAL.Delete(Id)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.Save: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Passes the reset straight to the DAL's ResetCalculo. Errors are logged and rethrown with the
    ''' method name as a prefix.
    ''' </summary>
    Public Function ResetCalculo() As Integer
        Try
            Dim _DataAccesLayer As CLS_ConseptosCalculoDAL = New CLS_ConseptosCalculoDAL
            _DataAccesLayer.ResetCalculo()
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.ResetCalculo: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the subset configuration stored under SubSetName, creating it on first use. Creation
    ''' requires the book to be registered already: if CLS_Book.GetId returns 0 or less, nothing is
    ''' saved and the method returns Nothing. A later call after the book exists will create the
    ''' subset then.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
        Dim _SubsetInfo As CLS_SubsetInfo = Nothing
        Dim _SubsetBal As CLS_SubSet = New CLS_SubSet()
        Dim _SubsetConfigInfo As CLS_SubsetInfo = _SubsetBal.GetSubSetConfiguration(SubSetName)
        ' An existing configuration is returned as it is, so changes to the settings or buttons
        ' below affect only databases where the subset has not yet been created.
        If _SubsetConfigInfo IsNot Nothing Then
            ' Entonces regresamos la configuración correspondiente
            _SubsetInfo = _SubsetConfigInfo
        Else
            Dim _BookBal As CLS_Book = New CLS_Book()
            'Obtener Book ID
            Dim _BookId As Integer = _BookBal.GetId(BookName)
            If _BookId > 0 Then
                _SubsetConfigInfo = New CLS_SubsetInfo()
                With _SubsetConfigInfo
                    ' The subset is read-only (AllowEdit and AllowNew are off). Adding and editing
                    ' go through the external-program buttons defined below instead.
                    .AllowEdit = False
                    .AllowNew = False
                    .Code = SubSetName
                    .DisplayEmailButton = False
                    .DisplayExcelButton = True
                    .DisplayPreviewButton = True
                    .SourceId = _BookId
                    .SourceType = CLS_SubsetInfo.eSubSetSourceType.Book
                    .Title = "Conceptos para Calculo"
                    ' This call may itself create and save the TipoCalculo filter, so building the
                    ' subset also writes a filter record.
                    .FilterId = GetFilter_TipoCalculo(BookName)
                End With
                ' The subset must be saved before the buttons, because each button links to the Id
                ' returned here through IdConfiguracion.
                _SubsetConfigInfo.Id = _SubsetBal.Save(_SubsetConfigInfo)

                ' Six buttons are saved in this order: Nuevo, Editar, Eliminar, Importar,
                ' Exportar, Ordenar. Each one launches an external process, and its parameter
                ' string ends with a command word.
                Dim _ButtonBal As CLS_Button = New CLS_Button()
                Dim _ButtonInfo As CLS_ButtonInfo

                'Nuevo Concepto para calculo
                _ButtonInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo()
                _ButtonInfo.ProgramName = "Consoft"
                _ButtonInfo.ProgramSectionName = "Subconjunto"
                _ButtonInfo.Prompt = "Nuevo"
                _ButtonInfo.Description = "Agregar cálculo a un concepto."
                _ButtonInfo.ProcessType = CLS_ButtonInfo.eType.Externo
                _ButtonInfo.ExeFullPath = "espirit1.exe"
                ' ExeParameters mixes &-prefixed tokens with a literal command word. The tokens
                ' are left as they are here for whatever runs the button to fill in.
                _ButtonInfo.ExeParameters = "&USR &PASS CONCEPTONUEVO"
                _ButtonInfo.IdConfiguracion = _SubsetConfigInfo.Id
                _ButtonBal.Save(_ButtonInfo)

                'Editar Concepto para calculo
                _ButtonInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo()
                _ButtonInfo.ProgramName = "Consoft"
                _ButtonInfo.ProgramSectionName = "Subconjunto"
                _ButtonInfo.Prompt = "Editar"
                _ButtonInfo.Description = "Editar cálculo de un concepto."
                _ButtonInfo.ProcessType = CLS_ButtonInfo.eType.Externo
                _ButtonInfo.ExeFullPath = "Espirit1.exe"
                ' Editar and Eliminar add &IDPROCEDIMIENTO after the command word, so the selected
                ' row's procedure id is sent as well.
                _ButtonInfo.ExeParameters = "&USR &PASS CONCEPTOEDITAR &IDPROCEDIMIENTO"
                _ButtonInfo.IdConfiguracion = _SubsetConfigInfo.Id
                _ButtonBal.Save(_ButtonInfo)

                ' Elimina Concepto para calculo
                _ButtonInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo()
                _ButtonInfo.ProgramName = "Consoft"
                _ButtonInfo.ProgramSectionName = "Subconjunto"
                _ButtonInfo.Prompt = "Eliminar"
                _ButtonInfo.Description = "Eliminar concepto del cálculo."
                _ButtonInfo.ProcessType = CLS_ButtonInfo.eType.Externo
                _ButtonInfo.ExeFullPath = "Espirit1.exe"
                _ButtonInfo.ExeParameters = "&USR &PASS CONCEPTOELIMINAR &IDPROCEDIMIENTO"
                _ButtonInfo.IdConfiguracion = _SubsetConfigInfo.Id
                _ButtonBal.Save(_ButtonInfo)

                'Agrega boton de import de calculo
                _ButtonInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo()
                _ButtonInfo.ProgramName = "Consoft"
                _ButtonInfo.ProgramSectionName = "Subconjunto"
                _ButtonInfo.Prompt = "Importar"
                _ButtonInfo.Description = "Importa Todos los conceptostomando de archivos preconfigurados."
                _ButtonInfo.ProcessType = CLS_ButtonInfo.eType.Externo
                _ButtonInfo.ExeFullPath = "Espirit1.exe"
                _ButtonInfo.ExeParameters = "&USR &PASS CONCEPTOIMPORTAR"
                _ButtonInfo.IdConfiguracion = _SubsetConfigInfo.Id
                _ButtonBal.Save(_ButtonInfo)
                'Agrega boton de export de calculo
                _ButtonInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo()
                _ButtonInfo.ProgramName = "Consoft"
                _ButtonInfo.ProgramSectionName = "Subconjunto"
                _ButtonInfo.Prompt = "Exportar"
                _ButtonInfo.Description = "Exporta Todos los conceptos a archivos preconfigurados."
                _ButtonInfo.ProcessType = CLS_ButtonInfo.eType.Externo
                _ButtonInfo.ExeFullPath = "Espirit1.exe"
                _ButtonInfo.ExeParameters = "&USR &PASS CONCEPTOEXPORTAR"
                _ButtonInfo.IdConfiguracion = _SubsetConfigInfo.Id
                _ButtonBal.Save(_ButtonInfo)
                'Agrega boton de ordenacion de concepto
                _ButtonInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo()
                _ButtonInfo.ProgramName = "Consoft"
                _ButtonInfo.ProgramSectionName = "Subconjunto"
                _ButtonInfo.Prompt = "Ordenar"
                _ButtonInfo.Description = "Ordena Conceptos de un tipo de nomina para su calculo."
                _ButtonInfo.ProcessType = CLS_ButtonInfo.eType.Externo
                _ButtonInfo.ExeFullPath = "Espirit1.exe"
                ' Ordenar sends &TIPOCALCULO, which matches GetMaxOrden and GetConceptosCalculo
                ' being scoped by calculation type.
                _ButtonInfo.ExeParameters = "&USR &PASS CONCEPTOORDENAR &TIPOCALCULO"
                _ButtonInfo.IdConfiguracion = _SubsetConfigInfo.Id
                _ButtonBal.Save(_ButtonInfo)

                'Regresamos el objeto recien creado a la funcion
                _SubsetInfo = _SubsetConfigInfo
            End If
        End If
        Return _SubsetInfo

    End Function

    ''' <summary>
    ''' Returns the id of the filter that lets the subset be narrowed by TipoCalculo, creating it if
    ''' needed. The lookup uses only the description text, which includes the template id; for
    ''' example, template 12 gives "Conceptos por tipo de calculo Book: 12". Changing that text
    ''' would make the next call create a second filter instead of finding the first.
    ''' </summary>
    Public Function GetFilter_TipoCalculo(BookName As String) As Integer
        Try
            Dim _Template As CLS_Template = New CLS_Template(BookName)
            Dim _Templateid As Integer = _Template.Id
            Dim _TemplateFilters As CLS_TemplateFilters = New CLS_TemplateFilters()
            _TemplateFilters.FilterDescription = "Conceptos por tipo de calculo Book: " & _Templateid.ToString()

            Dim _TemplateFiltersCollection As List(Of CLS_TemplateFilters) = CLS_TemplateFilters.FindBy(_TemplateFilters)

            ' The first match wins when more than one filter has the same description.
            If _TemplateFiltersCollection IsNot Nothing AndAlso _TemplateFiltersCollection.Count > 0 Then
                Return _TemplateFiltersCollection(0).FilterId
                ' En caso de que no existe el filtro , tenfo que insertarlo 
            Else
                _TemplateFilters.TemplateId = _Templateid
                ' The placeholder @ftro1 in the selection must match the detail's VariableName and
                ' DefValue below, or the prompt value will not be bound into the expression.
                _TemplateFilters.FilterSelection = "[TipoCalculo] = @ftro1"
                Dim _TemplateFiltersDetail1 As CLS_TemplateFilters_Detail = New CLS_TemplateFilters_Detail()
                _TemplateFiltersDetail1.VariableName = "@ftro1"
                _TemplateFiltersDetail1.Concatena = "Y"
                _TemplateFiltersDetail1.FieldName = "TipoCalculo"
                _TemplateFiltersDetail1.FieldDescription = "TipoCalculo"
                _TemplateFiltersDetail1.FieldBookType = "NUMERO"
                _TemplateFiltersDetail1.SectionType = "E"
                _TemplateFiltersDetail1.Operator = "="
                _TemplateFiltersDetail1.DefValue = "@ftro1"
                ' Ask = True makes the filter prompt for the TipoCalculo value. The prompt uses
                ' the help from CLS_TipoCalculoBAL, not this book's own help.
                _TemplateFiltersDetail1.Ask = True
                Dim _CalculoBal As CLS_TipoCalculoBAL = New CLS_TipoCalculoBAL()
                _TemplateFiltersDetail1.FieldHelpId = _CalculoBal.GetHelpId()
                _TemplateFilters.FilterCollection = New List(Of CLS_TemplateFilters_Detail)
                _TemplateFilters.FilterCollection.Add(_TemplateFiltersDetail1)
                ' The result of TemplateFilters.Save is returned as the filter id and then stored
                ' in the subset's FilterId.
                Return _TemplateFilters.Save()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of this book's help entry, keyed by the description
    ''' "AYUDA-Nom_ConceptosCalculo". An existing entry is reused; otherwise one is created that
    ''' lists the Clave and Descripcion columns of the book's header table. When the book is not
    ''' found or its Id is 0 or less, no Return is reached and the Integer result is 0.
    ''' </summary>
    Public Function GetHelpId() As Integer
        Try
            Dim _BookBal As CLS_Book = New CLS_Book
            Dim _BookInfo As CLS_BookInfo = _BookBal.GetBook(BookName)
            If _BookInfo IsNot Nothing AndAlso _BookInfo.Id > 0 Then
                Dim _HelpInfo As CLS_TabEstInfo = New CLS_TabEstInfo
                Dim _HelpBal As CLS_HELP = New CLS_HELP
                _HelpInfo.Description = String.Format("AYUDA-{0}", BookName)
                Dim _HelpCollection As List(Of CLS_TabEstInfo) = _HelpBal.FindBy(_HelpInfo)
                If _HelpCollection IsNot Nothing AndAlso _HelpCollection.Count > 0 Then
                    Return _HelpCollection(0).Id
                Else
                    ' No existe la ayuda por lo tanto la agrego
                    With _HelpInfo
                        .Field1 = "Clave"
                        .Field2 = "Descripcion"
                        .Header1 = "Clave"
                        .Header2 = "Descripcion"
                        .TableName = _BookInfo.HeaderTableName
                        ' The help code is built from the book id; for example, book 7 gives the
                        ' code "AF4-7".
                        .Code = "AF4-" & _BookInfo.Id.ToString()
                        .Status = CLS_TabEstInfo.eStatus.Activo
                    End With
                    'Guarda la ayuda
                    Return _HelpBal.Save(_HelpInfo)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Attaches the calculation-type help to this book's TipoCalculo field in section "E" of the
    ''' book's template. The field is updated only if the search finds it; otherwise nothing
    ''' changes. If GetBook returns Nothing, reading TemplateId throws inside the Try and the error
    ''' reaches the caller.
    ''' </summary>
    Public Sub SetHelpDefault()
        Dim _BookBal As CLS_Book = New CLS_Book
        Dim _BookInfo As CLS_BookInfo = _BookBal.GetBook(BookName)
        Try
            Dim _CalculoBal As CLS_TipoCalculoBAL = New CLS_TipoCalculoBAL()
            Dim _Template_Fields As CLS_Template_Fields = New CLS_Template_Fields()
            _Template_Fields.FieldName = "TipoCalculo"
            _Template_Fields.SectionType = "E"
            ' ActualizaChecka and TemplateId are part of the search criteria, so only a field with
            ' these values is matched.
            _Template_Fields.ActualizaChecka = True
            _Template_Fields.TemplateId = _BookInfo.TemplateId


            Dim _Template_Fields_Collection As CLS_Template_Field_Collection = CLS_Template_Fields.FindBy(_Template_Fields)
            If _Template_Fields_Collection IsNot Nothing AndAlso _Template_Fields_Collection.Count > 0 Then
                _Template_Fields = _Template_Fields_Collection(0)
                _Template_Fields.HelpId = _CalculoBal.GetHelpId()
                _Template_Fields.Save()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes Calculo.txt into the directory, creating the directory if needed, with one
    ''' pipe-delimited line per concept. Each concept's stored-procedure SQL goes into its own .txt
    ''' file in the same directory. Existing files with the same names are replaced, and the method
    ''' returns 1 when it completes.
    ''' </summary>
    Public Function Exporta(Directorio As String) As Integer
        Try

            If Not Directory.Exists(Directorio) Then Directory.CreateDirectory(Directorio)
            Dim FileNameCalculo As String = String.Format("{0}\Calculo.txt", Directorio)
            ' The index file is deleted and recreated, so an export replaces the previous one
            ' completely instead of appending to it.
            If File.Exists(FileNameCalculo) Then
                File.Delete(FileNameCalculo)
            End If
            Dim _fs As FileStream = File.Create(FileNameCalculo)
            Try
            'create a new fileinfo object
            Dim _fileInfoCalculo As FileInfo = New FileInfo(FileNameCalculo)

            Dim _reg As String = ""
            Dim _FileNameSP As String
            Dim _ConceptoCalculo As List(Of CLS_ConceptosCalculoInfo) = New List(Of CLS_ConceptosCalculoInfo)
            Dim _ProceduresBAL As InternalBooks.CLS_ProceduresDbBAL = New InternalBooks.CLS_ProceduresDbBAL()
            ' Calling with 0 selects the set of concepts that Importa later deletes and rebuilds,
            ' so export and import work on the same rows.
            _ConceptoCalculo = GetConceptosCalculo(0)
            For Each _ConceptoCalculoInfo As CLS_ConceptosCalculoInfo In _ConceptoCalculo
                Dim _ProceduresDBInfo As CLS_ProceduresDbInfo = New CLS_ProceduresDbInfo()
                With _ConceptoCalculoInfo
                    ' Each concept needs its procedure record, whose Name gives both the SQL file
                    ' name and the seventh column of the index line.
                    _ProceduresDBInfo = _ProceduresBAL.GetEntityObjects(.IdProcedimiento)
                    _FileNameSP = String.Format("{0}\{1}.txt", _fileInfoCalculo.Directory, _ProceduresDBInfo.Name)
                    ' The field order is
                    ' Id|Clave|Descripcion|Orden|TipoCalculo|IdProcedimiento|file. For example, Id
                    ' 3, Clave P001, Descripcion Sueldo, Orden 1, TipoCalculo 1, procedure 9 named
                    ' P001_1 gives "3|P001|Sueldo|1|1|9|P001_1.txt". A "|" inside Clave or
                    ' Descripcion would shift the columns that Importa reads.
                    _reg = String.Format("{0}|{1}|{2}|{3}|{4}|{5}|{6}.txt{7}", .Id, .Clave, .Descripcion, .Orden, .TipoCalculo, .IdProcedimiento, _ProceduresDBInfo.Name, vbCrLf)

                End With
                ' UTF8Encoding.GetBytes writes no byte-order mark, so the lines are plain UTF-8
                ' with CRLF line endings.
                Dim _data As Byte() = New UTF8Encoding(True).GetBytes(_reg)
                _fs.Write(_data, 0, _data.Length)


                ' Two concepts whose procedures share a Name write to the same file, and the later
                ' one overwrites the earlier.
                If File.Exists(_FileNameSP) Then
                    File.Delete(_FileNameSP)
                End If
                Dim _fsSP As FileStream = File.Create(_FileNameSP)
                Try
                ' The raw StoredProcedure text is written unchanged; Importa reads it back whole
                ' with ReadToEnd.
                Dim _dataSP As Byte() = New UTF8Encoding(True).GetBytes(_ProceduresDBInfo.StoredProcedure)
                _fsSP.Write(_dataSP, 0, _dataSP.Length)
                Finally
                _fsSP.Close()
                _fsSP.Dispose()
                End Try

            Next
            Finally
            _fs.Close()
            _fs.Dispose()
            End Try
            Return 1
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Serializes every concept row from GetConceptosCalculoDT(0) into one XML file and returns 1.
    ''' WriteSchema puts the schema in the file so ImportaFromXML can rebuild the table with
    ''' ReadXml. For a full round trip, the query must return the StoredProcedure column that the
    ''' import reads.
    ''' </summary>
    Public Function ExportaToXML(FileName As String) As Integer
        Try
            Dim dt As DataTable = GetConceptosCalculoDT(0)
            ' The table name becomes the element name for each row in the XML.
            dt.TableName = "ConceptosCalculo"

            Dim _DTString As StringWriter = New StringWriter()
            dt.WriteXml(_DTString, XmlWriteMode.WriteSchema, False)

            ' File.Create overwrites an existing file of the same name.
            Dim _fs As FileStream = File.Create(FileName)
            Try
            Dim _data As Byte() = New UTF8Encoding(True).GetBytes(_DTString.ToString)
            _fs.Write(_data, 0, _data.Length)
            Finally
            _fs.Close()
            _fs.Dispose()
            End Try

            Return 1
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole catalog from a directory that Exporta produced. Every concept returned by
    ''' GetConceptosCalculo(0) is deleted before the file is opened. If the file is missing or a
    ''' line fails, the earlier rows are already gone and only the lines before the failure have
    ''' been re-created.
    ''' </summary>
    Public Function Importa(Directorio As String) As Boolean
        Try
            Dim _ConceptoCalculoBAL As CLS_ConceptosCalculoBAL = New CLS_ConceptosCalculoBAL()
            Dim _ConceptosCalculo As List(Of CLS_ConceptosCalculoInfo) = New List(Of CLS_ConceptosCalculoInfo)()
            _ConceptosCalculo = _ConceptoCalculoBAL.GetConceptosCalculo(0)
            For Each _ConceptoCalculo As CLS_ConceptosCalculoInfo In _ConceptosCalculo
                _ConceptoCalculoBAL.Delete(_ConceptoCalculo.IdProcedimiento)
            Next
            ' The name CALCULO.txt differs from Exporta's Calculo.txt only in letter case, so they
            ' match on a case-insensitive file system.
            Dim FileNameCalculo As String = String.Format("{0}\CALCULO.txt", Directorio)

            Dim _fileInfoCalculo As FileInfo = New FileInfo(FileNameCalculo)
            Dim _FileStream As New StreamReader(FileNameCalculo)
            Try
            Dim _line As String = _FileStream.ReadLine()
            Dim _data As String()
            ' Comparing a String with Nothing in VB treats Nothing as an empty string. The loop
            ' therefore stops at end of file and also at the first empty line.
            While _line <> Nothing
                Dim _ConceptoCalculoInfo As CLS_ConceptosCalculoInfo
                ' Only columns 1 through 4 and column 6 are used. The old Id in column 0 and the
                ' old procedure id in column 5 are ignored, because NewConceptoCalculo assigns new
                ' ones. A line with fewer than seven columns throws IndexOutOfRangeException.
                _data = _line.Split(New Char() {"|"c})
                _ConceptoCalculoInfo = New CLS_ConceptosCalculoInfo()
                _ConceptoCalculoInfo.Clave = _data(1)
                _ConceptoCalculoInfo.Descripcion = _data(2)
                _ConceptoCalculoInfo.Orden = _data(3)
                _ConceptoCalculoInfo.TipoCalculo = _data(4)

                ' The base path is normalized to end in exactly one separator, so the prefix check
                ' below cannot match a sibling folder that merely starts with the same name.
                Dim _DirectorioBase As String = _fileInfoCalculo.Directory.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
                ' GetFullPath resolves "..", and Path.Combine keeps an absolute second argument as
                ' it is. For example, with base C:\imp\ and column 6 "..\x.txt", the result is
                ' C:\x.txt, which does not start with the base and so is rejected.
                Dim _FileNameSP As String = Path.GetFullPath(Path.Combine(_DirectorioBase, _data(6)))
                If Not _FileNameSP.StartsWith(_DirectorioBase, StringComparison.OrdinalIgnoreCase) Then
                    Throw New Exception(String.Format("El archivo {0} no se encuentra dentro del directorio de importación.", _data(6)))
                End If
                Dim _FileStreamSP As New StreamReader(_FileNameSP)
                Dim _SqlSP As String = _FileStreamSP.ReadToEnd()
                _FileStreamSP.Close()
                ' Each line creates a new procedure record with the SQL text and a new concept
                ' that points to it.
                _ConceptoCalculoBAL.NewConceptoCalculo(_ConceptoCalculoInfo, _SqlSP)
                _line = _FileStream.ReadLine()
            End While
            Finally
                _FileStream.Close()
            End Try
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Replaces the catalog from an ExportaToXML file. Like Importa, it deletes every concept first
    ''' and then re-creates one concept with its procedure for each row.
    ''' </summary>
    Public Function ImportaFromXML(FileName As String) As Boolean
        Try
            Dim _ConceptoCalculoBAL As CLS_ConceptosCalculoBAL = New CLS_ConceptosCalculoBAL()
            Dim _ConceptosCalculo As List(Of CLS_ConceptosCalculoInfo) = New List(Of CLS_ConceptosCalculoInfo)()
            _ConceptosCalculo = _ConceptoCalculoBAL.GetConceptosCalculo(0)
            For Each _ConceptoCalculo As CLS_ConceptosCalculoInfo In _ConceptosCalculo
                _ConceptoCalculoBAL.Delete(_ConceptoCalculo.IdProcedimiento)
            Next

            Dim _table As New DataTable()
            ' ReadXml into a DataTable with no columns depends on the inline schema that
            ' ExportaToXML writes to define the columns and the table name.
            _table.ReadXml(FileName)
            For Each row As DataRow In _table.Rows

                Dim _ConceptoCalculoInfo As CLS_ConceptosCalculoInfo
                _ConceptoCalculoInfo = New CLS_ConceptosCalculoInfo()
                ' Each value comes from row as an Object. A DBNull in any of these five columns
                ' fails when converted and stops the import after the deletes have already run.
                _ConceptoCalculoInfo.Clave = row("Clave")
                _ConceptoCalculoInfo.Descripcion = row("Descripcion")
                _ConceptoCalculoInfo.Orden = row("Orden")
                _ConceptoCalculoInfo.TipoCalculo = row("TipoCalculo")
                Dim _SqlSP As String = row("StoredProcedure")
                _ConceptoCalculoBAL.NewConceptoCalculo(_ConceptoCalculoInfo, _SqlSP)
            Next row

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function



    Public Function NewConceptoCalculo(ConceptoCalculoInfo As CLS_ConceptosCalculoInfo, sqlSP As String) As Boolean
        Try
            Dim _ProceduresBAL As InternalBooks.CLS_ProceduresDbBAL = New InternalBooks.CLS_ProceduresDbBAL()
            Dim _ProcedureDBParamBAL As InternalBooks.CLS_ProgramParametersBAL = New InternalBooks.CLS_ProgramParametersBAL()
            Dim _ProceduresDBInfo As CLS_ProceduresDbInfo = New CLS_ProceduresDbInfo
            Dim _ProceduresDBParamCollection As List(Of CLS_ProgramParametersInfo) = New List(Of CLS_ProgramParametersInfo)()
            With _ProceduresDBInfo
                ' Exporta later uses this Name as the SQL file name, so the name format decides
                ' the file names in an export directory.
                .Name = String.Format("{0}_{1}", ConceptoCalculoInfo.Clave.ToString().Trim(), ConceptoCalculoInfo.TipoCalculo.ToString().Trim())
                .Description = String.Format("Concepto: {0} TN: {1}", ConceptoCalculoInfo.Clave.ToString().Trim(), ConceptoCalculoInfo.TipoCalculo.ToString().Trim())
                .Code = $"Procedure_{ .Name}"
                .StoredProcedure = sqlSP
            End With
            ' Every parameter below needs this id as its ProcedureId, so the procedure must be
            ' saved first.
            Dim _ProcedudeDbId As Integer = _ProceduresBAL.Save(_ProceduresDBInfo)
            Dim _SPParamId As Integer = 0
            If _ProcedudeDbId > 0 Then
                'Agrega Parametro del SP obligatorios
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@E",
                .Description = "Empresa",
                .FieldType = "TEXTO",
                .Comparator = "=",
                .DefaultValue = "",
                .Type = "ENTRADA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@T",
                .Description = "Trabajadores",
                .FieldType = "TEXTO",
                .Comparator = "=",
                .DefaultValue = "",
                .Type = "ENTRADA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@P",
                .Description = "Periodo",
                .FieldType = "TEXTO",
                .Comparator = "=",
                .DefaultValue = "",
                .Type = "ENTRADA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })

                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@ISCAP",
                .Description = "Capturado",
                .FieldType = "TEXTO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "ENTRADA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                'Parametros 
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@CAP1",
                .Description = "Captura 1",
                .FieldType = "NUMERO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "SALIDA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@CAP2",
                .Description = "Captura 2",
                .FieldType = "NUMERO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "SALIDA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@CAP3",
                .Description = "Captura 3",
                .FieldType = "NUMERO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "SALIDA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@TOTAL",
                .Description = "Total",
                .FieldType = "NUMERO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "SALIDA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@EXENTO",
                .Description = "Exento",
                .FieldType = "NUMERO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "SALIDA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })
                _SPParamId = _ProcedureDBParamBAL.Save(New CLS_ProgramParametersInfo With {
                .ProcedureId = _ProcedudeDbId,
                .Name = "@GRAVADO",
                .Description = "Gravado",
                .FieldType = "NUMERO",
                .Comparator = "=",
                .DefaultValue = "0",
                .Type = "SALIDA",
                .EnvironmentVariable = 0,
                .Mandatory = False,
                .Read_Only = False
                })

                ' The procedure is reloaded after all ten parameters are saved, and that reloaded
                ' record is what UpdateBaseStoredProcedure receives.
                _ProceduresDBInfo = _ProceduresBAL.GetEntityObjects(_ProcedudeDbId)
                _ProceduresDBParamCollection = _ProcedureDBParamBAL.GetEntityObjectsList(_SPParamId)

                _ProceduresBAL.UpdateBaseStoredProcedure(_ProceduresDBInfo)

                If _ProcedudeDbId > 0 Then
                    Dim _ConceptoCalculoBAL As CLS_ConceptosCalculoBAL = New CLS_ConceptosCalculoBAL()
                    ' The link is written into the caller's object, so after the call the
                    ' passed-in ConceptoCalculoInfo carries the new procedure id.
                    ConceptoCalculoInfo.IdProcedimiento = _ProcedudeDbId
                    ' A new BAL instance performs the save. An incoming object with Id 0 goes
                    ' through Insert, which is the case for both importers.
                    _ConceptoCalculoBAL.Save(ConceptoCalculoInfo)
                    Return True
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
End Namespace
