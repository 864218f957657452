' Describes the electronic book used to record payroll periods and passes period queries through
' to the data layer. GetBookStructure builds the book's general information and calls
' GetTemplateFieldCollection for the field layout. It then stamps the template with
' TemplateVersion and wraps everything in one book structure. GetEntityObject and Save read and
' write a single period record, and Save chooses insert or update from the record's Id. The
' remaining query methods hand their arguments to the shared data-layer instance in
' m_EntityObjectDAL and return its DataTable unchanged.
Namespace BusinessLayer
    ''' <summary>
    ''' Esta clase está diseñado para administrar las plantillas de libros electrónicos
    ''' </summary>

    Public Class CLS_PeriodosBAL

        ''' <summary>
        ''' Nombre del libro definido en la plantilla
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BookName As String = "Períodos"
        Public Const SubSetName As String = "SubSet-Períodos"
        ''' <summary>
        ''' A single data-layer instance per business object, shared by Save and the pass-through
        ''' query methods. GetEntityObject creates its own instance instead.
        ''' </summary>
        Private m_EntityObjectDAL As New GarreVel.DataLayer.CLS_PeriodosDAL()

        ''' <summary>
        ''' Version de la plantilla que usa este componente
        ''' </summary>
        ''' <remarks></remarks>
        Public Const TemplateVersion As String = "4.4.7.1"

        ''' <summary>
        ''' Devuelve la lista de campos que conforman los libros electrónicos
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetTemplateFieldCollection() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' Each entry is one comma-separated row: field name, caption, type word, length, base
            ' field and section letter. The loop below reads them back by index in that order. A
            ' caption must not contain a comma, since Split would then shift every later position.
            Dim l_Fields As List(Of String) = New List(Of String)

            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve174", "Periodo", "Clave", 50, 0, "E")) ''CVE174 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve170", "Tipo Nomina", "Clave", 50, 0, "E")) '' CVE170 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt270", "Descripcion", "Texto", 50, 0, "E")) '' TXT270 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt271", "Status", "Texto", 50, 0, "E")) '' TXT271 A 50 0 Detail
            ' Date and number rows carry length 0, so the loop leaves their Length at whatever the
            ' field object starts with.
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha272", "Fecha Inicio", "Fecha", 0, 0, "E")) '' FHA272 D 0 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha273", "Fecha Final", "Fecha", 0, 0, "E")) '' FHA273 D 0 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num130", "Dias", "Numero", 0, 0, "E")) '' NUM130 N 0 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt274", "Año Inicio", "Texto", 50, 0, "E")) '' TXT274 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt275", "Año Final", "Texto", 50, 0, "E")) '' TXT275 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt276", "Mes Inicio", "Texto", 50, 0, "E")) '' TXT276 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt277", "Mes Final", "Texto", 50, 0, "E")) '' TXT277 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt278", "Mes Acumulacion", "Texto", 50, 0, "E")) '' TXT278 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt279", "Bimestre Inicio", "Texto", 50, 0, "E")) '' TXT279 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt280", "Bimestre Final", "Texto", 50, 0, "E")) '' TXT280 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt281", "Especial1", "Texto", 50, 0, "E")) '' TXT281 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt282", "Especial2", "Texto", 50, 0, "E")) '' TXT282 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt283", "Descanso1", "Texto", 50, 0, "E")) '' TXT283 A 50 0 Detail
            l_Fields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt284", "Descanso2", "Texto", 50, 0, "E")) '' TXT284 A 50 0 Detail

            Dim l_TemplateFieldCollection As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection

            ' These running values stack the fields vertically: each row adds 20 to the position
            ' and 5 to the tab order before use. The first field lands at Y 25 with TabIndex 5,
            ' the second at Y 45 with TabIndex 10, and the eighteenth at Y 365 with TabIndex 90.
            Dim iXpos As Double = 5
            Dim iYPos As Double = 20
            Dim iTopIndex As Double = 0
            Dim iTabIndex As Double = 5

            For Each TemplateField As String In l_Fields
                Dim TemplateField_Fields As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                ' Fields(0) to Fields(5) are read below, so every row must split into at least six
                ' parts.
                Dim Fields() As String = TemplateField.Split(","c)
                iXpos += iYPos
                iTopIndex += iTabIndex

                TemplateField_Fields.Coord_X = 5
                ' The accumulated iXpos becomes the vertical coordinate while Coord_X stays fixed
                ' at 5, so all fields share one left-aligned column.
                TemplateField_Fields.Coord_Y = CInt(iXpos)
                TemplateField_Fields.TabIndex = CInt(iTopIndex)
                TemplateField_Fields.Hide = False
                TemplateField_Fields.isMandatory = False

                TemplateField_Fields.FieldName = Fields(0)
                TemplateField_Fields.Description = Fields(1)
                ' Maps the caption-cased type word to the upper-case type code. A word not listed
                ' here leaves FieldType unset. Only the NUMERO branch also clears Letter.
                Select Case Fields(2)
                    Case "Texto"
                        TemplateField_Fields.FieldType = "TEXTO"
                    Case "Clave"
                        TemplateField_Fields.FieldType = "CLAVE"
                    Case "Numero"
                        TemplateField_Fields.FieldType = "NUMERO"
                        TemplateField_Fields.Letter = ""
                    Case "Fecha"
                        TemplateField_Fields.FieldType = "FECHA"
                    Case "Archivo"
                        TemplateField_Fields.FieldType = "ARCHIVO"
                    Case "SINO"
                        TemplateField_Fields.FieldType = "SINO"
                End Select
                ' A length of "0" means none was given, so Length is set only for the text and key
                ' rows, here to 50.
                If Fields(3) <> "0" Then
                    TemplateField_Fields.Length = CInt(Fields(3))
                End If
                ' Every row in this list passes 0 as base field, so BaseField is not assigned for
                ' any of them.
                If Fields(4) <> "0" Then
                    TemplateField_Fields.BaseField = CInt(Fields(4))
                End If
                TemplateField_Fields.Width = 112
                TemplateField_Fields.Read_Only = False
                TemplateField_Fields.DefaultValue = ""

                ' Both section letters set ActualizaChecka the same way and differ only in
                ' SectionType. Any other letter leaves both untouched. All rows here use E.
                If Fields(5) = "E" Then
                    TemplateField_Fields.SectionType = "E"c
                    TemplateField_Fields.ActualizaChecka = True
                ElseIf Fields(5) = "D" Then
                    TemplateField_Fields.SectionType = "D"c
                    TemplateField_Fields.ActualizaChecka = True
                End If
                l_TemplateFieldCollection.Add(TemplateField_Fields)
            Next

            Return l_TemplateFieldCollection
        End Function

        ''' <summary>
        ''' Devuelve el nombre de una plantilla de libros electrónicos CLS_BookStructure
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            ' This stays Nothing until the constructor succeeds. Every failure is rethrown, so
            ' callers receive either a built structure or an exception.
            Dim l_CLS_BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing

            Try
                'Informacion general del Libro
                Dim l_CLS_BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                With l_CLS_BookInfo
                    .Description = BookName
                    .HeaderTableName = "dbENC120"
                    .DetailTableName = "dbDET120"
                    .Name = BookName
                    .IsForModule = True
                    ' The book is marked as belonging to the calling module, whose name arrives as
                    ' AssemblyName and is also given to the structure constructor.
                    .ModuleName = AssemblyName
                End With

                'Estructura del Libro
                Dim l_CLS_Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
                With l_CLS_Template
                    .Description = BookName
                    ' The field list is rebuilt on each call, so each structure gets its own
                    ' collection.
                    .Fields = GetTemplateFieldCollection()
                    .Version = TemplateVersion '' Cuando se realice alguna modificacion a la plantilla debe modificarse la version
                End With

                l_CLS_BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, l_CLS_BookInfo, "Book para el registro de Periodos", l_CLS_Template)

            Catch ex As Exception
                Dim myError As String
                myError = String.Format("CLS_PeriodosBAL.GetBookStructure: {0}", ex.Message)
                ' Rethrows with the method name prefixed and the original exception kept as the
                ' inner exception.
                Throw New Exception(myError, ex)
            End Try

            Return l_CLS_BookStructure
        End Function

        ''' <summary>
        ''' Devuelve informacion de un Periodo
        ''' </summary>
        ''' <param name="Id">Id de la entidad</param>
        ''' <returns>Objeto de Información de la entidad</returns>
        ''' <remarks></remarks>
        Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_PeriodosInfo
            Try
                ' Any failure in the lookup is written to the console and rethrown with a message
                ' prefixed by the method name.
                Dim l_CLS_PeriodosDAL As New GarreVel.DataLayer.CLS_PeriodosDAL
                Return l_CLS_PeriodosDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim strError As String = String.Format("CLS_PeriodosBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try
        End Function

        ''' <summary>
        ''' Guarda la informacion de un Periodos
        ''' </summary>
        ''' <param name="EntityObject">Objeto del tipo que se va a manipular</param>
        ''' <returns>Regresa el Id del objeto guardado</returns>
        ''' <remarks></remarks>
        Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_PeriodosInfo) As Integer
            ' Starts at 0 and is returned only after one of the two branches below has set it.
            Dim iResult As Integer = 0

            Try
                If (Not EntityObject Is Nothing) Then
                    With EntityObject
                        ''Valida si es un Insert o Update
                        If EntityObject.Id = 0 Then
                            ' An Id of 0 marks a new record, and Insert's return value is passed
                            ' back as the saved Id.
                            iResult = m_EntityObjectDAL.Insert(EntityObject)
                        Else
                            ' Any non-zero Id, including a negative one, goes to Update, and the
                            ' existing Id is returned unchanged.
                            m_EntityObjectDAL.Update(EntityObject)
                            iResult = .Id
                        End If
                    End With
                Else
                    'Si regreso nothing es que no guardo la informacion    
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If

                Return iResult
            Catch ex As Exception
                ' The null-argument exception thrown above is also caught here. It too is written
                ' to the console and reaches the caller with this prefix.
                Dim strError As String = String.Format("CLS_PeriodosBAL.Save: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try
        End Function

        ''' <summary>
        ''' Returns the data layer's table directly with no wrapping, so exceptions propagate
        ''' unchanged.
        ''' </summary>
        Public Function GetPeriodo(ByVal TipoNomina As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
            Return m_EntityObjectDAL.GetPeriodo(TipoNomina, Empresa, Grupo)
        End Function

        ''' <summary>
        ''' The exercise value is forwarded as a string, exactly as received.
        ''' </summary>
        Public Function GetPeriodobyTipoNominaEmpresaEjercicio(ByVal TipoNomina As String, ByVal Empresa As String, ByVal ejercicio As String) As DataTable
            Return m_EntityObjectDAL.GetPeriodobyTipoNominaEmpresaEjercicio(TipoNomina, Empresa, ejercicio)
        End Function

        ''' <summary>
        ''' Like the other queries, this has no try block, so data-layer errors reach the caller as
        ''' they are.
        ''' </summary>
        Public Function GetEjerciciobyTipoNominaEmpresa(ByVal TipoNomina As String, ByVal Empresa As String) As DataTable
            Return m_EntityObjectDAL.GetEjerciciobyTipoNominaEmpresa(TipoNomina, Empresa)
        End Function

        Public Function GetPoliza(ByVal cveempresa As String, ByVal cvesucursal As String,
                                   ByVal tipoconsulta As String, ByVal periodo_mes As String,
                                    ByVal tiponomina As String, ByVal Agrupado As Boolean,
                                     ByVal FhaIni As Date, ByVal FhaFin As Date, ByVal Estado As Integer, ByVal Ejercicio As String) As DataTable
            ' All ten filter values, including the Agrupado flag, the date range and Estado, are
            ' forwarded in the same order.
            Return m_EntityObjectDAL.GetPoliza(cveempresa, cvesucursal, tipoconsulta, periodo_mes, tiponomina, Agrupado, FhaIni, FhaFin, Estado, Ejercicio)
        End Function

    End Class
End Namespace
