' Business logic for the Conceptos book: it describes the book's data model, reads and saves
' concept records through CLS_ConceptosDAL, and sets up the default subset and help entry that the
' book framework uses. GetBookStructure joins the fixed header and detail table names with the
' field template from GetTemplateFieldCollection and the TemplateVersion constant. Save and
' GetConceptosByTipo share the m_EntityObjectDAL instance, while each GetEntityObject overload
' creates its own DAL object per call. GetOrCreateDefaultSubset and GetHelpId both look up the
' book by BookName first, so they return Nothing or 0 until that book is registered.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects


Namespace BusinessLayer
''' <summary>
''' BookName is the key used to find the book record, and it also becomes the subset title and part
''' of the help description, so renaming it changes which stored records these methods match.
''' </summary>
Public Class CLS_ConceptosBAL
    '*************** DECLARACION DE CONSTANTES PÚBLICAS
    ' Constante que representa el nombre del Book
    Public Const BookName As String = "Conceptos"
    ' Constante que representa el nombre del SubSet por default
    Public Const SubSetName As String = "SubSet-Conceptos"
    '*************** DECLARACION DE VARIABLES PRIVADAS
    ' Variable que se utiliza para llamar a la capa DAL
    ' que hace acceso a la base de datos
    Private m_EntityObjectDAL As New CLS_ConceptosDAL

    ' version de la plantilla
    Public Const TemplateVersion As String = "4.4.6.8"

    ''' <summary>
    ''' Builds the field template from comma-separated descriptors in the order field name,
    ''' description, type, length, base field; each descriptor becomes one field, stacked vertically
    ''' at a fixed X of 5. Descriptors are split on commas, so no part may contain a comma or every
    ''' later position shifts.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim li_Template As New List(Of String)

        ' Descripcion and Clave are the only descriptors with a nonzero last value (2 and 1), so
        ' they are the only fields that receive a BaseField below.
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "txt79", "Descripcion", "Texto", "250", "2"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "txt80", "Concepto1", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "txt81", "Concepto2", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "txt82", "Concepto3", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve93", "Clave", "Clave", "50", "1"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve94", "TipoConcepto", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve95", "Vigente", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve96", "Volumen", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve97", "Frecuencia", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve98", "Impresion", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve99", "CalculoISPT", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve100", "CuentaAbono", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve101", "CuentaCargo", "Clave", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "num62", "CantExentaPesos", "Numero", "0", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "num63", "CantExentaSalMin", "Numero", "0", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "num64", "OrdenCalculo", "Numero", "0", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "txt509", "Variabilidad", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve338", "AplicaParaFiniquito", "Clave", "8", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve344", "AplicaParaSaldos", "Clave", "8", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve345", "Resta", "Clave", "8", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "txt571", "TipoCaptura", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "num340", "OrdenImpresion", "Numero", "0", "0"))
        ' Totaliza has length "0", so the length check below skips it and the field keeps whatever
        ' Length CLS_Template_Fields starts with.
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "cve350", "Totaliza", "Clave", "0", "0"))


        ' From here on each descriptor uses the column name as both the field name and the
        ' description.
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "APLICA_FINIQUITO", "APLICA_FINIQUITO", "Numero", "0", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "RENGLONDEM", "RENGLONDEM", "Numero", "0", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "RUBRODEM", "RUBRODEM", "Texto", "1", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "EGPGrupo", "EGPGrupo", "Numero", "0", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "GTOAUSE", "GTOAUSE", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "APLICA_PSN", "APLICA_PSN", "Texto", "5", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "REF_CRUZADA", "REF_CRUZADA", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "CAPTURAS_CEROS", "CAPTURAS_CEROS", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "APLICA_IETU", "APLICA_IETU", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "REFERENCIA_SAT", "REFERENCIA_SAT", "Texto", "10", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "APLICA_POLIZA", "APLICA_POLIZA", "Texto", "2", "0"))

        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "aplicar_nomina", "aplicar_nomina", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "aplicar_ptu", "aplicar_ptu", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "aplicar_aguinaldo", "aplicar_aguinaldo", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "aplicar_fondoahorro", "aplicar_fondoahorro", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "aplicar_especial", "aplicar_especial", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "criterio_calculo", "criterio_calculo", "Texto", "5000", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "REC_NOM", "REC_NOM", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "REC_PA", "REC_PA", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "REC_SIN", "REC_SIN", "Texto", "2", "0"))

        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "CATEGORIA", "CATEGORIA", "Texto", "20", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "APLICA_DEPTO", "APLICA_DEPTO", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "AUXILIAR1", "AUXILIAR1", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "AUXILIAR2", "AUXILIAR2", "Texto", "50", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "DESGLOZAR", "DESGLOZAR", "Texto", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "CLASE", "CLASE", "Clave", "10", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "PS_FISCAL", "PS_FISCAL", "Clave", "2", "0"))
        li_Template.Add(String.Format("{0},{1},{2},{3},{4}", "APLICA_UMA", "APLICA_UMA", "Clave", "2", "0"))

        Dim TemplateFieldColdoc As New CLS_Template_Field_Collection

        ' Definir las coordenadas, para poderlas mover posteriormente
        Dim XInicial As Double = 5
        ' XInicial holds the running Y position, despite its name, and YInicial is its fixed step
        ' of 20; Incremento is the tab index step.
        Dim YInicial As Double = 20
        Dim Espacio As Double = 0  ' Valor para el espacio que estará saltando en el Tab
        Dim Incremento As Double = 5

        ' Recorrer la lista de strings
        For Each TemplateField As String In li_Template
            ' Crear un objeto CLS_Template_Fields
            Dim ObjTmplField As New CLS_Template_Fields()

            ' Separar los elementos del string
            Dim strParams() As String = TemplateField.Split(","c)

            ' Establecer las coordenadas del campo
            ' solo se está modificando la Y, se queda fija la X
            XInicial = XInicial + YInicial
            Espacio = Espacio + Incremento

            ' Trace: for the first descriptor XInicial becomes 5 + 20 = 25 and Espacio becomes 5;
            ' for the second they are 45 and 10. The n-th field therefore sits at Y = 5 + 20n with
            ' tab index 5n.
            ObjTmplField.Coord_X = 5
            ObjTmplField.Coord_Y = CInt(XInicial)
            ObjTmplField.TabIndex = CInt(Espacio)
            ObjTmplField.Hide = False
            ObjTmplField.isMandatory = False
            ' Establecer el nombre del campo
            ObjTmplField.FieldName = strParams(0)
            ' Establecer el título del campo
            ObjTmplField.Description = strParams(1)


            ' establecer el tipo de campo
            Select Case strParams(2)
                ' A type name outside these six cases leaves FieldType unset; every descriptor in
                ' the list uses Texto, Clave or Numero.
                Case "Texto"
                    ObjTmplField.FieldType = "TEXTO"
                Case "Clave"
                    ObjTmplField.FieldType = "CLAVE"
                Case "Numero"
                    ObjTmplField.FieldType = "NUMERO"
                    ObjTmplField.Letter = ""
                Case "Fecha"
                    ObjTmplField.FieldType = "FECHA"
                Case "Archivo"
                    ObjTmplField.FieldType = "ARCHIVO"
                Case "SINO"
                    ObjTmplField.FieldType = "SINO"
            End Select


            ' A length of "0" means no explicit length. CInt throws on non-numeric text, and that
            ' would abort the whole template.
            If strParams(3) <> "0" Then
                ' establecer el tamaño del campo
                ObjTmplField.Length = CInt(strParams(3))
            End If

            If strParams(4) <> "0" Then
                ' Establecer el campo base que se va crear
                ObjTmplField.BaseField = CInt(strParams(4))
            End If

            ' Establecer el ancho del campo
            ObjTmplField.Width = 112

            ' Establecer propiedades opcionales
            ObjTmplField.Read_Only = False
            ObjTmplField.DefaultValue = ""
            ' Every field is created visible, editable, non-mandatory, 112 wide, with an empty
            ' default, in section 'E'.
            ObjTmplField.SectionType = "E"c

            ' Añadir el nuevo campo a la colección
            TemplateFieldColdoc.Add(ObjTmplField)
        Next

        Return TemplateFieldColdoc
    End Function

    ''' <summary>
    ''' Assembles the book description for the framework. The assembly name is used as the module
    ''' name and is also passed to the CLS_BookStructure constructor.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        Dim li_BookStructure As CLS_BookStructure = Nothing

        Try

            Dim BookInfo As New CLS_BookInfo

            ' Establecer las propiedades del book info que representa al modelo de datos
            With BookInfo
                .Description = BookName
                ' The header and detail tables are fixed here; GetHelpId later reads
                ' HeaderTableName from the stored book to point the help at the header table.
                .HeaderTableName = "dbENC49"
                .DetailTableName = "dbDET49"
                .Name = BookName
                .ModuleName = AssemblyName
            End With

            ' Crear el template
            Dim Template As New CLS_Template
            With Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                ' The version string is stored with the field list. If the fields change but
                ' TemplateVersion does not, both field lists carry the same version string.
                .Version = TemplateVersion
            End With


            ' Crear un objeto bookstructure, para almacenar el bookinfo y la plantilla dentro de el
            li_BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Conceptos", Template)

        Catch ex As Exception
            ' The error is rewrapped with the method name and the original kept as the inner
            ' exception. A caller therefore gets either a structure or an exception, never
            ' Nothing.
            Dim strError As String = String.Format("CLS_ConceptosBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(strError, ex)
        End Try

        Return li_BookStructure
    End Function

    ''' <summary>
    ''' Looks up one concept by numeric Id through a fresh DAL instance rather than
    ''' m_EntityObjectDAL.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConceptosInfo
        Try
            ' Crear una instancia del objeto DAL para obtener la información de la base de datos
            Dim mi_DAL As New DataLayer.CLS_ConceptosDAL
            Return mi_DAL.GetEntityObject(Id)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ConceptosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            ' The message is written to the console first. The new exception carries only the
            ' prefixed message text and not the original as an inner exception, unlike
            ' GetBookStructure.
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup, keyed by the Clave text instead of the Id, with errors handled the same way as
    ''' the Id overload.
    ''' </summary>
    Public Function GetEntityObject(ByVal Clave As String) As CLS_ConceptosInfo
        Try
            ' Crear una instancia del objeto DAL para obtener la información de la base de datos
            Dim mi_DAL As New DataLayer.CLS_ConceptosDAL
            Return mi_DAL.GetEntityObject(Clave)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ConceptosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless overload that hands back the DataTable produced by the DAL's matching method.
    ''' </summary>
    Public Function GetEntityObject() As DataTable
        Try
            ' Crear una instancia del objeto DAL para obtener la información de la base de datos
            Dim mi_DAL As New CLS_ConceptosDAL
            Return mi_DAL.GetEntityObject()
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ConceptosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function


    ''' <summary>
    ''' Chooses insert or update from the entity's Id and returns the Id of the saved record.
    ''' </summary>
    Public Function Save(ByVal EntityObject As CLS_ConceptosInfo) As Integer
        Dim li_id As Integer = 0

        Try
            ' A Nothing argument raises an exception that the Catch below rewraps, so the caller
            ' sees the message prefixed with "CLS_ConceptosBAL.Save: ".
            If EntityObject IsNot Nothing Then

                With EntityObject
                    ' validar si debe de insertar o actualizar
                    If EntityObject.Id = 0 Then
                        ' Llamar a insertar 
                        li_id = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        ' An Id of 0 marks a new record, and Insert's return value becomes the
                        ' result. Any other Id, for example 17, is updated in place and 17 is
                        ' returned.
                        m_EntityObjectDAL.Update(EntityObject)
                        li_id = .Id
                    End If
                End With

            Else
                ' Arrojar una excepcion, ya que no se cumplieron los
                ' requisitos para guardar el registro
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ConceptosBAL.Save: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

        Return li_id
    End Function

    ''' <summary>
    ''' Returns the subset named SubSetName and creates it the first time. There is no Try block, so
    ''' errors from the subset or book lookups reach the caller unwrapped.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
        Dim li_subset As CLS_SubsetInfo = Nothing

        ' Crear el objeto de acceso a datos de los subsets
        Dim li_bal As New CLS_SubSet

        ' Obtener el subset 
        Dim li_subsetinfo As CLS_SubsetInfo = li_bal.GetSubSetConfiguration(SubSetName)
        If li_subsetinfo IsNot Nothing Then
            li_subset = li_subsetinfo
        Else
            ' Crear el subset por default
            ' Primero buscar el ID del book
            Dim li_bookbal As New CLS_Book
            Dim li_bookid As Integer = li_bookbal.GetId(BookName)

            ' If the book is not registered (an id of 0 or less), nothing is created and the
            ' method returns Nothing.
            If li_bookid > 0 Then
                li_subsetinfo = New CLS_SubsetInfo
                With li_subsetinfo
                    .AllowEdit = True
                    .AllowNew = True
                    .Code = SubSetName
                    .DisplayEmailButton = False
                    .DisplayExcelButton = True
                    .DisplayPreviewButton = True
                    .SourceId = li_bookid
                    .SourceType = CLS_SubsetInfo.eSubSetSourceType.Book
                    .Title = BookName
                End With
                ' The value Save returns becomes the object's Id, so the returned subset carries
                ' the Id that was assigned when it was stored.
                li_subsetinfo.Id = li_bal.Save(li_subsetinfo)
                li_subset = li_subsetinfo
            Else
                ' No se encontró el BOOK
            End If
        End If

        Return li_subset
    End Function

    ' devuelve el id de la ayuda
    Public Function GetHelpId() As Integer
        ' Finds the help entry whose description is "AYUDA-" plus BookName, and creates that entry
        ' on first use.
        Try
            ' Obtener el ID del BOOK
            Dim li_bookbal As New CLS_Book
            Dim li_book As CLS_BookInfo = li_bookbal.GetBook(BookName)

            ' If the book is missing or its Id is not positive, execution reaches End Function
            ' with no Return, so the Integer default 0 is returned.
            If li_book IsNot Nothing AndAlso li_book.Id > 0 Then

                ' Buscar si ya tiene asociada una ayuda
                Dim li_tabestinfo As New CLS_TabEstInfo
                Dim li_tabestbal As New CLS_HELP

                li_tabestinfo.Description = String.Format("AYUDA-{0}", BookName)
                Dim li_response As List(Of CLS_TabEstInfo) = li_tabestbal.FindBy(li_tabestinfo)

                ' If several entries share the description, only the first match's Id is used.
                If li_response IsNot Nothing AndAlso li_response.Count > 0 Then
                    ' Regresar el ID de la Ayuda
                    Return li_response(0).Id
                Else
                    ' Asociar los campos que va servir en la ayuda
                    li_tabestinfo.Field1 = "cve93"
                    ' The help lists the Clave (cve93) and Descripcion (txt79) fields from the
                    ' template, so renaming those template fields requires changing these names
                    ' too.
                    li_tabestinfo.Field2 = "txt79"
                    li_tabestinfo.Header1 = "cve93"
                    li_tabestinfo.Header2 = "txt79"
                    li_tabestinfo.TableName = li_book.HeaderTableName
                    ' The code is built from the book id; for example, book id 12 gives "AF4-12".
                    li_tabestinfo.Code = "AF4-" & li_book.Id.ToString
                    li_tabestinfo.Status = CLS_TabEstInfo.eStatus.Included
                    ' The new entry keeps the description set before the search, so the next call
                    ' finds it instead of creating another one.
                    Return li_tabestbal.Save(li_tabestinfo)
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub InsertaRegistrosDefault()
        Try

            ' Crear el objeto de datos para consultar
            Dim li_BookDataset As New CLS_BookDataset(BookName, "num_doc > 0")
            If li_BookDataset.HeaderTable IsNot Nothing Then
                If li_BookDataset.HeaderTable.Rows.Count = 0 Then
                Else
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Delegates straight to the shared DAL with no error wrapping, so DAL exceptions propagate
    ''' exactly as thrown.
    ''' </summary>
    Public Function GetConceptosByTipo(ByVal TIPO As String) As DataTable
        Return m_EntityObjectDAL.GetConceptosByTipo(TIPO)
    End Function
End Class
End Namespace
