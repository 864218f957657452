' Describes the Mov Afiliatorios book for the eBOOK framework and passes record reads and saves
' through to CLS_MovAfiliatoriosDAL. GetBookStructure joins the module name, the dbENC89 and
' dbDET89 tables and a template built by GetTemplateFieldCollection. That template's 23 field
' definitions are split between the header section (E) and the detail section (D). GetEntityObject
' and Save write any failure to the console and rethrow it with a message that starts with the
' class and method name.
Imports System
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Namespace BusinessLayer
Public Class CLS_MovAfiliatoriosBAL
#Region "Atributtes"
    ''' <summary>
    ''' Serves as the name and description of both the book and its template.
    ''' </summary>
    Public Const BookName As String = "Mov Afiliatorios"
    Public Const SubSetName As String = "SubSet-Mov Afiliatorios"
    ''' <summary>
    ''' Built in the constructor and used by Save; GetEntityObject creates its own DAL instead.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_MovAfiliatoriosDAL
#End Region

#Region "Constructor & Destructor"
    ''' <summary>
    ''' Written to the template's Version by GetBookStructure.
    ''' </summary>
    Public Const TemplateVersion As String = "4.7.0.7"
    Sub New()
        m_EntityObjectDAL = New CLS_MovAfiliatoriosDAL
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Each entry holds six comma-separated parts: field name, description, type word, length, base
    ''' field and section. The first five entries go to the header section (E) and the other
    ''' eighteen to the detail section (D). Position in the list sets both placement and tab order.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim l_Field_List As New List(Of String)
        ' A length of "0" leaves Length at its default, so Nombre and Clave Trabajador carry no
        ' length while the Apellido fields get 50.
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt170", "Nombre", "Texto", "0", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve139", "Clave Trabajador", "Clave", "0", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt230", "Apellido Paterno", "Texto", "50", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt231", "Apellido Materno", "Texto", "50", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_empresa", "Clave Empresa", "Clave", "50", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha188", "Fecha", "Fecha", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha189", "Fecha IMSS", "Fecha", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve144", "Movimiento", "Clave", "8", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve145", "Baja", "Clave", "8", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt190", "Descripcion Baja", "Texto", "50", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num102", "Diario", "Numero", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num103", "Variable", "Numero", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num104", "Integrado", "Numero", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num105", "Integrado Real", "Numero", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num272", "Diario Integrado Infonavit", "Numero", "0", "0", "D"))   ' Campo calculado que regirá el Diario Integrado cuando la empresa tiene el descuento del Infonavit
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve347", "Periodo", "Clave", "8", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve352", "Clasificacion Baja", "Clave", "8", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve355", "Tipo Movimiento", "Clave", "8", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "tipo_sueldo", "Tipo Sueldo", "Numero", "0", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "reg_pat", "RegPat", "Texto", "30", "0", "D")) ' NUEVAS-MIGRACIÓN A EBOT4.4
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "GEN_IDSE", "GEN_IDSE", "Texto", "5", "0", "D")) ' NUEVAS-MIGRACIÓN A EBOT4.4
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "LOTE", "Lote", "Texto", "30", "0", "D"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "FECHA_LOTE", "Fecha Lote", "Texto", "30", "0", "D"))
        Dim l_Template_Field_Collection As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        ' Y starts at 5 and grows by 20 per field, and the tab index grows by 5 per field. The
        ' first field lands at Y 25 with tab 5 and the twenty-third at Y 465 with tab 115, all at
        ' X 5 and width 112.
        Dim l_Coord_Y As Double = 5
        Dim i_Incremento_y As Double = 20
        Dim l_interator As Double = 0
        Dim TabI As Double = 5
        For Each str_Field As String In l_Field_List
            Dim l_Template_Field As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            Dim l_Definition() As String = str_Field.Split(",")
            l_Coord_Y += i_Incremento_y
            l_interator += TabI
            l_Template_Field.Coord_X = 5
            l_Template_Field.Coord_Y = l_Coord_Y
            l_Template_Field.TabIndex = l_interator
            l_Template_Field.Hide = False
            l_Template_Field.isMandatory = False
            l_Template_Field.FieldName = l_Definition(0)
            l_Template_Field.Description = l_Definition(1)
            ' Type words outside this list leave FieldType unset; Numero also clears Letter.
            Select Case l_Definition(2)
                Case "Texto"
                    l_Template_Field.FieldType = "TEXTO"
                Case "Clave"
                    l_Template_Field.FieldType = "CLAVE"
                Case "Numero"
                    l_Template_Field.FieldType = "NUMERO"
                    l_Template_Field.Letter = ""
                Case "Fecha"
                    l_Template_Field.FieldType = "FECHA"
                Case "Archivo"
                    l_Template_Field.FieldType = "ARCHIVO"
                Case "SINO"
                    l_Template_Field.FieldType = "SINO"
            End Select
            ' The Clave fields marked 8 get that Length, while the Fecha and Numero fields keep
            ' the default. No entry sets a base field.
            If l_Definition(3) <> "0" Then l_Template_Field.Length = l_Definition(3)
            If l_Definition(4) <> "0" Then l_Template_Field.BaseField = l_Definition(4)
            l_Template_Field.Width = 112
            l_Template_Field.Read_Only = False
            l_Template_Field.DefaultValue = ""

            ' Sections other than E or D stay unset; both listed sections also turn on
            ' ActualizaChecka.
            If l_Definition(5) = "E" Then
                l_Template_Field.SectionType = "E"
                l_Template_Field.ActualizaChecka = True
            ElseIf l_Definition(5) = "D" Then
                l_Template_Field.SectionType = "D"
                l_Template_Field.ActualizaChecka = True
            End If
            l_Template_Field_Collection.Add(l_Template_Field)
        Next

        Return l_Template_Field_Collection

    End Function

    ''' <summary>
    ''' Any error while building the book info, the template or the structure is rethrown with the
    ''' method name prefixed, keeping the original as the inner exception.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim l_BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
        Try

            Dim l_BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With l_BookInfo
                .Description = BookName
                .HeaderTableName = "dbENC89"
                .DetailTableName = "dbDET89"
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName
            End With

            Dim l_Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With l_Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            l_BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, l_BookInfo, "Book para el registro de MovAfiliatorios", l_Template)

        Catch ex As Exception
            Dim msg = String.Format("CLS_MovAfiliatoriosBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(msg, ex)
        End Try
        Return l_BookStructure
    End Function


    ''' <summary>
    ''' Reads one record by Id through a new DAL instance. Errors go to the console and are rethrown
    ''' with the prefix, without the original exception attached.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_MovAfiliatoriosInfo
        Try
            Dim objDAL As New CLS_MovAfiliatoriosDAL
            Return objDAL.GetEntityObject(Id)
        Catch ex As System.Exception
            Dim msg As String = String.Format("CLS_MovAfiliatoriosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Id 0 inserts and returns whatever Insert returns. Any other Id updates and returns that Id
    ''' unchanged, so Id 57 comes back as 57. A Nothing argument raises an exception that the Catch
    ''' rewraps with the method prefix.
    ''' </summary>
    Public Function Save(ByVal EntityObject As CLS_MovAfiliatoriosInfo) As Integer
        Dim l_Return As Integer = 0
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    If EntityObject.Id = 0 Then
                        l_Return = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        l_Return = .Id
                    End If
                End With
            Else
                Throw New System.Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As System.Exception
            Dim msg As String = String.Format("CLS_MovAfiliatoriosBAL.Save: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
        Return l_Return
    End Function


#End Region

End Class
End Namespace
