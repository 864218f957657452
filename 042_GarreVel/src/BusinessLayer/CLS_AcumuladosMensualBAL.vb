' Describes the monthly accumulated-totals book for the eBook framework and gives business-layer
' access to its data. A fixed comma-separated layout is turned into template fields, which both
' book-structure builders attach to their own header and detail table names. Every data method
' delegates to the single DAL instance that the constructors create, so an instance must be built
' before any call. DataTables returned by the comparison queries can be mapped onto typed lists by
' matching column names to property names through reflection.
Imports GarreVel.Dto
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.Reflection
Namespace BusinessLayer
Public Class CLS_AcumuladosMensualBAL
#Region "Atributos y Propiedades"
    ''' <summary>
    ''' BookName is used as the book name, the description and the template description. SubSetName
    ''' is built from it at compile time and becomes "SubSet-Acumulados Mensual".
    ''' </summary>
    Public Const BookName As String = "Acumulados Mensual"
    Public Const SubSetName As String = "SubSet-" & BookName
    ''' <summary>
    ''' This is the one DAL instance that every data method below calls. It is created in the
    ''' constructors and never replaced.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_AcumuladosMensualDAL
    Private m_ConnectionString As String
    ''' <summary>
    ''' This version string is stamped on the template by both book-structure builders.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.7.4"
    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' This constructor leaves m_ConnectionString as Nothing and builds the DAL without a
    ''' connection string.
    ''' </summary>
    Public Sub New()
        m_EntityObjectDAL = New CLS_AcumuladosMensualDAL
    End Sub
    ''' <summary>
    ''' The connection string is stored here and also handed to the DAL. The ConnectionString setter
    ''' later assigns only the field and does not rebuild the DAL.
    ''' </summary>
    Public Sub New(ByVal con As String)
        m_ConnectionString = con
        m_EntityObjectDAL = New CLS_AcumuladosMensualDAL(con)
    End Sub
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Each layout line holds six tokens: field name, caption, type keyword, length, base field id
    ''' and section letter. Because the tokens are split on commas, a caption that contains a comma
    ''' would shift every token after it.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection

        '***LISTADO DEL LAYOUT ORIGINAL DE LA TABLA BASE***
        Dim TemplateFieldsList As New List(Of String) From {
            String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_TRABAJADOR", "Clave Trabajador", "Clave", "50", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "anio", "Año", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", "Clave Concepto", "Clave", "50", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "clave_empresa", "Empresa", "Texto", "50", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Enero", "Enero", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Febrero", "Febrero", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Marzo", "Marzo", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Abril", "Abril", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Mayo", "Mayo", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Junio", "Junio", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Julio", "Julio", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Agosto", "Agosto", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Septiembre", "Septiembre", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Octubre", "Octubre", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Noviembre", "Noviembre", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Diciembre", "Diciembre", "Numero", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "Tipo", "TIPO", "Texto", "0", "0", "E"),
            String.Format("{0},{1},{2},{3},{4},{5}", "clave_sat", "Refencia SAT", "Texto", "0", "0", "E")
        }
        Dim TemplateFields As New CLS_Template_Field_Collection

        ' Y and the tab index are incremented before each field is used. The first field therefore
        ' sits at Y 25 with tab index 5, and the 18th sits at Y 365 with tab index 90.
        Dim Coord_Y As Double = 5
        Dim Coord_Y_Increment As Double = 20

        Dim TabIndex As Double = 0
        Dim TabIndex_Increment As Double = 5

        '***Recorriendo los campos del layout***
        For Each tline In TemplateFieldsList
            Dim TemplateField As New CLS_Template_Fields
            Dim tokens() As String = tline.Split(","c)

            Coord_Y += Coord_Y_Increment
            TabIndex += TabIndex_Increment

            TemplateField.Coord_X = 5 'siempre...
            TemplateField.Coord_Y = CInt(Coord_Y)
            TemplateField.TabIndex = CInt(TabIndex)
            TemplateField.Hide = False
            TemplateField.isMandatory = False
            TemplateField.FieldName = tokens(0)
            TemplateField.Description = tokens(1)
            ' An unknown keyword leaves FieldType unset. Only "Numero" also clears Letter.
            Select Case tokens(2)
                Case "Texto"
                    TemplateField.FieldType = "TEXTO"
                Case "Clave"
                    TemplateField.FieldType = "CLAVE"
                Case "Numero"
                    TemplateField.FieldType = "NUMERO"
                    TemplateField.Letter = ""
                Case "Fecha"
                    TemplateField.FieldType = "FECHA"
                Case "Archivo"
                    TemplateField.FieldType = "ARCHIVO"
                Case "SINO"
                    TemplateField.FieldType = "SINO"
            End Select

            ' A token of "0" means the value is not set. For example, "50" gives Length 50 to the
            ' Clave and Empresa fields. CInt throws on a non-numeric token.
            If tokens(3) <> "0" Then TemplateField.Length = CInt(tokens(3))
            If tokens(4) <> "0" Then TemplateField.BaseField = CInt(tokens(4)) 'ID_Campo Definidor. Si tokens(4) esta en 0 entonces No utiliza campo definidor.

            TemplateField.Width = 112
            TemplateField.Read_Only = False
            TemplateField.DefaultValue = ""
            ' Only "E" or "D" set SectionType and ActualizaChecka. Any other letter leaves both at
            ' their defaults. Every line in this layout uses "E".
            If tokens(5) = "E" Then
                TemplateField.SectionType = "E"c
                TemplateField.ActualizaChecka = True
            ElseIf tokens(5) = "D" Then
                TemplateField.SectionType = "D"c
                TemplateField.ActualizaChecka = True
            End If

            TemplateFields.Add(TemplateField)
        Next

        Return TemplateFields

    End Function

    ''' <summary>
    ''' Pairs the header table dbTrabAcum_M and the detail table dbTrabAcum_M_det with a newly built
    ''' field template on each call. Any failure is rethrown with the method name prefixed and the
    ''' original kept as the inner exception.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure

        Dim mTemplateStructure As CLS_BookStructure = Nothing
        Try
            Dim BookInfo As New CLS_BookInfo

            BookInfo.Description = BookName
            BookInfo.HeaderTableName = "dbTrabAcum_M"
            BookInfo.DetailTableName = "dbTrabAcum_M_det"
            BookInfo.Name = BookName
            BookInfo.IsForModule = True
            BookInfo.ModuleName = AssemblyName

            Dim mTemplate As New CLS_Template
            mTemplate.Description = BookName
            mTemplate.Fields = Me.GetTemplateFieldCollection
            mTemplate.Version = TemplateVersion

            mTemplateStructure = New CLS_BookStructure(AssemblyName, BookInfo, String.Format("Book para el registro de Acumulados Mensual"), mTemplate)

        Catch ex As Exception
            Throw New Exception(String.Format("CLS_AcumuladosMensualBAL.GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return mTemplateStructure
    End Function

    ''' <summary>
    ''' Same field template and version as GetBookStructure, stored in the dbNorberiaAcum_M tables
    ''' under a name with the _NORBERIA suffix.
    ''' </summary>
    Public Function GetBookStructureNORBERIA(ByVal AssemblyName As String) As CLS_BookStructure

        Dim mTemplateStructure As CLS_BookStructure = Nothing
        Try
            Dim BookInfo As New CLS_BookInfo

            ' The "_NORBERIA" suffix keeps the name and description apart from the book built by
            ' GetBookStructure, while the fields and version stay identical.
            BookInfo.Description = String.Format("{0}_NORBERIA", BookName)
            BookInfo.HeaderTableName = "dbNorberiaAcum_M"
            BookInfo.DetailTableName = "dbNorberiaAcum_M_det"
            BookInfo.Name = String.Format("{0}_NORBERIA", BookName)
            BookInfo.IsForModule = True
            BookInfo.ModuleName = AssemblyName

            Dim mTemplate As New CLS_Template
            mTemplate.Description = String.Format("{0}_NORBERIA", BookName)
            mTemplate.Fields = Me.GetTemplateFieldCollection
            mTemplate.Version = TemplateVersion

            mTemplateStructure = New CLS_BookStructure(AssemblyName, BookInfo, String.Format("Book para el registro de Acumulados Mensual"), mTemplate)

        Catch ex As Exception
            Throw New Exception(String.Format("CLS_AcumuladosMensualBAL.GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return mTemplateStructure
    End Function


    ''' <summary>
    ''' Returns whatever the DAL returns for the given Id. On failure the message is written to the
    ''' console and a new exception carrying only that text is thrown, so the original is not
    ''' attached as the inner exception.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Int32) As CLS_AcumuladosMensualInfo
        Try
            Dim mEntityObjectDAL As CLS_AcumuladosMensualDAL = m_EntityObjectDAL
            Return mEntityObjectDAL.GetEntityObject(Id)
        Catch ex As Exception
            Dim msgEx As String = String.Format("CLS_AcumuladosMensualBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function

    ''' <summary>
    ''' An Id of 0 marks a new record: Insert's return value becomes the result. Any other Id is
    ''' updated and returned unchanged. A Nothing argument raises an error, which the Catch block
    ''' rewraps with the "Save:" prefix.
    ''' </summary>
    Public Function Save(ByVal EntityObject As CLS_AcumuladosMensualInfo) As Int32
        Dim mAux As Integer = 0
        Try

            If Not EntityObject Is Nothing Then
                Dim mEntityObject As CLS_AcumuladosMensualInfo = EntityObject
                If EntityObject.Id = 0 Then
                    mAux = m_EntityObjectDAL.Insert(EntityObject)
                Else
                    m_EntityObjectDAL.Update(EntityObject)
                    mAux = mEntityObject.Id
                End If
                Return mAux
            Else
                Throw New Exception(String.Format("No recibí el parámetro correcto para guardar los datos."))
            End If
        Catch ex As Exception
            Dim msgEx As String = String.Format("CLS_AcumuladosMensualBAL.Save: {0}", ex.Message)
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function
    ''' <summary>
    ''' Passes the company key straight to the DAL. Errors are rethrown with the message only.
    ''' </summary>
    Public Function GetAniosProcesos(ByVal Business As String) As DataTable
        Try
            Return m_EntityObjectDAL.GetAniosProcesos(Business)
        Catch ex As Exception
            Throw New Exception(String.Format("GetAniosProcesos:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Column names are collected once and reused for every row. If anything fails, Data is
    ''' returned; it stays empty unless ConvertAll has already finished and been assigned.
    ''' </summary>
    Public Function ConvertTo(Of T As New)(ByVal datatable As DataTable) As List(Of T)
        Dim columnsNames As New List(Of String)
        'fill list of column names
        Dim Data As New List(Of T)
        Try
            For Each DataColumn As DataColumn In datatable.Columns
                columnsNames.Add(DataColumn.ColumnName)
            Next
            Data = datatable.AsEnumerable().ToList().ConvertAll(Of T)(
            Function(row As DataRow) getObject(Of T)(row, columnsNames)
            )
            Return Data
        Catch
            Return Data
        End Try
    End Function
    ''' <summary>
    ''' Each public property of T is matched to a column name, ignoring case. Empty values,
    ''' including DBNull, whose ToString is empty, leave the property at its default.
    ''' </summary>
    Public Function getObject(Of T As New)(
      ByVal row As DataRow,
      ByVal columnsName As List(Of String)
   ) As T
        Dim obj As New T()
        Dim enitycat As String = ""
        Dim value As String = ""
        Try
            Dim properties As PropertyInfo() = GetType(T).GetProperties()
            For Each pro As PropertyInfo In properties
                Dim columnName = columnsName.Find(Function(name) name.ToLower() = pro.Name.ToLower())


                If Not String.IsNullOrEmpty(columnName) Then
                    value = row(columnName).ToString()
                    If Not String.IsNullOrEmpty(value) Then
                        ' Nullable properties have "$" and "," stripped before conversion to the
                        ' underlying type, so "$1,234.50" becomes "1234.50". Other properties have
                        ' "%" stripped, so "15%" becomes "15".
                        If Nullable.GetUnderlyingType(pro.PropertyType) IsNot Nothing Then

                            value = row(columnName).ToString().Replace("$", "").Replace(",", "")
                            pro.SetValue(obj, Convert.ChangeType(value, Type.GetType(Nullable.GetUnderlyingType(pro.PropertyType).ToString())), Nothing)

                        Else
                            value = row(columnName).ToString().Replace("%", "")

                            pro.SetValue(obj, Convert.ChangeType(value, Type.GetType(pro.PropertyType.ToString())), Nothing)
                        End If
                    End If
                End If

            Next
            ' The first failed conversion ends the loop. The object is then returned with only the
            ' properties set before that point.
            Return obj
        Catch
            Return obj
        End Try
    End Function

    ''' <summary>
    ''' The return type is Object, so the caller must cast to List(Of ConfrontaSATDto) when BySat is
    ''' True and to List(Of ConfrontaNominaDto) otherwise. Both lists come from the same DataTable
    ''' query below.
    ''' </summary>
    Public Function ConfrontaInvertvsNominaList(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As Object
        If BySat Then
            Dim ListAc As List(Of ConfrontaSATDto) = ConvertTo(Of ConfrontaSATDto)(ConfrontaInvertvsNomina(Empresa, Anio, Mes, Concepts, BySat, Operation, Value))
            Return ListAc
        Else
            Dim ListAc As List(Of ConfrontaNominaDto) = ConvertTo(Of ConfrontaNominaDto)(ConfrontaInvertvsNomina(Empresa, Anio, Mes, Concepts, BySat, Operation, Value))
            Return ListAc
        End If

    End Function
    Public Function ConfrontaInvertvsNomina(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As DataTable
        Try
            ' The configuration is read again on every call, so a change to RestarMontosPerc or
            ' ClavesAT takes effect on the next comparison.
            Dim config As New CLS_NorberiaConfig_INFO()
            Dim confingdal As New CLS_NorberiaConfig_BAL()
            config = confingdal.GetConfig()
            ' This branch is the only one that converts Anio with CInt. A non-numeric year makes
            ' it throw, and the Catch block reports that as a ConfrontaInvertvsNomina error.
            If BySat AndAlso Not config.RestarMontosPerc Then
                Return m_EntityObjectDAL.aGRUP_SAT(Empresa, CInt(Anio), Mes, Concepts, Operation, Value)
            End If
            ' RestarMontosPerc picks the full comparison, whatever ClavesAT is. Without it,
            ' ConfrontaNomina runs with its flag set to ClavesAT, whatever BySat is.
            If config.RestarMontosPerc Then Return m_EntityObjectDAL.ConfrontaInvertvsNomina(Empresa, Anio, Mes, Concepts, BySat, Operation, Value)
            Return m_EntityObjectDAL.ConfrontaNomina(Empresa, Anio, Mes, Concepts, config.ClavesAT, Operation, Value)

        Catch ex As Exception
            Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' The DAL result is returned unchanged, and any exception object is rethrown as is.
    ''' </summary>
    Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, ByVal Tipo As String) As DataTable
        Try
            Return m_EntityObjectDAL.GetAcum(NumEmpleado, Empresa, Anio, Tipo)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The year is passed to the DAL as a string through CStr, so 2023 becomes "2023".
    ''' </summary>
    Public Function GetNumTrab(ByVal Empresa As String, ByVal Anio As Integer) As DataTable
        Try
            Return m_EntityObjectDAL.GetNumTrab(Empresa, CStr(Anio))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the DAL's GetYears method for the given company key.
    ''' </summary>
    Public Function GetYearImport(ByVal ClaveEmpresa As String) As DataTable
        Try
            Return m_EntityObjectDAL.GetYears(ClaveEmpresa)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


End Class
End Namespace
