' Builds the definition of the worker book and fronts a data-access object that reads and saves
' worker records. GetBookStructure names the header and detail tables, attaches the field template
' from GetTemplateFieldCollection and stamps it with TemplateVersion. Save, GetTrabDataBasic and
' the worker listings delegate to the DAL held in m_EntityObjectDAL, which a constructor builds
' with or without a connection string. GetEntityObject and CreaFoto build their own DAL without
' one. GetHelp_TRab finds or creates the help entry tied to the book, so it only acts once the
' book is registered under BookName.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer
Namespace BusinessLayer
    Public Class CLS_ABCTrabajadoresBAL
        ''' <summary>
        ''' Used as the book's name and description, and, with the AYUDA- prefix, as the key that
        ''' GetHelp_TRab searches for. Changing it makes both GetBook and the help lookup search
        ''' under the new text.
        ''' </summary>
        Public Const BookName As String = "ABC de Trabajadores"
        Public Const SubSetName As String = "SubSet-ABC de Trabajadores"
        Private m_EntityObjectDAL As CLS_ABCTrabajadoresDAL
        Private m_ConnectionString As String
        ''' <summary>
        ''' Copied into the template's Version by GetBookStructure.
        ''' </summary>
        Public Const  TemplateVersion As String = "4.4.7.5"
        ''' <summary>
        ''' Only stores the string. Setting it after construction does not reach the DAL, which got
        ''' its connection string, if any, in the constructor.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves ConnectionString as Nothing and builds the DAL without a connection string.
        ''' </summary>
        Public Sub New()
            m_EntityObjectDAL = New CLS_ABCTrabajadoresDAL
        End Sub

        Public Sub New(ByVal Con As String)
            MyBase.New()
            m_ConnectionString = Con
            ' This class and its DAL keep the same connection string.
            m_EntityObjectDAL = New CLS_ABCTrabajadoresDAL(Con)
        End Sub

        '# METODOS PARA EL BOOK

        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            ' Each entry is one comma-separated row: field name, description, type word, length,
            ' base field and section letter. The row is read back by position after Split, so a
            ' description containing a comma would shift every later column.
            Dim TempSTR As New List(Of String)
            TempSTR.Add($"{"cve107"},{"Clave Trabajador"},{"Clave"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"fha90"},{"Fecha Ingreso"},{"Fecha"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"txt91"},{"Apellido Paterno"},{"Texto"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"txt92"},{"Apellido Materno"},{"Texto"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"txt93"},{"Nombre"},{"Texto"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"cve340"},{"Empresa"},{"Clave"},{"8"},{"0"},{"E"}")
            TempSTR.Add($"{"cve111"},{"Sucursal"},{"Clave"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"cve110"},{"Puesto"},{"Clave"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"cve109"},{"Departamento"},{"Clave"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"num65"},{"SueldoDiario"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num66"},{"Sueldo Variable"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num67"},{"Sueldo Integrado"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num74"},{"Imss e Infonavit"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num75"},{"Datos de Nomina"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num76"},{"DatosdeRH"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num77"},{"DatosExtras"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num78"},{"Registro de Notas"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num79"},{"Reloj"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num80"},{"Contratacion"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"txt162"},{"Archivo de Foto"},{"Texto"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"txt462"},{"Descripcion Dep"},{"Texto"},{"100"},{"0"},{"E"}")
            TempSTR.Add($"{"txt463"},{"Descripcion Puesto"},{"Texto"},{"100"},{"0"},{"E"}")
            TempSTR.Add($"{"txt464"},{"Descripcion Sucursal"},{"Texto"},{"100"},{"0"},{"E"}")
            TempSTR.Add($"{"cve329"},{"Tipo Trabajador"},{"Clave"},{"8"},{"0"},{"E"}")
            TempSTR.Add($"{"num273"},{"Integrado Infonavit"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"txt545"},{"Descripcion"},{"Texto"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"txt564"},{"Descripcion Empresa"},{"Texto"},{"100"},{"0"},{"E"}")
            TempSTR.Add($"{"num316"},{"Factor"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"cve330"},{"Tipo"},{"Clave"},{"8"},{"0"},{"E"}")
            TempSTR.Add($"{"cve342"},{"Clave Centro Costos"},{"Clave"},{"8"},{"0"},{"E"}")
            TempSTR.Add($"{"txt568"},{"Descripcion Centros"},{"Texto"},{"50"},{"0"},{"E"}")
            TempSTR.Add($"{"cve343"},{"Activo"},{"Clave"},{"8"},{"0"},{"E"}")
            TempSTR.Add($"{"fha569"},{"Fecha Alta"},{"Fecha"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num336"},{"Numero de Oficio"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"fha572"},{"Fecha Inicio Pension"},{"Fecha"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num337"},{"Valor"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"fha573"},{"Fha Otorga Pension"},{"Fecha"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num338"},{"TipoPension"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"num339"},{"Tratamiento Pension"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"fha578"},{"FechaBaja"},{"Fecha"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"ANTIGUEDAD"},{"ANTIGUEDAD"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"sueldo_mensual"},{"Sueldo Mensual"},{"Numero"},{"0"},{"0"},{"E"}")
            TempSTR.Add($"{"REQUISICION"},{"REQUISICION"},{"Texto"},{"2"},{"0"},{"E"}")
            TempSTR.Add($"{"cve232"},{"Periodo"},{"Clave"},{"8"},{"0"},{"D"}")
            TempSTR.Add($"{"fha251"},{"Fecha"},{"Fecha"},{"0"},{"0"},{"D"}")
            TempSTR.Add($"{"txt252"},{"Observaciones"},{"Texto"},{"250"},{"0"},{"D"}")
            TempSTR.Add($"{"num123"},{"Percepciones"},{"Numero"},{"0"},{"0"},{"D"}")
            TempSTR.Add($"{"num124"},{"Datos Base"},{"Numero"},{"0"},{"0"},{"D"}")
            Dim FCol As CLS_Template_Field_Collection = New CLS_Template_Field_Collection
            ' ICoord_X is the running value written to Coord_Y: it starts at 5 and grows by 20
            ' before each field is placed, while the tab index grows by 5. The first field lands
            ' at Y 25 with tab 5, the second at Y 45 with tab 10, and the 48th and last at Y 965
            ' with tab 240.
            Dim ICoord_X As Double = 5
            Dim ICoord_Y As Double = 20
            Dim ITabIndex As Double = 0
            Dim ITabInd As Double = 5
            For Each RFld In TempSTR
                Dim FieldTmp As CLS_Template_Fields = New CLS_Template_Fields
                Dim TempLetras() As String = RFld.Split(",")
                ICoord_X = ICoord_X + ICoord_Y
                ITabIndex = ITabIndex + ITabInd
                ' X stays at 5 for every field, so all fields share one column.
                FieldTmp.Coord_X = 5
                FieldTmp.Coord_Y = ICoord_X
                FieldTmp.TabIndex = ITabIndex
                FieldTmp.Hide = False
                FieldTmp.isMandatory = False
                FieldTmp.FieldName = TempLetras(0)
                FieldTmp.Description = TempLetras(1)
                ' A type word outside these cases leaves FieldType unassigned. Only NUMERO fields
                ' get their Letter cleared.
                Select Case TempLetras(2)
                    Case "Texto"
                        FieldTmp.FieldType = "TEXTO"
                    Case "Clave"
                        FieldTmp.FieldType = "CLAVE"
                    Case "Numero"
                        FieldTmp.FieldType = "NUMERO"
                        FieldTmp.Letter = ""
                    Case "Fecha"
                        FieldTmp.FieldType = "FECHA"
                    Case "Archivo"
                        FieldTmp.FieldType = "ARCHIVO"
                    Case "SINO"
                        FieldTmp.FieldType = "SINO"
                End Select
                ' A length of "0" leaves Length untouched, so date and number entries carry no
                ' length.
                If TempLetras(3) = "0" Then
                Else
                    FieldTmp.Length = CInt(TempLetras(3))
                End If
                ' Every listed entry passes "0" here, so this list never assigns BaseField.
                If TempLetras(4) = "0" Then

                Else
                    FieldTmp.BaseField = CInt(TempLetras(4))
                End If
                ' Width, read-only flag, default value, visibility and mandatory flag are the same
                ' for every field.
                FieldTmp.Width = 112
                FieldTmp.Read_Only = False
                FieldTmp.DefaultValue = ""
                ' Both section letters set ActualizaChecka, and the letter itself is copied to
                ' SectionType. Any other letter would leave both unassigned.
                Select Case TempLetras(5)
                    Case "E"
                        FieldTmp.SectionType = "E"
                        FieldTmp.ActualizaChecka = True
                    Case "D"
                        FieldTmp.SectionType = "D"
                        FieldTmp.ActualizaChecka = True
                End Select
                FCol.Add(FieldTmp)
            Next
            Return FCol
        End Function

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            ' Any failure below is rethrown with the method name prepended and the original kept
            ' as inner exception, so the Return only runs after a successful build.
            Dim BookStructure As CLS_BookStructure = Nothing
            Try

                '- Estructura del BOOK.
                Dim BookInfoTemp As New CLS_BookInfo
                With BookInfoTemp
                    .Description = BookName
                    .HeaderTableName = "dbENC77"
                    .DetailTableName = "dbDET77"
                    .Name = BookName
                    .IsForModule = True
                    ' Ties the book to the calling module through the assembly name passed in.
                    .ModuleName = AssemblyName
                End With

                '- Estructura de los parámetros requeridos por el Wizard.
                Dim TemplateTemp As CLS_Template = New CLS_Template()
                With TemplateTemp
                    .Description = BookName
                    .Fields = GetTemplateFieldCollection()
                    .Version = CLS_ABCTrabajadoresBAL.TemplateVersion
                End With

                BookStructure = New CLS_BookStructure(AssemblyName, BookInfoTemp, "Book para el registro de ABCTrabajadores", TemplateTemp)
            Catch ex As Exception
                Dim ErrMsg As String = String.Format("CLS_ABCTrabajadoresBAL.GetBookStructure: {0}", ex.Message)
                Throw New Exception(ErrMsg, ex)
            End Try
            Return BookStructure
        End Function
        '# METODOS PARA EL BOOK

        Public Overloads Function GetEntityObject(ByVal Id As Integer) As CLS_ABCTrabajadoresInfo
            Try
                ' Uses a fresh DAL built without a connection string rather than
                ' m_EntityObjectDAL.
                Dim DAL As New CLS_ABCTrabajadoresDAL
                Return DAL.GetEntityObject(Id)
            Catch ex As Exception
                ' The new exception carries the prefixed message but not the original exception.
                Dim ErrMsg As String = String.Format("CLS_ABCTrabajadoresBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
        End Function

        ''' <summary>
        ''' An Id of 0 means a new record, and Insert's return becomes the result. Any other Id is
        ''' updated in place and returned unchanged, so Id 37 is updated and 37 comes back.
        ''' </summary>
        Public Function Save(ByVal EntityObject As CLS_ABCTrabajadoresInfo) As Integer
            Dim RetId As Integer = 0
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        If EntityObject.Id = 0 Then
                            RetId = m_EntityObjectDAL.Insert(EntityObject)
                        Else
                            m_EntityObjectDAL.Update(EntityObject)
                            RetId = .Id
                        End If
                    End With
                    Return RetId
                Else
                    ' A Nothing argument is reported by this throw, which the Catch below rewraps
                    ' with the method prefix just like a DAL error.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format("CLS_ABCTrabajadoresBAL.Save: {0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns True whenever DAO.CreaFoto returns without throwing. An exception from it
        ''' propagates unwrapped.
        ''' </summary>
        Public Function CreaFoto() As Boolean
            Dim DAO As New CLS_ABCTrabajadoresDAL
            DAO.CreaFoto()
            Return True
        End Function

        Public Function GetTrabDataBasic(NumEmployee As String) As DataTable
            Try
                Return m_EntityObjectDAL.GetTrabDataBasic(NumEmployee)
            Catch ex As Exception
                ' Only the message survives; the original exception is not attached.
                Throw New Exception($"GetTrabDataBasic:{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Returns the Id of this book's help entry and creates the entry on first use. If the book
        ''' is not found or its Id is 0 or less, the function falls through and returns 0, the
        ''' Integer default.
        ''' </summary>
        Public Function GetHelp_TRab() As Integer
            Try
                Dim BookBusiness As CLS_Book = New CLS_Book()
                'Obtengo los campos del Book
                Dim BookInfoTemp As CLS_BookInfo = BookBusiness.GetBook(BookName)
                If Not BookInfoTemp Is Nothing AndAlso BookInfoTemp.Id > 0 Then
                    Dim TabEst As CLS_TabEstInfo = New CLS_TabEstInfo
                    Dim BAL As CLS_HELP = New CLS_HELP
                    ' The lookup key, such as "AYUDA-ABC de Trabajadores", is also the description
                    ' saved on a newly created entry, so later calls find that entry instead of
                    ' creating another.
                    TabEst.Description = $"AYUDA-{CLS_ABCTrabajadoresBAL.BookName}"
                    Dim help2 = BAL.FindBy(TabEst)
                    If help2 IsNot Nothing AndAlso help2.Count > 0 Then
                        ' With several matches, the first one FindBy returns wins.
                        Return help2(0).Id
                    Else
                        TabEst.Field1 = "cve107"
                        TabEst.Header1 = "cve107"
                        TabEst.Field2 = "txt93"
                        TabEst.Header2 = "txt93"
                        TabEst.TableName = BookInfoTemp.HeaderTableName
                        ' Combines a fixed prefix with the book Id, so book Id 12 gives "AF4-12".
                        TabEst.Code = "AF4-" & BookInfoTemp.Id.ToString()
                        TabEst.Status = CLS_TabEstInfo.eStatus.Activo
                        ' Returns whatever CLS_HELP.Save gives for the new entry.
                        Return BAL.Save(TabEst)
                    End If

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Declared without a return type, so the DAL's result comes back as Object. Errors are
        ''' rethrown carrying only the message.
        ''' </summary>
        Public Function GetTrabjadoresByBusinesAndUser(Business As String, Login As String)
            Try
                Return m_EntityObjectDAL.GetTrabjadoresByBusinesAndUser(Business, Login)
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Same as the method above, but filtered by business alone.
        ''' </summary>
        Public Function GetTrabjadoresByBusines(Business As String)
            Try
                Return m_EntityObjectDAL.GetTrabjadoresByBusines(Business)
            Catch ex As Exception
                Throw New Exception($"{ex.Message}")
            End Try
        End Function
    End Class
End Namespace
