' Manages payroll calculation concepts. Each concept is a row (Clave, Descripcion, Orden,
' TipoCalculo) tied by IdProcedimiento to a stored-procedure record, and it sits on an eBook
' framework of books, templates, filters, help lookups and subsets. GetBookStructure and
' GetTemplateFieldCollection describe the book, while GetOrCreateDefaultSubset,
' GetFilter_TipoCalculo, GetHelpId and SetHelpDefault create framework records on first use and
' find them again by code or description afterwards. Reads, saves and deletes go through
' CLS_ConseptosCalculoDAL, and Delete also removes the procedure through CLS_ProceduresDbBAL.
' Exporta/Importa and ExportaToXML/ImportaFromXML move concepts with their procedure text, and
' both imports delete the listed concepts first, then rebuild each through NewConceptoCalculo
' (procedure, then parameters, then concept row).
Imports System.IO
Imports System.Text
Imports System.Xml
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer
''' <summary>
''' Apart from the DAL field below, nothing is kept between calls, so Importa, ImportaFromXML and
''' NewConceptoCalculo can freely create extra instances of this class to do their work.
''' </summary>
Public Class CLS_ConceptosCalculoBAL
    ''' <summary>
    ''' Lookup key for the book in GetBookStructure, GetOrCreateDefaultSubset, GetHelpId and
    ''' SetHelpDefault, and part of the help description; changing it makes those lookups miss
    ''' records already stored under the old name.
    ''' </summary>
    Public Const BookName As String = "Nom_ConceptosCalculo"
    ''' <summary>
    ''' GetOrCreateDefaultSubset searches by this code before creating anything and stores it on the
    ''' new subset, which is what keeps the subset and its buttons from being created a second time.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-Nom_ConceptosCalculo"
    ''' <summary>
    ''' Only Save uses this instance; the other data methods build a fresh DAL on each call.
    ''' </summary>
    Dim m_EntityObjectDAL As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL

    ''' <summary>
    ''' Stamped on the Template built in GetBookStructure.
    ''' </summary>
    Public Const TemplateVersion = "4.4.6.2"
    ''' <summary>
    ''' Definición de campos para la plantilla de datos que se utiliza para capturar los conceptos de cálculo
    ''' </summary>
#Region " Template "
    ''' <summary>
    ''' Builds the header-section (SectionType E) fields in display order. X_Ren starts at 5 and
    ''' X_Tab at 0, and both grow before each field, so Clave lands at Y=25 with tab 5, Descripcion
    ''' at Y=45 with tab 10, and the eleventh field, Grabado, at Y=225 with tab 55. Every field
    ''' shares Coord_X 5, is optional and gets an empty default.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim mReturn As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim AllFields As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        Dim X_Ren As Double = 5
        Dim X_Inc As Double = 20
        Dim X_Tab As Double = 0
        Dim X_TabInc As Double = 5
        Dim Default_Value As String = ""

        Const TEXTO = "TEXTO"
        Const NUMERO = "NUMERO"
        Const FECHA = "FECHA"
        Const CLAVE = "CLAVE"
        'si hay detalle, la letra (C) debe iniciar con la F, despues de los anteriores

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Clave
        With AllFields
            ' Only Clave and Descripcion map to framework base fields (Cla and Desc) and carry
            ' explicit lengths, 50 and 500; the fields after them have no BaseField and receive a
            ' Letter instead.
            .BaseField = eBookBaseFields.Cla
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Clave"
            .FieldName = "Clave"
            .FieldType = TEXTO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = False
            .Length = 50
            .Read_Only = False
            .DefaultValue = Default_Value
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Descripcion
        With AllFields
            .BaseField = eBookBaseFields.Desc
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Descripcion"
            .FieldName = "Descripcion"
            .FieldType = TEXTO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 300
            .Hide = False
            .Length = 500
            .Read_Only = False
            .DefaultValue = Default_Value
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Orden
        With AllFields
            ' Orden, TipoCalculo and IdProcedimiento take letters A, B and C.
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Orden"
            .FieldName = "Orden"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = False
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "A"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'TipoCalculo
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "TipoCalculo"
            .FieldName = "TipoCalculo"
            ' The only field typed CLAVE. SetHelpDefault later finds this field by name and
            ' section E to attach a help lookup, and GetFilter_TipoCalculo builds its filter on
            ' it.
            .FieldType = CLAVE
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = False
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "B"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)


        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

        'IdProcedimiento
        With AllFields
            ' Holds the Id of the procedure record that NewConceptoCalculo creates; the Editar and
            ' Eliminar buttons carry &IDPROCEDIMIENTO in their parameters.
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "IdProcedimiento"
            .FieldName = "IdProcedimiento"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = False
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "C"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Captura1
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Cap1"
            .FieldName = "Cap1"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            ' From Cap1 on, every field is created with Hide = True, so only the first five fields
            ' are visible.
            .Hide = True
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "D"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Captura2
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Cap2"
            .FieldName = "Cap2"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = True
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "E"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Captura3
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Cap3"
            .FieldName = "Cap3"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = True
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "E"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Total
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Total"
            .FieldName = "Total"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = True
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "F"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Exento
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Exento"
            .FieldName = "Exento"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = True
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "G"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        X_Ren += X_Inc : X_Tab += X_TabInc
        AllFields = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        'Grabado
        With AllFields
            .Coord_X = 5
            .Coord_Y = X_Ren
            .Description = "Grabado"
            .FieldName = "Grabado"
            .FieldType = NUMERO
            .isMandatory = False
            .TabIndex = X_Tab
            .Width = 112
            .Hide = True
            .Read_Only = False
            .DefaultValue = Default_Value
            .Letter = "H"
            .SectionType = "E"c
            .ActualizaChecka = True
        End With
        mReturn.Add(AllFields)

        ' The collection is rebuilt on each call and holds the eleven fields added above.
        Return mReturn
    End Function

    ''' <summary>
    ''' Describes the book to the framework: header table Nom_ConceptosCalculoENC, detail table
    ''' Nom_ConceptosCalculoDET, the template from GetTemplateFieldCollection, and the caller's
    ''' AssemblyName as module name. A failure is rethrown with the method name prefixed and the
    ''' original kept as InnerException, so the method either returns a built structure or throws.
    ''' </summary>
    Public Function GetBookStructure(AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim mReturn As CLS_BookStructure = Nothing
        Try
            Dim BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With BookInfo
                .Description = "Nomina Conceptos Para Calculo"
                .HeaderTableName = "Nom_ConceptosCalculoENC"
                .DetailTableName = "Nom_ConceptosCalculoDET"
                .Name = CLS_ConceptosCalculoBAL.BookName
                .IsForModule = True
                'El nombre asignado al módulo debe ser el mismo utilizado para configurar el menú de opciones de la aplicación
                .ModuleName = AssemblyName
            End With

            Dim Template As New CLS_Template
            With Template
                .Description = CLS_ConceptosCalculoBAL.BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            mReturn = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Conceptos pra el Calculo de Nomina", Template)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(msg, ex)
        End Try

        Return mReturn
    End Function
#End Region
    ''' <summary>
    ''' Both overloads build a new DAL for the call and return its result unchanged. On error the
    ''' message is written to the console and rethrown as a new Exception that carries only the
    ''' message text, not the original exception.
    ''' </summary>
    Public Function GetEntityObject(ConceptoCalculoInfo As EntityObjects.CLS_ConceptosCalculoInfo) As EntityObjects.CLS_ConceptosCalculoInfo
        Try
            Dim mReturn As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
            Return mReturn.GetEntityObject(ConceptoCalculoInfo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function
    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_ConceptosCalculoInfo
        Try
            Dim mReturn As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
            Return mReturn.GetEntityObject(Id)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function
    ''' <summary>
    ''' Exporta, Importa and ImportaFromXML all call this with 0 and act on whatever list the DAL
    ''' returns for that value.
    ''' </summary>
    Public Function GetConceptosCalculo(TipoCalculo As Double) As List(Of EntityObjects.CLS_ConceptosCalculoInfo)
        Try
            Dim mReturn As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
            Return mReturn.GetConceptosCalculo(TipoCalculo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' ExportaToXML calls this DataTable form with 0 and renames the table before serializing it.
    ''' </summary>
    Public Function GetConceptosCalculoDT(TipoCalculo As Double) As DataTable
        Try
            Dim mReturn As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
            Return mReturn.GetConceptosCalculoDT(TipoCalculo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Hands TipoCalculo to the DAL and returns its integer unchanged, with the same
    ''' console-and-rethrow error handling as the other data methods.
    ''' </summary>
    Public Function GetMaxOrden(TipoCalculo As Double) As Integer
        Try
            Dim mReturn As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
            Return mReturn.GetMaxOrden(TipoCalculo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.GetEntityObject: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Chooses insert or update by Id. An Id of 0 inserts and returns whatever Insert returns; any
    ''' other Id updates that row and returns the same Id. A Nothing argument raises an exception
    ''' that the Catch rewraps, so the caller sees the message prefixed with
    ''' CLS_ConceptosCalculoBAL.Save.
    ''' </summary>
    Public Function Save(EntityObject As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo) As Integer
        Dim mReturn As Integer = 0
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    If EntityObject.Id = 0 Then
                        mReturn = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        mReturn = .Id
                    End If
                    Return mReturn
                End With
            Else
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_ConceptosCalculoBAL.Save: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Deletes the concept row first, then the procedure record with the same Id, and returns
    ''' CLS_ProceduresDbBAL.Delete's result. If the first delete throws, the procedure delete never
    ''' runs; if the second throws, the concept row is already gone.
    ''' </summary>
    Public Function Delete(Id As Integer) As Integer
        Try
            Dim mDAL As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL

            mDAL.Delete(Id)

            Dim mProceduresDbBAL As New CLS_ProceduresDbBAL
            Return mProceduresDbBAL.Delete(Id)


        Catch ex As Exception
            Dim msg = String.Format("CLS_ConceptosCalculoBAL.Save: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to the DAL's ResetCalculo; failures are logged to the console and rethrown with
    ''' this method's name.
    ''' </summary>
    Public Function ResetCalculo() As Integer
        Try
            Dim mDAL As New GarreVel.DataLayer.CLS_ConseptosCalculoDAL
            mDAL.ResetCalculo()
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosCalculoBAL.ResetCalculo: {0}", ex.Message())
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the subset stored under SubSetName when one exists. Otherwise it creates one, but
    ''' only if the book is already registered (GetId above 0); without the book, nothing is created
    ''' and the result is Nothing. Buttons are added only on this creation path, so an existing
    ''' subset never has its buttons recreated or changed here.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
        Dim mReturn As CLS_SubsetInfo = Nothing

        Dim SubsetBAL As New CLS_SubSet
        Dim retrievedSubset As CLS_SubsetInfo = SubsetBAL.GetSubSetConfiguration(SubSetName)
        If retrievedSubset IsNot Nothing Then
            mReturn = retrievedSubset
        Else
            'Obtener el ID del Libro utilizando el Template
            Dim BookBAL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
            Dim BookId As Integer = BookBAL.GetId(CLS_ConceptosCalculoBAL.BookName)
            If BookId > 0 Then 'Se encontró el Libro
                'Crea la configuración del SubConjunto default
                mReturn = New CLS_SubsetInfo
                With mReturn
                    .AllowEdit = False
                    .AllowNew = False
                    .Code = SubSetName
                    .DisplayEmailButton = False
                    .DisplayExcelButton = True
                    .DisplayPreviewButton = True
                    .SourceId = BookId
                    .SourceType = CLS_SubsetInfo.eSubSetSourceType.Book
                    .Title = "Conceptos para Calculo"
                    ' Gets or creates the TipoCalculo filter for this book's template before the
                    ' subset is saved, so the subset references an existing filter Id.
                    .FilterId = GetFilter_TipoCalculo(CLS_ConceptosCalculoBAL.BookName)
                End With
                ' The subset has to be saved before the buttons because each button stores the new
                ' subset Id in IdConfiguracion.
                mReturn.Id = SubsetBAL.Save(mReturn)

                'Crear los Botones Programales del SubConjunto
                Dim ButtonBAL As New CLS_Button
                ' Six Program buttons follow (Nuevo, Editar, Eliminar, Importar, Exportar,
                ' Ordenar). Each names the executable and lists &-prefixed placeholders in
                ' ExeParameters, and the one ButtonInfo variable is given a fresh object before
                ' each Save.
                Dim ButtonInfo As CLS_ButtonInfo

                ButtonInfo = New CLS_ButtonInfo
                With ButtonInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Subconjunto"
                    .Prompt = "Nuevo"
                    .Description = "Agregar cálculo a un concepto."
                    .ProcessType = CLS_ButtonInfo.eType.Program
                    .ExeFullPath = "espirit1.exe"
                    .ExeParameters = "&USR &PASS CONCEPTONUEVO"
                    .IdConfiguracion = mReturn.Id
                End With
                ButtonBAL.Save(ButtonInfo)

                ButtonInfo = New CLS_ButtonInfo
                With ButtonInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Subconjunto"
                    .Prompt = "Editar"
                    .Description = "Editar cálculo de un concepto."
                    .ProcessType = CLS_ButtonInfo.eType.Program
                    .ExeFullPath = "Espirit1.exe"
                    .ExeParameters = "&USR &PASS CONCEPTOEDITAR &IDPROCEDIMIENTO" 'Parámetros que podrán ser invocados, para pasar el valor de los campos del Subconjunto
                    .IdConfiguracion = mReturn.Id
                End With
                ButtonBAL.Save(ButtonInfo)

                ButtonInfo = New CLS_ButtonInfo
                With ButtonInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Subconjunto"
                    .Prompt = "Eliminar"
                    .Description = "Eliminar concepto del cálculo."
                    .ProcessType = CLS_ButtonInfo.eType.Program
                    .ExeFullPath = "Espirit1.exe"
                    .ExeParameters = "&USR &PASS CONCEPTOELIMINAR &IDPROCEDIMIENTO" 'Parámetros que podrán ser invocados, para pasar el valor de los campos del Subconjunto
                    .IdConfiguracion = mReturn.Id
                End With
                ButtonBAL.Save(ButtonInfo)


                ButtonInfo = New CLS_ButtonInfo
                With ButtonInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Subconjunto"
                    .Prompt = "Importar"
                    .Description = "Importa Todos los conceptostomando de archivos preconfigurados."
                    .ProcessType = CLS_ButtonInfo.eType.Program
                    .ExeFullPath = "Espirit1.exe"
                    .ExeParameters = "&USR &PASS CONCEPTOIMPORTAR" 'Parámetros que podrán ser invocados, para pasar el valor de los campos del Subconjunto
                    .IdConfiguracion = mReturn.Id
                End With
                ButtonBAL.Save(ButtonInfo)

                ButtonInfo = New CLS_ButtonInfo
                With ButtonInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Subconjunto"
                    .Prompt = "Exportar"
                    .Description = "Exporta Todos los conceptos a archivos preconfigurados."
                    .ProcessType = CLS_ButtonInfo.eType.Program
                    .ExeFullPath = "Espirit1.exe"
                    .ExeParameters = "&USR &PASS CONCEPTOEXPORTAR" 'Parámetros que podrán ser invocados, para pasar el valor de los campos del Subconjunto
                    .IdConfiguracion = mReturn.Id
                End With
                ButtonBAL.Save(ButtonInfo)

                ButtonInfo = New CLS_ButtonInfo
                With ButtonInfo
                    .ProgramName = "Consoft"
                    .ProgramSectionName = "Subconjunto"
                    .Prompt = "Ordenar"
                    .Description = "Ordena Conceptos de un tipo de nomina para su calculo."
                    .ProcessType = CLS_ButtonInfo.eType.Program
                    .ExeFullPath = "Espirit1.exe"
                    .ExeParameters = "&USR &PASS CONCEPTOORDENAR &TIPOCALCULO" 'Parámetros que podrán ser invocados, para pasar el valor de los campos del Subconjunto
                    .IdConfiguracion = mReturn.Id
                End With
                ButtonBAL.Save(ButtonInfo)

            End If
        End If

        Return mReturn
    End Function


    ''' <summary>
    ''' Finds the filter by a description that embeds the template Id; for template Id 12 the key is
    ''' "Conceptos por tipo de calculo Book: 12". If a match exists, the first one's FilterId is
    ''' returned. Otherwise the same search object is completed and saved, so the stored description
    ''' equals the search key and the next call finds it instead of adding another.
    ''' </summary>
    Public Function GetFilter_TipoCalculo(BookName As String) As Integer
        Try
            Dim mReturn As Integer ' ID del Filtro Generado
            Dim Plantilla As New CLS_Template(BookName)

            Dim TemplateId As Integer = Plantilla.Id

            Dim TemplateFilterDAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_TemplateFilters
            TemplateFilterDAL.FilterDescription = "Conceptos por tipo de calculo Book: " + TemplateId.ToString
            Dim FilterList As List(Of CLS_TemplateFilters) = CLS_TemplateFilters.FindBy(TemplateFilterDAL)

            If FilterList IsNot Nothing AndAlso FilterList.Count > 0 Then
                Return FilterList.Item(0).FilterId
            Else

                TemplateFilterDAL.TemplateId = TemplateId
                ' The selection compares TipoCalculo with @ftro1, and the single detail below
                ' defines that variable. It is a NUMERO field in section E, joined with Y, with
                ' Ask set and the help lookup from CLS_TipoCalculoBAL.GetHelpId.
                TemplateFilterDAL.FilterSelection = "[TipoCalculo] = @ftro1"

                Dim mFilterDetail As New CLS_TemplateFilters_Detail
                mFilterDetail.VariableName = "@ftro1"
                mFilterDetail.Concatena = "Y"
                mFilterDetail.FieldName = "TipoCalculo"
                mFilterDetail.FieldDescription = "TipoCalculo"
                mFilterDetail.FieldBookType = "NUMERO"
                mFilterDetail.SectionType = "E"
                mFilterDetail.Operator = "="
                mFilterDetail.DefValue = "@ftro1"
                mFilterDetail.Ask = True
                mFilterDetail.FieldHelpId = New CLS_TipoCalculoBAL().GetHelpId()

                TemplateFilterDAL.FilterCollection = New List(Of CLS_TemplateFilters_Detail)
                TemplateFilterDAL.FilterCollection.Add(mFilterDetail)
                ' The value returned by the filter's Save is what the caller stores as FilterId.
                mReturn = TemplateFilterDAL.Save()
            End If


            Return mReturn

        Catch ex As Exception
            ' Throw ex rethrows the same exception object but resets its stack trace to this line;
            ' the other Catch blocks that use Throw ex behave the same way.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when the book is not found, because mReturn is never assigned on that path.
    ''' Otherwise it reuses the help entry described as AYUDA-Nom_ConceptosCalculo, or creates one
    ''' that lists Clave and Descripcion from the book's header table. A created entry gets Code
    ''' "AF4-" plus the book Id (book Id 7 gives "AF4-7"), and the Id from Save is returned.
    ''' </summary>
    Public Function GetHelpId() As Integer
        Try
            Dim mReturn As Integer
            Dim Book As New CLS_Book
            Dim LibroInfo As CLS_BookInfo = Book.GetBook(CLS_ConceptosCalculoBAL.BookName)
            If LibroInfo IsNot Nothing AndAlso LibroInfo.Id > 0 Then
                Dim AyudaInfo As New CLS_TabEstInfo
                Dim AyudaBAL As New CLS_HELP

                AyudaInfo.Description = String.Format("AYUDA-{0}", CLS_ConceptosCalculoBAL.BookName)
                Dim List As List(Of CLS_TabEstInfo) = AyudaBAL.FindBy(AyudaInfo)
                If List IsNot Nothing AndAlso List.Count > 0 Then
                    Return List(0).Id
                Else
                    AyudaInfo.Field1 = "Clave"
                    AyudaInfo.Field2 = "Descripcion"
                    AyudaInfo.Header1 = "Clave"
                    AyudaInfo.Header2 = "Descripcion"
                    AyudaInfo.TableName = LibroInfo.HeaderTableName
                    AyudaInfo.Code = "AF4-" + LibroInfo.Id.ToString
                    AyudaInfo.Status = CLS_TabEstInfo.eStatus.Activo
                    Return (AyudaBAL.Save(AyudaInfo))
                End If
            End If
            Return mReturn
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Attaches the TipoCalculo book's help (CLS_TipoCalculoBAL.GetHelpId, not this class's
    ''' GetHelpId) to this book's TipoCalculo header field. The field is found by name, section E,
    ''' ActualizaChecka and the book's TemplateId, and only the first match is changed. The book
    ''' must exist, since its TemplateId is read directly.
    ''' </summary>
    Public Sub SetHelpDefault()
        Dim Book As New CLS_Book
        Dim LibroInfo As CLS_BookInfo = Book.GetBook(CLS_ConceptosCalculoBAL.BookName)
        Try
            Dim TipoCalculoBAL As New CLS_TipoCalculoBAL()
            Dim FieldFilter As New CLS_Template_Fields
            FieldFilter.FieldName = "TipoCalculo"
            FieldFilter.SectionType = "E"c
            FieldFilter.ActualizaChecka = True
            FieldFilter.TemplateId = LibroInfo.TemplateId
            Dim FieldList As CLS_Template_Field_Collection = CLS_Template_Fields.FindBy(FieldFilter)

            If FieldList IsNot Nothing AndAlso FieldList.Count > 0 Then
                ' The loaded record replaces the search object, so Save writes the stored field
                ' back with only HelpId changed.
                FieldFilter = FieldList.Item(0)
                FieldFilter.HelpId = TipoCalculoBAL.GetHelpId
                FieldFilter.Save()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Writes an index file, Calculo.txt, plus one text file per concept holding its procedure's
    ''' StoredProcedure text, named after the procedure. A previous Calculo.txt is deleted first,
    ''' while other .txt files in the folder stay unless a concept's file replaces them. Returns 1
    ''' on success; failures propagate.
    ''' </summary>
    Public Function Exporta(Directorio As String) As Integer
        Try
            If Not IO.Directory.Exists(Directorio) Then
                IO.Directory.CreateDirectory(Directorio)
            End If
            Dim ArchivoIndice As String = String.Format("{0}\Calculo.txt", Directorio)
            If IO.File.Exists(ArchivoIndice) Then
                IO.File.Delete(ArchivoIndice)
            End If
            Using oIndice As FileStream = File.Create(ArchivoIndice)
            'Get All Data
            Dim IFInfo As New FileInfo(ArchivoIndice)

            Dim ArchivoDatos As String = ""
            Dim ConceptosLst As New List(Of EntityObjects.CLS_ConceptosCalculoInfo)
            Dim ProcedureDbBAL As New CLS_ProceduresDbBAL
            ConceptosLst = GetConceptosCalculo(0)
            For Each oConcepto As EntityObjects.CLS_ConceptosCalculoInfo In ConceptosLst
                Dim SPInfo As CLS_ProceduresDbInfo = New CLS_ProceduresDbInfo
                With oConcepto
                    SPInfo = ProcedureDbBAL.GetEntityObjects(.IdProcedimiento)
                    ' For procedures created by NewConceptoCalculo the name is Clave_TipoCalculo,
                    ' so Clave SUELDO with TipoCalculo 2 is written to SUELDO_2.txt. Two concepts
                    ' whose procedures share a name write to the same file, and the later one
                    ' remains.
                    ArchivoDatos = String.Format("{0}\{1}.txt", IFInfo.Directory, SPInfo.Name)
                    'Escribe Indice en el archivo indice.
                    Dim ContenidoIndice As String = String.Format("{0}|{1}|{2}|{3}|{4}|{5}|{6}.txt{7}", .Id, .Clave, .Descripcion, .Orden, .TipoCalculo, .IdProcedimiento, SPInfo.Name, vbCrLf)
                    ' Encoding.GetBytes never emits a byte-order mark, so these files are plain
                    ' UTF-8 without one even though the encoding is created with the BOM flag on.
                    Dim info As Byte() = New UTF8Encoding(True).GetBytes(ContenidoIndice)
                    oIndice.Write(info, 0, info.Length)
                    'Escribe Store Procedure
                    If IO.File.Exists(ArchivoDatos) Then
                        IO.File.Delete(ArchivoDatos)
                    End If

                    Using oDatos As FileStream = File.Create(ArchivoDatos)
                    Dim ContenidoSP As String = SPInfo.StoredProcedure
                    Dim infoSP As Byte() = New UTF8Encoding(True).GetBytes(ContenidoSP)
                    oDatos.Write(infoSP, 0, infoSP.Length)

                    oDatos.Close()
                    oDatos.Dispose()
                    End Using
                End With
            Next
            oIndice.Close()
            oIndice.Dispose()
            End Using
            Return 1
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Serializes the concepts DataTable to one XML file. DataTable.WriteXml needs a table name,
    ''' and WriteSchema embeds the column schema that ImportaFromXML relies on. The XML is built in
    ''' memory and then written as UTF-8, and File.Create overwrites any existing FileName. Returns
    ''' 1 on success.
    ''' </summary>
    Public Function ExportaToXML(FileName As String) As Integer
        Try
            Dim Datos = GetConceptosCalculoDT(0)
            Datos.TableName = "ConceptosCalculo"
            Dim oStreamWriter As New StringWriter()
            Datos.WriteXml(oStreamWriter, XmlWriteMode.WriteSchema, False)
            Using oDatos As FileStream = File.Create(FileName)
            Dim infoDatos As Byte() = New UTF8Encoding(True).GetBytes(oStreamWriter.ToString)
            oDatos.Write(infoDatos, 0, infoDatos.Length)
            oDatos.Close()
            oDatos.Dispose()
            End Using
            Return 1
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds concepts from the files Exporta writes, reading the index CALCULO.txt in
    ''' Directorio. Because the index is opened before anything is deleted, a missing index throws
    ''' with the current concepts intact. Each line becomes a new concept through
    ''' NewConceptoCalculo, which creates a fresh procedure and concept, so Ids from the file are
    ''' not reused.
    ''' </summary>
    Public Function Importa(Directorio As String) As Boolean
        Try
            Dim ConceptoBAL As New CLS_ConceptosCalculoBAL
            Dim ConceptosLst As New List(Of EntityObjects.CLS_ConceptosCalculoInfo)

            Dim ArchivoIndice As String = String.Format("{0}\CALCULO.txt", Directorio)
            Dim IFInfo As New FileInfo(ArchivoIndice)
            Using oFileReader As New StreamReader(ArchivoIndice)

            ConceptosLst = ConceptoBAL.GetConceptosCalculo(0)
            For Each oConcepto As EntityObjects.CLS_ConceptosCalculoInfo In ConceptosLst
                ' Existing concepts are removed after the index file is opened. If a line fails
                ' to parse, the module keeps only the concepts imported up
                ' to that point. Each call passes the concept's IdProcedimiento to Delete, which
                ' uses that one Id for both the concept row and the procedure.
                ConceptoBAL.Delete(oConcepto.IdProcedimiento)
            Next

            Dim Linea As String = oFileReader.ReadLine
            'Entidades
            Do While Linea <> Nothing
                Dim Arreglo() As String = Linea.Split("|")
                Dim oConcepto As New EntityObjects.CLS_ConceptosCalculoInfo
                With oConcepto
                    .Clave = Arreglo(1)
                    .Descripcion = Arreglo(2)
                    ' CDbl parses with the current culture, the same culture String.Format used
                    ' when Exporta wrote these numbers.
                    .Orden = CDbl(Arreglo(3))
                    .TipoCalculo = CDbl(Arreglo(4))
                    Dim ArchivoDatos As String = String.Format("{0}\{1}", IFInfo.Directory, Arreglo(6))
                    ' Each procedure file is read whole and closed before the concept is created.
                    Dim oFileData As New StreamReader(ArchivoDatos)
                    Dim Contenido As String = oFileData.ReadToEnd
                    oFileData.Close()
                    ConceptoBAL.NewConceptoCalculo(oConcepto, Contenido)

                End With
                Linea = oFileReader.ReadLine
            Loop
            oFileReader.Close()
            End Using
            Return True


        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Does the same replacement as Importa, but from the XML written by ExportaToXML. Here the
    ''' current concepts are deleted before the file is opened, so a missing or unreadable file
    ''' leaves them deleted. Each row must supply Clave, Descripcion, Orden, TipoCalculo and
    ''' StoredProcedure, converted implicitly to the property types.
    ''' </summary>
    Public Function ImportaFromXML(FileName As String) As Boolean
        Try
            Dim ConceptoBAL As New CLS_ConceptosCalculoBAL
            Dim ConceptosLst As New List(Of EntityObjects.CLS_ConceptosCalculoInfo)

            ConceptosLst = ConceptoBAL.GetConceptosCalculo(0)
            For Each oConcepto As EntityObjects.CLS_ConceptosCalculoInfo In ConceptosLst
                ConceptoBAL.Delete(oConcepto.IdProcedimiento)
            Next

            Dim Datos As New DataTable
            ' DTD processing is prohibited and no resolver is set, so a file containing a DOCTYPE
            ' raises an XmlException and no external resources are fetched while reading.
            Using Lector As XmlReader = XmlReader.Create(FileName, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
                ' Reading into an empty DataTable takes its columns from the schema that
                ' ExportaToXML embeds with WriteSchema.
                Datos.ReadXml(Lector)
            End Using
            For Each DataRow As DataRow In Datos.Rows
                Dim oConcepto As New EntityObjects.CLS_ConceptosCalculoInfo
                With oConcepto
                    .Clave = DataRow.Item("Clave")
                    .Descripcion = DataRow.Item("Descripcion")
                    .Orden = DataRow.Item("Orden")
                    .TipoCalculo = DataRow.Item("TipoCalculo")
                    Dim Contenido As String = DataRow.Item("StoredProcedure")
                    ConceptoBAL.NewConceptoCalculo(oConcepto, Contenido)

                End With

            Next
            Return True


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates one concept with its procedure. The procedure is saved first, named
    ''' Clave_TipoCalculo with Code "Procedure_" plus that name and sqlSP as its text. Parameters
    ''' and the concept are created only when that Save returns an Id above 0, and the concept is
    ''' saved with IdProcedimiento set to it. Returns True on that path and False, the Boolean
    ''' default, otherwise.
    ''' </summary>
    Public Function NewConceptoCalculo(ConceptoCalculoInfo As EntityObjects.CLS_ConceptosCalculoInfo, sqlSP As String) As Boolean
        Try
            Dim ProcedureDbBAL As New CLS_ProceduresDbBAL
            Dim ParameterBAL As New CLS_ProgramParametersBAL
            Dim SPInfo As New CLS_ProceduresDbInfo
            Dim ParameterList As New List(Of CLS_ProgramParametersInfo)
            With SPInfo
                ' With Clave SUELDO and TipoCalculo 2 this gives Name SUELDO_2, Description
                ' "Concepto: SUELDO TN: 2" and Code Procedure_SUELDO_2; TipoCalculo is formatted
                ' with Double.ToString, so 2.0 becomes "2".
                .Name = String.Format("{0}_{1}", ConceptoCalculoInfo.Clave.ToString.Trim, ConceptoCalculoInfo.TipoCalculo.ToString.Trim)
                .Description = String.Format("Concepto: {0} TN: {1}", ConceptoCalculoInfo.Clave.ToString.Trim, ConceptoCalculoInfo.TipoCalculo.ToString.Trim)
                .Code = String.Format("Procedure_{0}", .Name)
                .StoredProcedure = sqlSP
            End With
            Dim IdProcedure As Integer
            IdProcedure = ProcedureDbBAL.Save(SPInfo)
            Dim Res As Integer = 0
            ' Ten parameters are attached to the new procedure. First come four TEXTO inputs, @E,
            ' @T, @P and @ISCAP, the last defaulting to "0". Then come six NUMERO outputs, @CAP1,
            ' @CAP2, @CAP3, @TOTAL, @EXENTO and @GRAVADO, each defaulting to "0". None is
            ' mandatory, and Res keeps only the last Save result.
            If IdProcedure > 0 Then
                'Creamos parametros Entrada
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@E", .Description = "Empresa", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros Entrada
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@T", .Description = "Trabajadores", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros Entrada
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@P", .Description = "Periodo", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros Entrada
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@ISCAP", .Description = "Capturado", .FieldType = "TEXTO", .Comparator = "=", .DefaultValue = "0", .Type = "ENTRADA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros de Salida
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@CAP1", .Description = "Captura 1", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})


                'Creamos parametros de Salida
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@CAP2", .Description = "Captura 2", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros de Salida
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@CAP3", .Description = "Captura 3", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros de Salida
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@TOTAL", .Description = "Total", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros de Salida
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@EXENTO", .Description = "Exento", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                'Creamos parametros de Salida
                Res = ParameterBAL.Save(New CLS_ProgramParametersInfo With {.ProcedureId = IdProcedure, .Name = "@GRAVADO", .Description = "Gravado", .FieldType = "NUMERO", .Comparator = "=", .DefaultValue = "0", .Type = "SALIDA", .EnvironmentVariable = 0, .Mandatory = False, .Read_Only = False})

                ' The procedure is reloaded after its parameters are saved and then handed to
                ' UpdateBaseStoredProcedure; this happens before the concept row exists.
                SPInfo = ProcedureDbBAL.GetEntityObjects(IdProcedure)
                ParameterList = ParameterBAL.GetEntityObjectsList(Res)
                ProcedureDbBAL.UpdateBaseStoredProcedure(SPInfo)

                If IdProcedure > 0 Then
                    'Crear el concepto de Calculo como un Concepto nuevo.
                    Dim ConceptoCalculoBAL As New CLS_ConceptosCalculoBAL
                    ConceptoCalculoInfo.IdProcedimiento = IdProcedure
                    ' Save inserts or updates depending on the concept's Id, so a caller passing
                    ' an existing concept gets that row updated with the new IdProcedimiento
                    ' rather than a second row.
                    ConceptoCalculoBAL.Save(ConceptoCalculoInfo)
                    Return True
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
End Namespace
