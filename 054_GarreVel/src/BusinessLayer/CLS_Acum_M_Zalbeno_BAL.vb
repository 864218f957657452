' Describes and stores a temporary monthly-accumulation book for the eBook framework.
' GetTemplateFieldCollection turns a fixed list of comma-joined rows into positioned template
' fields. GetBookStructure wraps those fields, with their own template version, in book info that
' points at the _TMP header and detail tables. GetEntityObject and Save pass straight through to
' the DAL created in the constructor and add the class and method name to any error message. The
' only state kept between calls is that DAL instance and the stored connection string.
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
    Public Class CLS_Acum_M_Zalbeno_BAL

#Region "Miembros"

        ''' <summary>
        ''' The same text as in CLS_AcumuladosMensualBAL. GetBookStructure here appends _TMP to it
        ''' for the name, description and template description, so this book's name differs from the
        ''' plain BookName.
        ''' </summary>
        Public Const BookName As String = "Acumulados Mensual"
        Public Const SubSetName As String = "SubSet-Acumulados Mensual"
        Private m_EntityObjectDAL As CLS_Acum_M_Zalbeno_DAL
        Private m_ConnectionString As String
        ''' <summary>
        ''' Stamped onto the template in GetBookStructure; it is separate from the version
        ''' CLS_AcumuladosMensualBAL stamps on its books.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.8"
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' Setting this only stores the string. The DAL built in the constructor keeps whatever it
        ''' was given, so a new value here does not reach data access.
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
            m_EntityObjectDAL = New CLS_Acum_M_Zalbeno_DAL()
        End Sub

        Public Sub New(ByVal con As String)
            m_ConnectionString = con
            m_EntityObjectDAL = New CLS_Acum_M_Zalbeno_DAL(con)
        End Sub


        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection

            ' Each row has six comma-separated columns: field name, description, type code,
            ' length, base field and section code. No value may contain a comma, because the split
            ' below would shift every later column.
            Dim oStrArray As New List(Of String)

            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_TRABAJADOR", "Clave Trabajador", "Clave", "100", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", "Clave Concepto", "Clave", "100", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "ANIO", "ANIO", "Numero", "0", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_empresa", "Clave_empresa", "Texto", "100", "0", "E"))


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

            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "DESCRIPCION", "DESCRIPCION", "Texto", "250", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "TIPO", "TIPO", "Texto", "0", "0", "E"))

            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "RFC_EMPRESA", "RFC_EMPRESA", "Texto", "100", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "RFC_TRABAJADOR", "RFC_TRABAJADOR", "Texto", "100", "0", "E"))
            oStrArray.Add(String.Format("{0},{1},{2},{3},{4},{5}", "REFERENCIA_SAT", "REFERENCIA_SAT", "Texto", "100", "0", "E"))

            Dim oTemplateFieldCollection As New CLS_Template_Field_Collection

            ' Fields step 20 units down and 5 tab stops each. With the 21 entries above, the first
            ' field sits at Y 25 with tab 5 and the last at Y 425 with tab 105.
            Dim topStart As Double = 5
            Const CRAZY_SUMA As Double = 20
            Dim tabStart As Double = 0
            Const TAB_SUMA As Double = 5

            Dim oArray As String()
            For Each oStr As String In oStrArray
                Dim Field As New CLS_Template_Fields
                ' For the row "ANIO,ANIO,Numero,0,0,E" this gives index 0 "ANIO" through index 5
                ' "E". A row with fewer than six parts would make the index reads below fail.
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
                ' Letter. An unknown code falls into the empty Case Else and leaves FieldType
                ' unassigned here.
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
                ' "0" means no length. ANIO, the month rows and TIPO keep the new field's initial
                ' Length, while CLAVE_TRABAJADOR gets "100" and DESCRIPCION gets "250".
                If oArray(3) <> "0" Then
                    Field.Length = oArray(3)
                End If
                ' Every row above passes "0", so this list never assigns BaseField.
                If oArray(4) <> "0" Then
                    Field.BaseField = oArray(4)
                End If
                Field.Width = 112
                Field.Read_Only = False
                Field.DefaultValue = ""
                ' All rows use "E". Any code other than E or D would leave both SectionType and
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
                ' The _TMP suffix on the names and tables keeps this book apart from one built
                ' from the plain BookName and the dbTrabAcum_M tables.
                oBookInfo.Description = $"{BookName}_TMP"
                oBookInfo.HeaderTableName = "dbTrabAcum_M_TMP"
                oBookInfo.DetailTableName = "dbTrabAcum_M_det_TMP"
                oBookInfo.Name = $"{BookName}_TMP"
                oBookInfo.IsForModule = True
                oBookInfo.ModuleName = AssemblyName
                Dim oTemplate As New CLS_Template
                oTemplate.Description = $"{BookName}_TMP"
                oTemplate.Fields = Me.GetTemplateFieldCollection()
                oTemplate.Version = TemplateVersion
                oBookStructure = New CLS_BookStructure(AssemblyName, oBookInfo, "Book para el registro de Acumulados Mensual", oTemplate)

            Catch ex As Exception
                ' Keeps the original as the inner exception, while the message gains the class and
                ' method prefix.
                Throw New Exception(String.Format("CLS_Acum_M_Zalbeno_BAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return oBookStructure
        End Function

        ''' <param name="Id">Identificador del documento solicitado</param>
        ''' <returns>CLS_Acum_M_Zalbeno_INFO</returns>
        Public Function GetEntityObject(Id As Integer) As CLS_Acum_M_Zalbeno_INFO
            Try
                ' A DAL failure is written to the console and rethrown as a new exception. That
                ' exception carries the prefixed message but not the original as its inner
                ' exception.
                Return m_EntityObjectDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_Acum_M_Zalbeno_BAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        ''' <param name="EntityObject">Objeto que se va a procesar</param>
        Public Function Save(EntityObject As CLS_Acum_M_Zalbeno_INFO) As Integer
            ' Id 0 marks a new record, and Insert's return value becomes the result. Any other Id
            ' is updated in place and returned unchanged: Id 42 returns 42 after Update.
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
                    ' This throw is caught by the Catch below, so callers see it with the
                    ' "CLS_Acum_M_Zalbeno_BAL.Save: " prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_Acum_M_Zalbeno_BAL.Save: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

#End Region

    End Class

End Namespace
