' Defines the "Reloj" book for the eBook framework and saves or reads its records.
' GetTemplateFieldCollection turns seven comma-joined field specs, all in the E section, into
' fields placed in one column. GetBookStructure combines those fields with the dbENC80 and dbDET80
' table names and the template version. Save and GetEntityObject pass single records to
' CLS_RelojDAL, logging and rewrapping any error with the method name.
Imports Microsoft.VisualBasic
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects

Namespace BusinessLayer

Public Class CLS_RelojBAL

    Public Const BookName As String = "Reloj"
    Public Const SubSetName As String = "SubSet-Reloj"

    ''' <summary>
    ''' Created once in the constructor and used only by Save; GetEntityObject builds its own
    ''' CLS_RelojDAL.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_RelojDAL
    
    ''' <summary>
    ''' Copied into the template Version by GetBookStructure.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.7.1"
   
    Public Sub New()
        m_EntityObjectDAL = New CLS_RelojDAL
   End Sub

    ''' <summary>
    ''' Each spec is "name,label,type,length,base,section" and is split on commas below, so a label
    ''' containing a comma would break the mapping. No spec uses the D section, so the template has
    ''' no detail fields.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim listFields As New List(Of String)

        'Primer sección del template (Encabezado)
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt161", 'Nombre del Campo
                                       "Jefe Del Trabajador", 'Etiqueta del Campo
                                       "Texto", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve122", 'Nombre del Campo
                                       "Permitir Checar", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve123", 'Nombre del Campo
                                       "Requiere Checar", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve124", 'Nombre del Campo
                                       "Pago Horas Extras", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve125", 'Nombre del Campo
                                       "Horario Flexible", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve126", 'Nombre del Campo
                                       "Prima Dominical", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        listFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve127", 'Nombre del Campo
                                       "Festivos Trabajados", 'Etiqueta del Campo
                                       "Clave", 'Tipo de Campo
                                       "50", 'Longitud de Campo
                                       "0", 'Campo Base (Opcional)
                                       "E")) 'Sección del Template 
        

        ' Positions start at Y 5 and tab index 0 and grow by 20 and 5 before each field is placed.
        ' The first field, txt161, lands at Y 25 with tab index 5, and the seventh, cve127, lands
        ' at Y 145 with tab index 35.
        Dim Campos As New CLS_Template_Field_Collection()
        Dim startY As Double = 5
        Dim incY As Double = 20
        Dim Ty As Double = 0
        Dim Tincy As Double = 5
        Dim newTemplateField As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        For Each strField As String In listFields
            newTemplateField = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
            Dim arrayField As String() = strField.Split(CChar(","))
            startY += incY
            Ty += Tincy
            With newTemplateField
                .Coord_X = 5
                .Coord_Y = CInt(startY)
                .TabIndex = CInt(Ty)
                .Hide = False
                .isMandatory = False
                .FieldName = arrayField(0)
                .Description = arrayField(1)
                ' Unlisted types leave FieldType at the constructor's value, and only Numero also
                ' clears Letter.
                Select Case arrayField(2)
                    Case "Texto"
                        .FieldType = "TEXTO"
                    Case "Clave"
                        .FieldType = "CLAVE"
                    Case "Numero"
                        .FieldType = "NUMERO"
                        .Letter = ""
                    Case "Fecha"
                        .FieldType = "FECHA"
                    Case "Archivo"
                        .FieldType = "ARCHIVO"
                    Case "SINO"
                        .FieldType = "SINO"
                End Select
                ' A "0" length or base leaves that property at its default. Here every length is
                ' 50 and every base is 0, so Length is always set and BaseField never is.
                If arrayField(3) <> "0" Then
                    newTemplateField.Length = CInt(arrayField(3))
                End If
                If arrayField(4) <> "0" Then
                    newTemplateField.BaseField = CInt(arrayField(4))
                End If
                newTemplateField.Width = 112
                newTemplateField.Read_Only = False
                newTemplateField.DefaultValue = ""
                ' Every spec here is section E, so each field gets SectionType E and
                ' ActualizaChecka True.
                If arrayField(5) = "E" Then
                    newTemplateField.SectionType = "E"
                    newTemplateField.ActualizaChecka = True
                ElseIf arrayField(5) = "D" Then
                    newTemplateField.SectionType = "D"
                    newTemplateField.ActualizaChecka = True
                End If
            End With 'True para que se visualice en el control
            Campos.Add(newTemplateField)
        Next
        Return Campos
    End Function
    ''' <summary>
    ''' Failures are rethrown with the method prefix and the original as inner exception, so a
    ''' returned structure has been fully built.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
        Try

            Dim bookEntityObject As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo()
            Dim bookTemplate As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With bookEntityObject
                .Description = CLS_RelojBAL.BookName
                .HeaderTableName = "dbENC80"
                .DetailTableName = "dbDET80"
                .Name = CLS_RelojBAL.BookName
                .IsForModule = True
                .ModuleName = AssemblyName
            End With
            bookTemplate = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template()
            With bookTemplate
                .Description = CLS_RelojBAL.BookName
                .Fields = GetTemplateFieldCollection()
                .Version = CLS_RelojBAL.TemplateVersion
            End With
            BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookEntityObject, _
                                                                              "Book para el registro de Reloj", bookTemplate)
        Catch ex As Exception
            Dim Message As String = String.Format("CLS_RelojBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(Message, ex)
        End Try

        Return BookStructure
    End Function
    ''' <summary>
    ''' Errors are written to the console and rethrown with only the prefixed message, without the
    ''' original as inner exception.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_RelojInfo
        Try
            Dim m_DAL As New CLS_RelojDAL()
            Return m_DAL.GetEntityObject(Id)
        Catch ex As Exception
            Dim Message As String = String.Format("CLS_RelojBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try
    End Function

    ''' <summary>
    ''' Id 0 means insert and returns the Id from Insert; any other Id is updated and returned
    ''' unchanged, so 7 stays 7. A Nothing argument throws, and that exception is caught below and
    ''' rewrapped like DAL errors.
    ''' </summary>
    Public Function Save(EntityObject As CLS_RelojInfo) As Integer
        Dim Id As Integer = 0
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    If EntityObject.Id = 0 Then
                        Id = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        Id = .Id
                    End If
                End With
                Return Id
            Else
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            Dim Message As String = String.Format("CLS_RelojBAL.Save: {0}", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try
    End Function
   
End Class
End Namespace
