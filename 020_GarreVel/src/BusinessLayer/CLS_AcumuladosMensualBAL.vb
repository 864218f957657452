' Builds eBook book definitions that share one field template, one over the dbTrabAcum_M tables
' and one over the dbNorberiaAcum_M tables. It also passes record, year, employee and comparison
' queries to a CLS_AcumuladosMensualDAL. GetTemplateFieldCollection turns comma-joined definitions
' into a single column of fields, and both structure builders call it. The DAL built in the
' constructor is the only object the data methods share. ConfrontaInvertvsNomina also reads a
' configuration object on each call, and its RestarMontosPerc flag, together with the caller's
' BySat, picks one of three DAL queries.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' Defines the main "Acumulados Mensual" book and its "_NORBERIA" twin. It also lists years,
    ''' employees and totals, and compares the external system's totals with payroll totals.
    ''' </summary>
    Public Class CLS_AcumuladosMensualBAL
#Region " CONSTANTS "

        ''' <summary>
        ''' GetBookStructure uses this text as is for Name and Description, while
        ''' GetBookStructureNORBERIA appends "_NORBERIA". CLS_Acum_M_Zalbeno_BAL declares the same
        ''' text but appends "_TMP", so the three book names stay distinct.
        ''' </summary>
        Public Const BookName As String = "Acumulados Mensual"
        Public Const SubSetName As String = "SubSet-Acumulados Mensual"

#End Region

#Region " ATTRIBUTES "

        ''' <summary>
        ''' Created in each constructor and never replaced. Every data method in the class calls
        ''' through this one instance.
        ''' </summary>
        Private m_EntityObjectDAL As CLS_AcumuladosMensualDAL

        ''' <summary>
        ''' Stays Nothing after the parameterless constructor; only the string constructor and the
        ''' ConnectionString setter fill it.
        ''' </summary>
        Private m_ConnectionString As String
#End Region

#Region " VERSIÓN DE TEMPLATES "
        ''' <summary>
        ''' Both GetBookStructure and GetBookStructureNORBERIA stamp this one value on their
        ''' templates.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.7.4"
#End Region

