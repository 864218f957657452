' Defines a temporary "_TMP" book for the eBook framework, with one numeric column per month, and
' passes single records of it to a data-layer object. GetTemplateFieldCollection turns a list of
' comma-joined field definitions into template fields laid out in a single column.
' GetBookStructure wraps that collection with book info naming the dbTrabAcum_M_TMP header and
' detail tables. GetEntityObject and Save hand their work straight to the CLS_Acum_M_Zalbeno_DAL
' built in the constructor; that object and the connection string are the only state the methods
' share. GetBookStructure, GetEntityObject and Save rethrow any failure as a new Exception whose
' message begins with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' Each instance keeps one DAL object for its whole life, so every record read or saved through
    ''' it uses the connection chosen when the instance was built.
    ''' </summary>
    Public Class CLS_Acum_M_Zalbeno_BAL
#Region " CONSTANTS "

        ''' <summary>
        ''' GetBookStructure appends "_TMP" to this value for the book's Name and Description and
        ''' the template's Description, so the book it builds is "Acumulados Mensual_TMP".
        ''' </summary>
        Public Const BookName As String = "Acumulados Mensual"
        Public Const SubSetName As String = "SubSet-Acumulados Mensual"

#End Region

#Region " ATTRIBUTES "

        ''' <summary>
        ''' Created in each constructor and never replaced afterwards; GetEntityObject and Save both
        ''' call through it.
        ''' </summary>
        Private m_EntityObjectDAL As CLS_Acum_M_Zalbeno_DAL

        ''' <summary>
        ''' Stays Nothing after the parameterless constructor; only the string constructor and the
        ''' ConnectionString setter fill it.
        ''' </summary>
        Private m_ConnectionString As String
#End Region

#Region " VERSIÓN DE TEMPLATES "
        Public Const TemplateVersion As String = "1.0.0.8"
#End Region

