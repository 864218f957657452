' Describes, stores and queries the monthly-accumulation book for the eBook framework.
' GetTemplateFieldCollection builds 18 positioned template fields from comma-joined rows.
' GetBookStructure and GetBookStructureNORBERIA wrap that same collection and TemplateVersion in
' book info that points at different header and detail tables. Save and GetEntityObject move
' single records through the DAL created in the constructor, and the other methods forward year,
' headcount, accumulation and comparison queries to it, getting DataTables back.
' ConfrontaInvertvsNomina also reads the Norberia configuration on each call to choose which DAL
' comparison runs.
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
    Public Class CLS_AcumuladosMensualBAL

#Region "Miembros"

        ''' <summary>
        ''' The same text as in CLS_Acum_M_Zalbeno_BAL. GetBookStructure uses it without a suffix,
        ''' while GetBookStructureNORBERIA appends _NORBERIA.
        ''' </summary>
        Public Const BookName As String = "Acumulados Mensual"
        Public Const SubSetName As String = "SubSet-Acumulados Mensual"
        Private m_EntityObjectDAL As CLS_AcumuladosMensualDAL
        Private m_ConnectionString As String
        ''' <summary>
        ''' Stamped on both templates built in this class, so both books report this same version.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.7.4"
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' Setting this only stores the string. The DAL built in the constructor is not rebuilt, so
        ''' a changed value does not reach data access.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

#End Region

#Region "Metodos"

        ''' <summary>
        ''' Leaves the connection string Nothing and builds the DAL through its own parameterless
        ''' constructor.
        ''' </summary>
        Public Sub New()
            m_EntityObjectDAL = New CLS_AcumuladosMensualDAL()
        End Sub

        Public Sub New(ByVal con As String)
            m_ConnectionString = con
            m_EntityObjectDAL = New CLS_AcumuladosMensualDAL(con)
        End Sub


        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection

            Dim oStrArray As New List(Of String)

            ' Columns are name, description, type code, length, base field and section code, and
            ' no value may contain a comma. Unlike the _TMP book, key and company lengths are 50
            ' and the year comes before the concept key. There are also no DESCRIPCION or RFC
            ' rows.
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_TRABAJADOR", "Clave Trabajador", "Clave", "50", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "anio", "Año", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", "Clave Concepto", "Clave", "50", "0", "E"))

            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_empresa", "Empresa", "Texto", "50", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Enero", "Enero", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Febrero", "Febrero", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Marzo", "Marzo", "Numero", "0", "0", "E"))

            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Abril", "Abril", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Mayo", "Mayo", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Junio", "Junio", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Julio", "Julio", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Agosto", "Agosto", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Septiembre", "Septiembre", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Octubre", "Octubre", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Noviembre", "Noviembre", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Diciembre", "Diciembre", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Tipo", "TIPO", "Texto", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_sat", "Refencia SAT", "Texto", "0", "0", "E"))

            Dim oTemplateFieldCollection As New CLS_Template_Field_Collection

            ' With 18 rows, the first field lands at Y 25 with tab 5 and the last (clave_sat) at Y
            ' 365 with tab 90. Each added row moves the next field down 20 and five tab stops on.
            Dim topStart As Double = 5
            Const CRAZY_SUMA As Double = 20
            Dim tabStart As Double = 0
            Const TAB_SUMA As Double = 5

            Dim oArray As String()
            For Each oStr As String In oStrArray
                Dim Field As New CLS_Template_Fields
                oArray = oStr.Split(",")
                topStart += CRAZY_SUMA
                tabStart += TAB_SUMA
                Field.Coord_X = 5
                Field.Coord_Y = topStart
                Field.TabIndex = tabStart
                Field.Hide = False
                Field.isMandatory = False
                Field.FieldName = oArray(0)
                Field.Description = oArray(1)
                ' Maps the type code to an uppercase FieldType, and only Numero also clears
                ' Letter. An unknown code leaves FieldType unassigned here.
                Select Case oArray(2)
                    Case "Texto"
                        Field.FieldType = "TEXTO"
                    Case "Clave"
                        Field.FieldType = "CLAVE"
                    Case "Numero"
                        Field.FieldType = "NUMERO"
                        Field.Letter = ""
                    Case "Fecha"
                        Field.FieldType = "FECHA"
                    Case "Archivo"
                        Field.FieldType = "ARCHIVO"
                    Case "SINO"
                        Field.FieldType = "SINO"
                    Case Else

                End Select
                ' "0" skips Length, so anio, the months, Tipo and clave_sat keep the field's
                ' initial Length. The two key rows and clave_empresa get "50".
                If oArray(3) <> "0" Then
                    Field.Length = oArray(3)
                End If
                ' Every row above passes "0", so BaseField is never assigned from this list.
                If oArray(4) <> "0" Then
                    Field.BaseField = oArray(4)
                End If
                Field.Width = 112
                Field.Read_Only = False
                Field.DefaultValue = ""
                ' All rows use "E". Any code other than E or D leaves SectionType and
                ' ActualizaChecka unset.
                If oArray(5) = "E" Then
                    Field.SectionType = "E"
                    Field.ActualizaChecka = True
                ElseIf oArray(5) = "D" Then
                    Field.SectionType = "D"
                    Field.ActualizaChecka = True
                End If

                oTemplateFieldCollection.Add(Field)
            Next

            Return oTemplateFieldCollection
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Dim oBookStructure As CLS_BookStructure = Nothing
            Try
                Dim oBookInfo As New CLS_BookInfo
                oBookInfo.Description = BookName
                ' Plain table names. The NORBERIA book below uses the dbNorberiaAcum_M tables, and
                ' the _TMP book in CLS_Acum_M_Zalbeno_BAL uses suffixed ones.
                oBookInfo.HeaderTableName = "dbTrabAcum_M"
                oBookInfo.DetailTableName = "dbTrabAcum_M_det"
                oBookInfo.Name = BookName
                oBookInfo.IsForModule = True
                oBookInfo.ModuleName = AssemblyName
                Dim oTemplate As New CLS_Template
                oTemplate.Description = BookName
                oTemplate.Fields = Me.GetTemplateFieldCollection()
                oTemplate.Version = TemplateVersion
                oBookStructure = New CLS_BookStructure(AssemblyName, oBookInfo, "Book para el registro de Acumulados Mensual", oTemplate)

            Catch ex As Exception
                Throw New Exception(String.Format("CLS_AcumuladosMensualBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return oBookStructure
        End Function

        ''' <summary>
        ''' Uses the same fields and TemplateVersion as GetBookStructure. It is named
        ''' "&lt;BookName&gt;_NORBERIA" and stored in the dbNorberiaAcum_M tables, so the two books keep
        ''' their rows apart.
        ''' </summary>
        Public Function GetBookStructureNORBERIA(AssemblyName As String) As CLS_BookStructure
            Dim oBookStructure As CLS_BookStructure = Nothing
            Try
                Dim oBookInfo As New CLS_BookInfo
                oBookInfo.Description = $"{BookName}_NORBERIA"
                oBookInfo.HeaderTableName = "dbNorberiaAcum_M"
                oBookInfo.DetailTableName = "dbNorberiaAcum_M_det"
                oBookInfo.Name = $"{BookName}_NORBERIA"
                oBookInfo.IsForModule = True
                oBookInfo.ModuleName = AssemblyName
                Dim oTemplate As New CLS_Template
                oTemplate.Description = $"{BookName}_NORBERIA"
                oTemplate.Fields = Me.GetTemplateFieldCollection()
                oTemplate.Version = TemplateVersion
                oBookStructure = New CLS_BookStructure(AssemblyName, oBookInfo, "Book para el registro de Acumulados Mensual", oTemplate)

            Catch ex As Exception
                Throw New Exception(String.Format("CLS_AcumuladosMensualBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return oBookStructure
        End Function

        ''' <param name="Id">Identificador del documento solicitado</param>
        ''' <returns>CLS_AcumuladosMensualInfo</returns>
        Public Function GetEntityObject(Id As Integer) As CLS_AcumuladosMensualInfo
            Try
                ' A DAL failure is written to the console and rethrown with only the prefixed
                ' message, without the original as inner exception.
                Return m_EntityObjectDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_AcumuladosMensualBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        ''' <param name="EntityObject">Objeto que se va a procesar</param>
        Public Function Save(EntityObject As CLS_AcumuladosMensualInfo) As Integer
            ' Id 0 means Insert, whose return value is the result. Any other Id is updated, and
            ' that same Id is returned: Id 42 returns 42.
            Dim iId As Integer = 0
            Try
                If EntityObject IsNot Nothing Then
                    Dim EntityContainer = EntityObject
                    If EntityObject.Id = 0 Then
                        iId = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        iId = EntityContainer.Id
                    End If
                    Save = iId
                Else
                    ' Caught by the Catch below and rethrown with the
                    ' "CLS_AcumuladosMensualBAL.Save: " prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_AcumuladosMensualBAL.Save: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        Public Function GetAniosProcesos(Business As String) As DataTable
            Try
                ' Errors come back with a "GetAniosProcesos:" prefix and no inner exception.
                Return m_EntityObjectDAL.GetAniosProcesos(Business)
            Catch ex As Exception
                Throw New Exception($"GetAniosProcesos:{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Returns one of three DAL results. With BySat True and RestarMontosPerc False the result
        ''' is aGRUP_SAT. With BySat False and RestarMontosPerc False, ConfrontaNomina runs with
        ''' Config.ClavesAT, so the caller's BySat is not passed on in that case.
        ''' </summary>
        Public Function ConfrontaInvertvsNomina(Empresa As String, Anio As String, Mes As String, Concepts As Dictionary(Of String, String), BySat As Boolean, Optional Operation As String = "", Optional Value As String = "") As DataTable
            Try
                Dim Config As New CLS_NorberiaConfig_INFO
                Dim oCLS_NorberiaConfig_BAL As New CLS_NorberiaConfig_BAL
                ' The configuration is fetched on every call, so a changed setting applies to the
                ' next comparison. The instance created two lines up is replaced here.
                Config = oCLS_NorberiaConfig_BAL.GetConfig
                If BySat AndAlso Not Config.RestarMontosPerc Then
                    Return m_EntityObjectDAL.aGRUP_SAT(Empresa, Anio, Mes, Concepts, Operation, Value)
                Else
                    ' RestarMontosPerc picks the full comparison, whatever ClavesAT is. Without it,
                    ' ConfrontaNomina runs with its flag set to ClavesAT.
                    If Config.RestarMontosPerc Then Return m_EntityObjectDAL.ConfrontaInvertvsNomina(Empresa, Anio, Mes, Concepts, BySat, Operation, Value)
                    Return m_EntityObjectDAL.ConfrontaNomina(Empresa, Anio, Mes, Concepts, Config.ClavesAT, Operation, Value)
                End If
            Catch ex As Exception
                ' Any failure, including one from reading the configuration, comes back with the
                ' "ConfrontaInvertvsNomina:" prefix and no inner exception.
                Throw New Exception($"ConfrontaInvertvsNomina:{ex.Message}")
            End Try
        End Function

        Public Function GetAcum(NumEmpleado As String, Empresa As String, Anio As Integer, Tipo As String) As DataTable
            Try
                ' Throw ex rethrows the same exception object, with its stack trace restarting at
                ' this method.
                Return m_EntityObjectDAL.GetAcum(NumEmpleado, Empresa, Anio, Tipo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function GetNumTrab(Empresa As String, Anio As Integer) As DataTable
            Try
                ' Passes Empresa and Anio through unchanged; errors are rethrown as in GetAcum.
                Return m_EntityObjectDAL.GetNumTrab(Empresa, Anio)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function GetYearImport(ClaveEmpresa As String) As DataTable
            Try
                ' Forwards to the DAL's GetYears with the company key; errors are rethrown as in
                ' GetAcum.
                Return m_EntityObjectDAL.GetYears(ClaveEmpresa)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

    End Class

End Namespace
