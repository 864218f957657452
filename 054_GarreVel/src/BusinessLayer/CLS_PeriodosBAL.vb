' Defines the "Períodos" book for the book framework and passes period queries on to the data
' layer. GetBookStructure combines four parts into one structure: the fixed header and detail
' table names, the constant book name, the template version, and the field template built by
' GetTemplateFieldCollection. GetEntityObject loads a single period record and Save stores one,
' and Save picks insert or update from the record's Id. The four query methods hand their filters
' to the data-access instance in m_EntityObjectDAL and return its DataTable as received.
Imports System.Collections.Generic
Imports System.Data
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
    Public Class CLS_PeriodosBAL


        ''' <summary>
        ''' BookName serves as the book's name, the book's description and the template's
        ''' description in GetBookStructure.
        ''' </summary>
        Public Const BookName = "Períodos"
        Public Const SubSetName = "SubSet-Períodos"
        ''' <summary>
        ''' Save and every query method share this one instance, while GetEntityObject creates a
        ''' separate one of its own.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_PeriodosDAL

        ''' <summary>
        ''' GetBookStructure copies this value into Template.Version.
        ''' </summary>
        Public Const TemplateVersion = "4.4.7.1"


        ''' <summary>
        ''' Each descriptor is read by index: 0 is the field name, 1 the caption, 2 the type word, 3
        ''' the length, 4 the base key and 5 the section letter. No caption may contain a comma,
        ''' because Split would then move every later value to the wrong index.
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
                    String.Format("{0},{1},{2},{3},{4},{5}", "cve174", "Periodo", "Clave", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "cve170", "Tipo Nomina", "Clave", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt270", "Descripcion", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt271", "Status", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "fha272", "Fecha Inicio", "Fecha", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "fha273", "Fecha Final", "Fecha", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "num130", "Dias", "Numero", "0", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt274", "Año Inicio", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt275", "Año Final", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt276", "Mes Inicio", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt277", "Mes Final", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt278", "Mes Acumulacion", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt279", "Bimestre Inicio", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt280", "Bimestre Final", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt281", "Especial1", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt282", "Especial2", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt283", "Descanso1", "Texto", "50", "0", "E"),
                    String.Format("{0},{1},{2},{3},{4},{5}", "txt284", "Descanso2", "Texto", "50", "0", "E")
                    }
            'Total Para mandar a los controles
            Dim TemplateFieldsColl As New CLS_Template_Field_Collection
            Dim tmplfld As CLS_Template_Fields
            Dim arrTField As String()
            Dim Top As Double
            Dim TopIncr As Double = 20
            Dim TabIdx As Double
            Dim TabIdxIncr As Double = 5
            ' Top starts at 5 and grows by 20 before each field is placed. The first field lands
            ' at Y 25, the second at 45, and the eighteenth and last at 365. TabIdx runs the same
            ' way and gives 5, 10, up to 90.
            Top = 5
            TabIdx = 0
            For Each strTField As String In FieldCollection
                tmplfld = New CLS_Template_Fields
                arrTField = strTField.Split(","c)
                Top = Top + TopIncr
                TabIdx = TabIdx + TabIdxIncr
                ' Every field sits in one column at X 5 with width 112, so the fields form a
                ' single vertical list.
                tmplfld.Coord_X = 5
                tmplfld.Coord_Y = CInt(Top)
                tmplfld.TabIndex = CInt(TabIdx)
                tmplfld.Hide = False
                tmplfld.isMandatory = False
                tmplfld.FieldName = arrTField(0)
                tmplfld.Description = arrTField(1)
                ' The type word maps to an uppercase type code. A word that matches none of these
                ' six cases leaves FieldType unassigned here.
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
                ' A "0" in slot 3 means no length, so date and number fields keep their default
                ' Length and text and key fields get 50. CType throws on any non-numeric value in
                ' this slot.
                If arrTField(3) <> "0" Then
                    tmplfld.Length = CType(arrTField(3), Integer)
                End If
                ' Every descriptor in this list has "0" in slot 4, so BaseField is never assigned
                ' for this book.
                If arrTField(4) <> "0" Then
                    tmplfld.BaseField = CType(arrTField(4), Integer)
                End If
                tmplfld.Width = 112
                tmplfld.Read_Only = False
                tmplfld.DefaultValue = ""
                ' Every descriptor here uses "E", so all fields become header fields with
                ' ActualizaChecka set. A letter other than E or D would leave both properties
                ' unassigned.
                If arrTField(5) = "E" Then
                    tmplfld.SectionType = "E"c
                    tmplfld.ActualizaChecka = True
                ElseIf arrTField(5) = "D" Then
                    tmplfld.SectionType = "D"c
                    tmplfld.ActualizaChecka = True
                End If
                ' Fields are added in list order, which matches the rising Y positions and tab
                ' indexes.
                TemplateFieldsColl.Add(tmplfld)
            Next
            Return TemplateFieldsColl
        End Function

        ''' <summary>
        ''' AssemblyName becomes the module name and also the first argument of the
        ''' CLS_BookStructure constructor.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Dim BookStructure As CLS_BookStructure = Nothing
            Try

                Dim BookInfo As New CLS_BookInfo
                BookInfo.Description = BookName
                ' This header and detail table pair is fixed for the periods book.
                BookInfo.HeaderTableName = "dbENC120"
                BookInfo.DetailTableName = "dbDET120"
                BookInfo.Name = BookName
                BookInfo.IsForModule = True
                BookInfo.ModuleName = AssemblyName

                Dim Template As New CLS_Template
                Template.Description = BookName
                Template.Fields = GetTemplateFieldCollection()
                Template.Version = TemplateVersion

                BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Periodos", Template)
            Catch ex As Exception
                ' Any failure, including one raised inside GetTemplateFieldCollection, is rethrown
                ' with the method prefix and the original exception as inner. The Return below is
                ' therefore reached only on success, never with Nothing.
                Throw New Exception(String.Format("CLS_PeriodosBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return BookStructure
        End Function

        ''' <summary>
        ''' Loads one period by Id through a new data-access object, and the value assigned to the
        ''' method name is what the method returns.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_PeriodosInfo
            Try
                Dim PeriodosDAL As New CLS_PeriodosDAL
                GetEntityObject = PeriodosDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_PeriodosBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                ' The message goes to the console and is then rethrown in a new exception that
                ' holds only the prefixed text, without the original as inner exception.
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' An Id of 0 marks a new record, so it is inserted and the Id returned by Insert is passed
        ''' back. Any other Id is updated in place and returned unchanged: a record with Id 12 calls
        ''' Update and returns 12.
        ''' </summary>
        Public Function Save(EntityObject As CLS_PeriodosInfo) As Integer
            Dim pCLS_PeriodosInfo As CLS_PeriodosInfo
            Dim pId As Integer = 0
            Try
                If EntityObject IsNot Nothing Then
                    pCLS_PeriodosInfo = EntityObject
                    If EntityObject.Id = 0 Then
                        pId = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        pId = pCLS_PeriodosInfo.Id
                    End If
                    Return pId
                Else
                    ' This exception is raised inside the Try, so the Catch below catches it and
                    ' rethrows it with the "CLS_PeriodosBAL.Save:" prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch Ex As Exception
                Dim msg As String = String.Format("CLS_PeriodosBAL.Save: {0}", Ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' The query methods below have no Try block, so exceptions from the data layer reach the
        ''' caller unchanged.
        ''' </summary>
        Function GetPeriodo(TipoNomina As String, Empresa As String, Grupo As String) As DataTable

            Dim dt As DataTable = m_EntityObjectDAL.GetPeriodo(TipoNomina, Empresa, Grupo)

            Return dt
        End Function
        ''' <summary>
        ''' Filters the periods by payroll type, company and fiscal-year string, as named by the
        ''' parameters.
        ''' </summary>
        Function GetPeriodobyTipoNominaEmpresaEjercicio(TipoNomina As String, Empresa As String, ejercicio As String) As DataTable

            Dim dt As DataTable = m_EntityObjectDAL.GetPeriodobyTipoNominaEmpresaEjercicio(TipoNomina, Empresa, ejercicio)

            Return dt
        End Function
        ''' <summary>
        ''' Returns the available years for a payroll type and company, used before
        ''' GetPeriodobyTipoNominaEmpresaEjercicio narrows by year.
        ''' </summary>
        Function GetEjerciciobyTipoNominaEmpresa(TipoNomina As String, Empresa As String) As DataTable

            Dim dt As DataTable = m_EntityObjectDAL.GetEjerciciobyTipoNominaEmpresa(TipoNomina, Empresa)

            Return dt
        End Function
        ''' <summary>
        ''' All ten filters are passed by position in the same order to the data layer's GetPoliza,
        ''' so callers must keep that order, with Estado before Ejercicio.
        ''' </summary>
        Function GetPoliza(
                           cveempresa As String,
                           cvesucursal As String,
                           tipoconsulta As String,
                           periodo_mes As String,
                           tiponomina As String,
                           Agrupado As Boolean,
                           FhaIni As Date,
                           FhaFin As Date,
                           Estado As Integer, Ejercicio As String) As DataTable

            Dim dt As DataTable = m_EntityObjectDAL.GetPoliza(
                                        cveempresa,
                                        cvesucursal,
                                        tipoconsulta,
                                        periodo_mes,
                                        tiponomina,
                                        Agrupado,
                                        FhaIni,
                                        FhaFin,
                                        Estado, Ejercicio)

            Return dt
        End Function
    End Class
End Namespace