#Region " PROPERTIES "

        ''' <summary>
        ''' The setter only stores the string. The DAL object was already built in the constructor,
        ''' so setting this later does not change the connection the DAL uses.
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
            ' No connection string is handed to the DAL here, so which connection it opens is left
            ' to its own parameterless constructor.
            Me.m_EntityObjectDAL = New CLS_Acum_M_Zalbeno_DAL

        End Sub

        '
        ' Constructor with connection string
        '
        Public Sub New(ByVal con As String)
            MyBase.New()
            Me.m_ConnectionString = con

            ' The same string goes to the field and to the DAL, so both agree until
            ' ConnectionString is set again.
            Me.m_EntityObjectDAL = New CLS_Acum_M_Zalbeno_DAL(con)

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
                                                        "100", _
                                                        "0", "E"))
            ' Each entry in this list, including the one above, holds six comma-separated parts
            ' that the loop below reads by position: field name, description, type keyword, length
            ' ("0" for none), base field ("0" for none) and section letter. No part may contain a
            ' comma, because the loop splits on commas.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                       "CLAVE_CONCEPTO", _
                                                       "Clave Concepto", _
                                                       "Clave", _
                                                       "100", _
                                                       "0", "E"))
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                     "ANIO", _
                                                     "ANIO", _
                                                     "Numero", _
                                                     "0", _
                                                     "0", "E"))
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                      "clave_empresa", _
                                                      "Clave_empresa", _
                                                      "Texto", _
                                                      "100", _
                                                      "0", "E"))
            ' The twelve month columns Enero to Diciembre are all "Numero" with length "0", so
            ' each gets FieldType NUMERO and an empty Letter, and no Length is assigned.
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

            ' DESCRIPCION is the only entry given length 250. Every other text or key field here
            ' uses 100 or "0".
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                 "DESCRIPCION", _
                                                 "DESCRIPCION", _
                                                 "Texto", _
                                                 "250", _
                                                 "0", "E"))

            ' TIPO has length "0", so unlike the other text fields it gets no Length assignment in
            ' the loop.
            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                 "TIPO", _
                                                 "TIPO", _
                                                 "Texto", _
                                                 "0", _
                                                 "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                 "RFC_EMPRESA", _
                                                 "RFC_EMPRESA", _
                                                 "Texto", _
                                                 "100", _
                                                 "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                 "RFC_TRABAJADOR", _
                                                 "RFC_TRABAJADOR", _
                                                 "Texto", _
                                                 "100", _
                                                 "0", "E"))

            TemplateDefinition.Add(String.Format("{0},{1},{2},{3},{4},{5}", _
                                                  "REFERENCIA_SAT", _
                                                  "REFERENCIA_SAT", _
                                                  "Texto", _
                                                  "100", _
                                                  "0", "E"))

            'Definiendo la colección de campos
            Dim CollectionFields As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' Each element of TemplateDefinition passes through this variable in turn, so it holds
            ' one whole comma-joined definition string, not just the field name.
            Dim FieldName As String
            ' Despite its name, this local holds the running vertical offset that ends up in
            ' Field.Coord_Y. Field.Coord_X is fixed at 5 below.
            Dim Coord_X As Double = 5
            ' The row step. It is added to the running offset before each field is placed, so even
            ' the first field sits one step below the starting value of 5.
            Dim Coord_Y As Double = 20
            Dim TabIndex As Double = 0
            ' Tab order grows by 5 per field, from the same zero start, so it follows list order
            ' one to one.
            Dim Increase_TabIndex As Double = 5
            ' Fields are created in the order the definitions were added above, so that order
            ' decides both top-to-bottom position and tab order. Moving an Add moves the field on
            ' the form.
            For Each FieldName In TemplateDefinition
                Dim Field As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
                ' Every entry above has exactly six parts. An entry with fewer would make one of
                ' the Definitions(n) reads below throw IndexOutOfRangeException.
                Dim Definitions() As String = FieldName.Split(",")
                ' The first field lands at 25 with tab index 5, the second at 45 with 10, and the
                ' third at 65 with 15. The 21 entries here end at 425 and tab index 105.
                Coord_X += Coord_Y
                TabIndex += Increase_TabIndex
                ' Every field gets horizontal position 5 and width 112, which puts all fields in
                ' one column.
                Field.Coord_X = 5
                Field.Coord_Y = Coord_X
                Field.TabIndex = TabIndex
                Field.Hide = False
                Field.isMandatory = False
                Field.FieldName = Definitions(0)
                Field.Description = Definitions(1)
                ' A type keyword outside these six cases matches no branch and leaves FieldType
                ' unassigned here. Only the "Numero" case clears Letter.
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
                ' "0" means no length. Any other value goes through CInt, so "100" becomes Length
                ' 100, and a non-numeric value would throw InvalidCastException out of this
                ' method.
                If Definitions(3) <> "0" Then Field.Length = CInt(Definitions(3))
                ' Every entry in this list gives "0" here, so BaseField is never assigned for this
                ' book.
                If Definitions(4) <> "0" Then Field.BaseField = CInt(Definitions(4))
                Field.Width = 112
                Field.Read_Only = False
                Field.DefaultValue = ""
                ' All 21 entries use "E", so each field gets section E and ActualizaChecka True.
                ' The "D" lines are not reached by this list, and any other letter would leave
                ' both properties unassigned.
                If Definitions(5) = "E" Then Field.SectionType = CChar("E")
                If Definitions(5) = "E" Then Field.ActualizaChecka = True
                If Definitions(5) = "D" Then Field.SectionType = CChar("D")
                If Definitions(5) = "D" Then Field.ActualizaChecka = True
                CollectionFields.Add(Field)
            Next

            ' A new collection of new field objects is built on every call, so separate callers
            ' never share field instances.
            Return CollectionFields

        End Function
        ''' <summary>
        ''' Encargado de obtener la estructura de la definción de datos que requiere el Libro de Acumulados Mensual
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' 
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            ' The Catch always throws, so the Return at the end runs only after the structure was
            ' built.
            Dim FN_Structure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                'Creando el Info del libro
                Dim Book_Data As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                With Book_Data
                    ' With BookName "Acumulados Mensual" this gives "Acumulados Mensual_TMP", the
                    ' same text used for Name and for the template Description.
                    .Description = String.Format("{0}_TMP", BookName)

                    ' These are the "_TMP" counterparts of the dbTrabAcum_M and dbTrabAcum_M_det
                    ' tables that CLS_AcumuladosMensualBAL.GetBookStructure names.
                    .HeaderTableName = "dbTrabAcum_M_TMP"
                    .DetailTableName = "dbTrabAcum_M_det_TMP"

                    .Name = String.Format("{0}_TMP", BookName)

                    .IsForModule = True
                    ' The caller's AssemblyName is stored here as ModuleName and passed again as
                    ' the first argument of the CLS_BookStructure constructor.
                    .ModuleName = AssemblyName
                End With
                'Creando la Template del Book
                Dim Book_Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
                With Book_Template
                    .Description = String.Format("{0}_TMP", BookName)
                    ' The field list is rebuilt on each call, so a change to
                    ' GetTemplateFieldCollection shows up in the next structure built.
                    .Fields = GetTemplateFieldCollection()
                    .Version = TemplateVersion
                End With

                'Creando la estructura del Book
                FN_Structure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, Book_Data, "Book para el registro de Acumulados Mensual", Book_Template)

            Catch ex As Exception
                Dim ErrMsg As String
                ErrMsg = String.Format("CLS_Acum_M_Zalbeno_BAL.GetBookStructure: {0}", ex.Message)
                ' The caught exception is kept as InnerException and its message is prefixed. For
                ' example, a failure reading "X" reaches the caller as
                ' "CLS_Acum_M_Zalbeno_BAL.GetBookStructure: X".
                Throw New Exception(ErrMsg, ex)
            End Try
            Return FN_Structure
        End Function


        ''' <summary>
        ''' Obtiene un objeto CLS_Acum_M_ZalbenoInfo
        ''' </summary>
        ''' <param name="Id">Id del</param>
        ''' <returns>Un objeto CLS_Acum_M_ZalbenoInfo</returns>
        ''' <remarks>
        ''' Fecha de Creación:     01/Junio/2010
        ''' </remarks>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_Acum_M_Zalbeno_INFO

            Try

                ' Id is passed unchanged. What comes back for an Id with no record is decided by
                ' the DAL.
                Return Me.m_EntityObjectDAL.GetEntityObject(Id)

            Catch ex As Exception
                Dim ErrMsg As String

                ErrMsg = String.Format("CLS_Acum_M_Zalbeno_BAL.GetEntityObject: {0}", ex.Message)

                ' The prefixed message is written to standard output before the new exception is
                ' thrown.
                Console.WriteLine(ErrMsg)

                ' Only the message is carried on. Unlike GetBookStructure, the caught exception is
                ' not attached as InnerException.
                Throw New Exception(ErrMsg)
            End Try
        End Function


        ''' <summary>
        ''' Salva los datos de un objeto CLS_Acum_M_ZalbenoInfo en la fuente de datos
        ''' </summary>
        ''' <param name="EntityObject">CLS_Acum_M_ZalbenoInfo que se guardará en la base de datos</param>
        ''' <returns>Id del registro que se insertó o actualizó</returns>
        ''' <remarks>
        ''' Fecha de Creación:     01/Junio/2010
        ''' </remarks>
        Public Function Save(ByVal EntityObject As CLS_Acum_M_Zalbeno_INFO) As Integer
            Dim RecordId As Integer = 0
            Try
                If Not EntityObject Is Nothing Then

                    With EntityObject
                        ' An Id of 0 marks a new record: it goes to Insert, and Insert's return
                        ' value becomes the result. Any other Id, negative ones included, is
                        ' treated as an existing record and sent to Update.
                        If EntityObject.Id = 0 Then

                            'Debe mandar recuperar el Id resultante
                            RecordId = Me.m_EntityObjectDAL.Insert(EntityObject)

                        Else

                            ' Update's result is not used. The Id returned is the one the object
                            ' already carried, so an object with Id 42 returns 42.
                            Me.m_EntityObjectDAL.Update(EntityObject)

                            'Asignamos el Id resultante
                            RecordId = .Id

                        End If
                    End With

                    Return RecordId
                Else
                    ' This is thrown inside the Try, so the caller receives it rewrapped as
                    ' "CLS_Acum_M_Zalbeno_BAL.Save: No recibí...".
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception

                Dim ErrMsg As String

                ErrMsg = String.Format("CLS_Acum_M_Zalbeno_BAL.Save: {0}", ex.Message)

                ' Both the null-argument case and any DAL failure reach this line, so every Save
                ' error is printed and then thrown with the "CLS_Acum_M_Zalbeno_BAL.Save:" prefix.
                Console.WriteLine(ErrMsg)

                Throw New Exception(ErrMsg)
            End Try
        End Function


#End Region

#End Region

    End Class
End Namespace