#Region " PROPERTIES "

        ''' <summary>
        ''' Setting this after construction only stores the string. The DAL built in the constructor
        ''' keeps whatever connection it was given then.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return Me.m_ConnectionString
            End Get
            Set(ByVal Value As String)
                Me.m_ConnectionString = Value
            End Set
        End Property

#End Region

#Region " CONSTRUCTORS "

        '
        ' Default constructor
        '
        Public Sub New()
            MyBase.New()
            ' No connection string is passed to the DAL here, so its connection is left to the
            ' DAL's own parameterless constructor.
            Me.m_EntityObjectDAL = New CLS_AcumuladosMensualDAL

        End Sub

        '
        ' Constructor with connection string
        '
        Public Sub New(ByVal con As String)
            MyBase.New()
            Me.m_ConnectionString = con

            ' The same string goes to both the field and the DAL, so they agree until
            ' ConnectionString is set again.
            Me.m_EntityObjectDAL = New CLS_AcumuladosMensualDAL(con)

        End Sub

#End Region

#Region " FUNCTIONS "

#Region " PUBLIC METHODS "


        ''' <summary>
        ''' Encargado de recuperar la lista de los campos relacionados al libro de Acumulados Mensual
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' 
        Public Function GetTemplateFieldCollection() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            'Definiendo la definición del Libro
            Dim TemplateDefinition As New List(Of String)
            'Definiendo el arreglo de los campos
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                        "CLAVE_TRABAJADOR", _
                                                        "Clave Trabajador", _
                                                        "Clave", _
                                                        "50", _
                                                        "0", "E"))
            ' Each entry holds six comma-separated parts read by position in the loop: name,
            ' description, type keyword, length ("0" for none), base field ("0" for none) and
            ' section letter. Here anio comes second and CLAVE_CONCEPTO third, the reverse of the
            ' "_TMP" book's order, so the two forms lay out differently.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                "anio", _
                                                "Año", _
                                                "Numero", _
                                                "0", _
                                                "0", "E"))

            ' Key and company fields here use length 50, where the "_TMP" book uses 100.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "CLAVE_CONCEPTO", _
                                                     "Clave Concepto", _
                                                     "Clave", _
                                                     "50", _
                                                     "0", "E"))
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "clave_empresa", _
                                                     "Empresa", _
                                                     "Texto", _
                                                     "50", _
                                                     "0", "E"))
            ' The twelve month fields are "Numero" with length "0". Each gets FieldType NUMERO and
            ' an empty Letter, and no Length.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "Enero", _
                                                     "Enero", _
                                                     "Numero", _
                                                     "0", _
                                                     "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                    "Febrero", _
                                                    "Febrero", _
                                                    "Numero", _
                                                    "0", _
                                                    "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "Marzo", _
                                                     "Marzo", _
                                                     "Numero", _
                                                     "0", _
                                                     "0", "E"))
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "Abril", _
                                                     "Abril", _
                                                     "Numero", _
                                                     "0", _
                                                     "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "Mayo", _
                                                     "Mayo", _
                                                     "Numero", _
                                                     "0", _
                                                     "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                    "Junio", _
                                                    "Junio", _
                                                    "Numero", _
                                                    "0", _
                                                    "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                    "Julio", _
                                                    "Julio", _
                                                    "Numero", _
                                                    "0", _
                                                    "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                    "Agosto", _
                                                    "Agosto", _
                                                    "Numero", _
                                                    "0", _
                                                    "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                 "Septiembre", _
                                                 "Septiembre", _
                                                 "Numero", _
                                                 "0", _
                                                 "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                "Octubre", _
                                                "Octubre", _
                                                "Numero", _
                                                "0", _
                                                "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                "Noviembre", _
                                                "Noviembre", _
                                                "Numero", _
                                                "0", _
                                                "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                               "Diciembre", _
                                               "Diciembre", _
                                               "Numero", _
                                               "0", _
                                               "0", "E"))


            ' Tipo and clave_sat are text fields with length "0", so neither gets a Length
            ' assignment.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                  "Tipo", _
                                                  "TIPO", _
                                                  "Texto", _
                                                  "0", _
                                                  "0", "E"))

            ' This is the last of 18 entries. With a start of 5 and a step of 20 the fields sit at
            ' 25, 45, and so on up to 365, with tab indexes 5 through 90.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                 "clave_sat", _
                                                 "Refencia SAT", _
                                                 "Texto", _
                                                 "0", _
                                                 "0", "E"))

            'Definiendo la colección de campos
            Dim CollectionFields As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim FieldName As String
            ' Despite its name, this local holds the running vertical offset copied into
            ' Field.Coord_Y. The horizontal position is fixed at 5 below.
            Dim Coord_X As Double = 5
            ' The row step is added before each field is placed, so the first field lands at 25,
            ' not at 5.
            Dim Coord_Y As Double = 20
            Dim TabIndex As Double = 0
            Dim Increase_TabIndex As Double = 5
            For Each FieldName In TemplateDefinition
                Dim Field As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                ' All entries above have six parts. One with fewer would make a Definitions(n)
                ' read throw IndexOutOfRangeException.
                Dim Definitions() As String = FieldName.Split(",")
                Coord_X += Coord_Y
                TabIndex += Increase_TabIndex
                ' Every field shares horizontal position 5 and width 112, forming a single column.
                Field.Coord_X = 5
                Field.Coord_Y = Coord_X
                Field.TabIndex = TabIndex
                Field.Hide = False
                Field.isMandatory = False
                Field.FieldName = Definitions(0)
                Field.Description = Definitions(1)
                ' A keyword outside these six cases leaves FieldType unassigned here. Only
                ' "Numero" also clears Letter.
                Select Case Definitions(2)
                    Case "Texto"
                        Field.FieldType = ("TEXTO")
                    Case "Clave"
                        Field.FieldType = ("CLAVE")
                    Case "Numero"
                        Field.FieldType = ("NUMERO")
                        Field.Letter = ("")
                    Case "Fecha"
                        Field.FieldType = ("FECHA")
                    Case "Archivo"
                        Field.FieldType = ("ARCHIVO")
                    Case "SINO"
                        Field.FieldType = ("SINO")
                End Select
                ' CLAVE_TRABAJADOR, CLAVE_CONCEPTO and clave_empresa get Length 50. Every other
                ' entry keeps the default. A non-numeric length would make CInt throw
                ' InvalidCastException.
                If Definitions(3) <> "0" Then Field.Length = CInt(Definitions(3))
                ' Every entry here gives "0", so BaseField is never assigned.
                If Definitions(4) <> "0" Then Field.BaseField = CInt(Definitions(4))
                Field.Width = 112
                Field.Read_Only = False
                Field.DefaultValue = ""
                ' All 18 entries use "E", so each gets section E and ActualizaChecka True. The "D"
                ' branch is not reached by this list.
                If Definitions(5) = "E" Then Field.SectionType = CChar("E")
                If Definitions(5) = "E" Then Field.ActualizaChecka = True
                If Definitions(5) = "D" Then Field.SectionType = CChar("D")
                If Definitions(5) = "D" Then Field.ActualizaChecka = True
                CollectionFields.Add(Field)
            Next

            ' Each call returns a fresh collection of fresh fields, so the main and "_NORBERIA"
            ' books never share field objects.
            Return CollectionFields

        End Function
        ''' <summary>
        ''' Encargado de obtener la estructura de la definción de datos que requiere el Libro de Acumulados Mensual
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' 
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            ' The Catch always throws, so the Return at the end is reached only with a built
            ' structure.
            Dim FN_Structure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                'Creando el Info del libro
                Dim Book_Data As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                With Book_Data
                    ' No suffix is added: this main book is named plainly "Acumulados Mensual".
                    .Description = BookName
                    .HeaderTableName = "dbTrabAcum_M"
                    .DetailTableName = "dbTrabAcum_M_det"
                    .Name = BookName
                    .IsForModule = True
                    .ModuleName = AssemblyName
                End With
                'Creando la Template del Book
                Dim Book_Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
                With Book_Template
                    .Description = BookName
                    ' The same field list also feeds GetBookStructureNORBERIA, so fields added
                    ' here appear in both books.
                    .Fields = GetTemplateFieldCollection()
                    .Version = TemplateVersion
                End With

                'Creando la estructura del Book
                FN_Structure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, Book_Data, "Book para el registro de Acumulados Mensual", Book_Template)

            Catch ex As Exception
                Dim ErrMsg As String
                ErrMsg = String.Format("CLS_AcumuladosMensualBAL.GetBookStructure: {0}", ex.Message)
                ' The caught exception is kept as InnerException under the
                ' "CLS_AcumuladosMensualBAL.GetBookStructure:" prefix.
                Throw New Exception(ErrMsg, ex)
            End Try
            Return FN_Structure
        End Function
        ''' <summary>
        ''' This builds the same template as GetBookStructure, with the same fields and
        ''' TemplateVersion, but under an "_NORBERIA" name and over the dbNorberiaAcum_M tables. A
        ''' change to GetTemplateFieldCollection reaches both books.
        ''' </summary>
        Public Function GetBookStructureNORBERIA(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim FN_Structure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                'Creando el Info del libro
                Dim Book_Data As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                With Book_Data
                    ' With BookName "Acumulados Mensual" this yields "Acumulados
                    ' Mensual_NORBERIA". Name and the template Description get the same text.
                    .Description = String.Format("{0}_NORBERIA", BookName)
                    .HeaderTableName = "dbNorberiaAcum_M"
                    .DetailTableName = "dbNorberiaAcum_M_det"
                    .Name = String.Format("{0}_NORBERIA", BookName)
                    .IsForModule = True
                    .ModuleName = AssemblyName
                End With
                'Creando la Template del Book
                Dim Book_Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
                With Book_Template
                    .Description = (String.Format("{0}_NORBERIA", BookName))
                    .Fields = GetTemplateFieldCollection()
                    .Version = TemplateVersion
                End With

                'Creando la estructura del Book
                FN_Structure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, Book_Data, "Book para el registro de Acumulados Mensual", Book_Template)

            Catch ex As Exception
                Dim ErrMsg As String
                ErrMsg = String.Format("CLS_AcumuladosMensualBAL.GetBookStructure: {0}", ex.Message)
                ' This wrapping also keeps the caught exception as InnerException, with the same
                ' message prefix used by GetBookStructure.
                Throw New Exception(ErrMsg, ex)
            End Try
            Return FN_Structure
        End Function

        ''' <summary>
        ''' Obtiene un objeto CLS_AcumuladosMensualInfo
        ''' </summary>
        ''' <param name="Id">Id del</param>
        ''' <returns>Un objeto CLS_AcumuladosMensualInfo</returns>
        ''' <remarks>
        ''' Fecha de Creación:     01/Junio/2010
        ''' </remarks>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_AcumuladosMensualInfo

            Try

                Dim ObjectDAL As CLS_AcumuladosMensualDAL = Me.m_EntityObjectDAL

                ' Id goes to the DAL unchanged. What an unknown Id returns is decided there.
                Return ObjectDAL.GetEntityObject(Id)

            Catch ex As Exception
                Dim ErrMsg As String

                ErrMsg = String.Format("CLS_AcumuladosMensualBAL.GetEntityObject: {0}", ex.Message)

                Console.WriteLine(ErrMsg)

                ' The caught exception is not attached; only its prefixed message, already printed
                ' to standard output, reaches the caller.
                Throw New Exception(ErrMsg)
            End Try
        End Function


        ''' <summary>
        ''' Salva los datos de un objeto CLS_AcumuladosMensualInfo en la fuente de datos
        ''' </summary>
        ''' <param name="EntityObject">CLS_AcumuladosMensualInfo que se guardará en la base de datos</param>
        ''' <returns>Id del registro que se insertó o actualizó</returns>
        ''' <remarks>
        ''' Fecha de Creación:     17/Enero/2014
        ''' </remarks>
        Public Function Save(ByVal EntityObject As CLS_AcumuladosMensualInfo) As Integer
            Dim RecordId As Integer = 0
            Try
                If Not EntityObject Is Nothing Then

                    With EntityObject
                        ' Id 0 means a new record and goes to Insert, whose return becomes the
                        ' result. Any other Id, negative included, is sent to Update.
                        If EntityObject.Id = 0 Then

                            'Debe mandar recuperar el Id resultante
                            RecordId = Me.m_EntityObjectDAL.Insert(EntityObject)

                        Else

                            ' Update's return is ignored; the result is the Id the object already
                            ' had.
                            Me.m_EntityObjectDAL.Update(EntityObject)

                            'Asignamos el Id resultante
                            RecordId = .Id

                        End If
                    End With

                    Return RecordId
                Else
                    ' The null case ends in the Catch below like any other error, so the caller
                    ' sees this text after the "CLS_AcumuladosMensualBAL.Save:" prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception

                Dim ErrMsg As String

                ErrMsg = String.Format("CLS_AcumuladosMensualBAL.Save: {0}", ex.Message)

                Console.WriteLine(ErrMsg)

                Throw New Exception(ErrMsg)
            End Try
        End Function

        Public Function GetAniosProcesos(ByVal Business As String) As DataTable
            Try
                ' Business is passed unchanged. On failure only the message survives, prefixed
                ' "GetAniosProcesos:" with no space and no inner exception.
                Return m_EntityObjectDAL.GetAniosProcesos(Business)
            Catch ex As Exception
                Dim ex2 As New Exception(String.Format("GetAniosProcesos:{0}", ex.Message))
                Throw ex2
            End Try
        End Function

        ''' <summary>
        ''' Anio arrives as a string. Only the aGRUP_SAT path converts it with CInt, so a
        ''' non-numeric year fails only there, while the other two paths pass the text on. Concepts,
        ''' Operation and Value are forwarded unchanged to whichever DAL method runs; the last two
        ''' default to empty strings.
        ''' </summary>
        Public Function ConfrontaInvertvsNomina(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As DataTable
            Try
                Dim NORBERIA_CONFIG As New CLS_NorberiaConfig_INFO
                Dim BALConfig As New CLS_NorberiaConfig_BAL

                ' The configuration is requested on every call through a new
                ' CLS_NorberiaConfig_BAL, so its flags are read again for each comparison.
                NORBERIA_CONFIG = BALConfig.GetConfig


                ' As a worked case: BySat True with RestarMontosPerc False runs aGRUP_SAT. BySat
                ' True or False with RestarMontosPerc True runs the DAL's ConfrontaInvertvsNomina.
                ' BySat False with RestarMontosPerc False runs ConfrontaNomina.
                If BySat And Not NORBERIA_CONFIG.RestarMontosPerc Then
                    Return m_EntityObjectDAL.aGRUP_SAT(Empresa, CInt(Anio), Mes, Concepts, Operation, Value)

                Else

                    ' With RestarMontosPerc, whatever ClavesAT is, the caller's BySat flag is
                    ' passed through as given.
                    If NORBERIA_CONFIG.RestarMontosPerc Then Return m_EntityObjectDAL.ConfrontaInvertvsNomina(Empresa, Anio, Mes, Concepts, BySat, Operation, Value)

                    ' Without it, BySat is False here, because BySat with RestarMontosPerc False is
                    ' handled above. ClavesAT alone then says whether the rows come back grouped
                    ' by SAT key (Clave SAT shown through the Excel function "BuscaV") or ungrouped.
                    Return m_EntityObjectDAL.ConfrontaNomina(Empresa, Anio, Mes, Concepts, NORBERIA_CONFIG.ClavesAT, Operation, Value)


                End If

            Catch ex As Exception
                ' Any failure, from GetConfig, the CInt conversion or the DAL, is rethrown with
                ' the "ConfrontaInvertvsNomina:" prefix and no inner exception.
                Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))

            End Try
        End Function

        Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, ByVal Tipo As String) As DataTable
            Try
                ' All four filters go straight to the DAL. A failure is rethrown as the same
                ' exception object, with no message prefix, unlike GetAniosProcesos.
                Return m_EntityObjectDAL.GetAcum(NumEmpleado, Empresa, Anio, Tipo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetNumTrab(ByVal Empresa As String, ByVal Anio As Integer) As DataTable
            Try
                ' Company and year go to the DAL unchanged, and errors are rethrown as the same
                ' object without a prefix.
                Return m_EntityObjectDAL.GetNumTrab(Empresa, Anio)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Regresa la lista de años disponibles por empresa
        ''' </summary>
        ''' <param name="ClaveEmpresa">Clave empresa</param>
        ''' <returns>Datatable con la lista de años disponibles en base al filtro</returns>
        ''' <remarks></remarks>
        Public Function GetYearImport(ByVal ClaveEmpresa As String) As DataTable
            Try
                ' The company key is the only filter passed to the DAL's GetYears, and errors are
                ' rethrown as the same object without a prefix.
                Return Me.m_EntityObjectDAL.GetYears(ClaveEmpresa)
            Catch ex As Exception

                Throw ex
            End Try
        End Function
#End Region

#End Region

    End Class

End Namespace
