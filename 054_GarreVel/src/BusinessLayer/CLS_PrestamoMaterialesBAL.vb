' Defines the "Prestamo Materiales" book, which records items handed to a worker, and loads or
' saves single records of it through its data-access class. GetBookStructure joins the fixed
' dbENC150/dbDET150 table pair, the constant name and version, and the fifteen header fields from
' GetTemplateFieldCollection into one book structure. Save chooses insert or update from the
' record's Id and reuses the data-access object held in m_EntityObjectDAL. GetEntityObject builds
' a new data-access object for each call.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.ApplicationFoundation.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer


Namespace BusinessLayer
    ''' <summary>
    ''' The only instance state is the data-access object created along with each instance.
    ''' </summary>
    Public Class CLS_PrestamoMaterialesBAL


        ''' <summary>
        ''' This name is used as the book's name, its description and the template's description.
        ''' </summary>
        Public Const BookName = "Prestamo Materiales"
        Public Const SubSetName = "SubSet-Prestamo Materiales"
        ''' <summary>
        ''' Save uses this instance, and GetEntityObject does not.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_PrestamoMaterialesDAL

        Public Const TemplateVersion = "4.4.7.1"


        ''' <summary>
        ''' Each descriptor splits on commas into name, caption, type word, length, base key and
        ''' section letter. A comma inside a caption would move every later value and break the
        ''' length parse.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            'version 04.57.07.06
            '1er.   Parámetro.- Campo del renglón completo de la tabla, para poder obtener los datos de ahí  y aquí, '
            '2do.   Parámetro.- Descripción del campo que se considera como Encabezado                        '
            '3er.   Parámetro.- Tipo del Campo tal y como se da de alta en el catálogo de campos.-            '
            '4to.   Parámetro.- Salto entre renglones para el encabezado                                      '
            '5to.   Parámetro.- Longitud del Campo que se considera como Encabezado, (sólo para el caso de   '
            '                   los campos tipo TEXTO                                                        '
            '6to.   Parámetro.- Clave Base (para el caso de los campos tipo Clave en el Enc y en Ren         '
            '7mo.   Parámetro.- Tipo de Sección: D Detalle, E Encabezado                                     '
            '8vo.   Parámetro  Pendiente                                                                     '
            '9no.   Parámetro  Pendiente                                                                     '
            'Creamos los Campos del Libro, Primero el encabezado                                            '
            Dim FieldCollection As New List(Of String) From {
                    String.Format("{0},{1},{2},{3},{4},{5}", "cve187", "Clave Trabajador", "Clave", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt349", "Ap Paterno", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt350", "Ap Materno", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt351", "Nombre", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "fha343", "Fecha Entrega", "Fecha", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "cve188", "Clave Material", "Clave", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt344", "Material", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "num159", "Cantidad", "Numero", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt345", "Medida", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "num160", "Costo", "Numero", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt346", "No Serie", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "fha347", "Devolver", "Fecha", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt348", "Entregado?", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "num161", "Saldo", "Numero", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt353", "Recibio", "Texto", "50", "0", "E")
                    }
            'Total Para mandar a los controles
            Dim TemplateFieldsColl As New CLS_Template_Field_Collection
            Dim tmplfld As CLS_Template_Fields
            Dim arrTField As String()
            Dim Top As Double
            Dim TopIncr As Double = 20
            Dim TabIdx As Double
            Dim TabIdxIncr As Double = 5
            ' Top goes from 5 to 25 before the first field, so the fifteen fields fall at Y 25,
            ' 45, up to 305. TabIdx gives tab indexes 5, 10, up to 75.
            Top = 5
            TabIdx = 0
            For Each strTField As String In FieldCollection
                tmplfld = New CLS_Template_Fields
                arrTField = strTField.Split(","c)
                Top = Top + TopIncr
                TabIdx = TabIdx + TabIdxIncr
                ' Every field is placed in one column at X 5 with width 112.
                tmplfld.Coord_X = 5
                tmplfld.Coord_Y = CInt(Top)
                tmplfld.TabIndex = CInt(TabIdx)
                tmplfld.Hide = False
                tmplfld.isMandatory = False
                tmplfld.FieldName = arrTField(0)
                tmplfld.Description = arrTField(1)
                ' The type word becomes an uppercase type code, and an unmatched word leaves
                ' FieldType unassigned. Only numeric fields also get an empty Letter.
                Select Case arrTField(2)
                    Case "Texto"
                        tmplfld.FieldType = "TEXTO"
                    Case "Clave"
                        tmplfld.FieldType = "CLAVE"
                    Case "Numero"
                        tmplfld.FieldType = "NUMERO"
                        tmplfld.Letter = ""
                    Case "Fecha"
                        tmplfld.FieldType = "FECHA"
                    Case "Archivo"
                        tmplfld.FieldType = "ARCHIVO"
                    Case "SINO"
                        tmplfld.FieldType = "SINO"
                End Select
                ' The "50" of text and key fields becomes Length 50, while date and number fields
                ' carry "0" and keep their default.
                If arrTField(3) <> "0" Then
                    tmplfld.Length = CType(arrTField(3), Integer)
                End If
                ' All descriptors here have "0" in slot 4, so BaseField is never set.
                If arrTField(4) <> "0" Then
                    tmplfld.BaseField = CType(arrTField(4), Integer)
                End If
                tmplfld.Width = 112
                tmplfld.Read_Only = False
                tmplfld.DefaultValue = ""
                ' Every descriptor uses "E", so all fifteen fields are header fields with
                ' ActualizaChecka set to True.
                If arrTField(5) = "E" Then
                    tmplfld.SectionType = "E"c
                    tmplfld.ActualizaChecka = True
                ElseIf arrTField(5) = "D" Then
                    tmplfld.SectionType = "D"c
                    tmplfld.ActualizaChecka = True
                End If
                TemplateFieldsColl.Add(tmplfld)
            Next
            Return TemplateFieldsColl
        End Function

        ''' <summary>
        ''' AssemblyName supplies both the module name and the structure's first constructor
        ''' argument.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Dim BookStructure As CLS_BookStructure = Nothing
            Try

                Dim BookInfo As New CLS_BookInfo
                BookInfo.Description = BookName
                BookInfo.HeaderTableName = "dbENC150"
                BookInfo.DetailTableName = "dbDET150"
                BookInfo.Name = BookName
                BookInfo.IsForModule = True
                BookInfo.ModuleName = AssemblyName

                Dim Template As New CLS_Template
                Template.Description = BookName
                Template.Fields = GetTemplateFieldCollection()
                Template.Version = TemplateVersion

                BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de PrestamoMateriales", Template)
            Catch ex As Exception
                ' The original exception is kept as inner, so a failure in the field template can
                ' still be traced from here.
                Throw New Exception(String.Format("CLS_PrestamoMaterialesBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return BookStructure
        End Function

        ''' <summary>
        ''' Reads one loan record by Id through a new data-access object, and the value assigned to
        ''' the method name is the result.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_PrestamoMaterialesInfo
            Try
                Dim PrestamoMaterialesDAL As New CLS_PrestamoMaterialesDAL
                GetEntityObject = PrestamoMaterialesDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_PrestamoMaterialesBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                ' The rethrown exception carries only the prefixed message, and the original
                ' exception is written to the console but not attached.
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' An Id of 0 means a new record, and the Id from Insert is returned. Otherwise the record
        ''' is updated and its own Id is returned unchanged: Id 7 calls Update and returns 7.
        ''' </summary>
        Public Function Save(EntityObject As CLS_PrestamoMaterialesInfo) As Integer
            Dim pCLS_PrestamoMaterialesInfo As CLS_PrestamoMaterialesInfo
            Dim pId As Integer = 0
            Try
                If EntityObject IsNot Nothing Then
                    pCLS_PrestamoMaterialesInfo = EntityObject
                    If EntityObject.Id = 0 Then
                        pId = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        pId = pCLS_PrestamoMaterialesInfo.Id
                    End If
                    Return pId
                Else
                    ' Raised inside the Try, so it reaches the Catch below and comes back out with
                    ' the "CLS_PrestamoMaterialesBAL.Save:" prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch Ex As Exception
                Dim msg As String = String.Format("CLS_PrestamoMaterialesBAL.Save: {0}", Ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
