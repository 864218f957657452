' Defines the monthly accumulated-totals book and passes entity reads and writes through to the
' data layer. A list of twenty-two comma-separated field specs is parsed into template fields:
' worker key, concept key, year, twelve monthly totals, six two-month totals and an annual total.
' Those fields are combined with book info for the dbENC152/dbDET152 tables into a book structure.
' Save uses the DAL instance created in the constructor, while GetEntityObject creates its own.
Option Strict On
Option Explicit On

Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace BusinessLayer

    Public Class CLS_AcumuladosBAL

        ''' <summary>
        ''' Used as the book name and the description of the book and its template.
        ''' </summary>
        Public Const BookName As String = "Acumulados"

        Public Const SubSetName As String = "SubSet-Acumulados"

        ''' <summary>
        ''' Built in the constructor; Save relies on it, so callers must create the class through
        ''' New.
        ''' </summary>
        Private m_EntityObjectDAL As DataLayer.CLS_AcumuladosDAL

        Public Const TemplateVersion As String = "4.4.7.1"

        Public Sub New()
            m_EntityObjectDAL = New DataLayer.CLS_AcumuladosDAL
        End Sub

        ''' <summary>
        ''' Each spec holds six comma-separated parts: name, description, type, length, base field
        ''' and section. The loop reads them positionally, so the parts must stay in that order.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection

            'Lista de campos
            Dim lista As New List(Of String)

            'A partir de este punto determinamos que tipos de campos son los que tendrá la plantilla
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve189", "Clave Trabajador", "Clave", "50", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt354", "Clave Concepto", "Texto", "50", "0", "E"))
            ' Unlike the annual book, the year field here is typed as text with length 50, not as
            ' a number.
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt355", "Año", "Texto", "50", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num162", "Acum. Enero", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num163", "Acum. Febreo", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num164", "Acum. Marzo", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num165", "Acum. Abril", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num166", "Acum. Mayo", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num167", "Acum. Junio", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num168", "Acum. Julio", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num169", "Acum. Agosto", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num170", "AcumSeptiembre", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num171", "Acum. Octubre", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num172", "Acum. Noviembre", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num173", "Acum. Diciembre", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num174", "Bimestre 1", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num175", "Bimestre 2", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num176", "Bimestre 3", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num177", "Bimestre 4", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num178", "Bimestre 5", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num179", "Bimestre 6", "Numero", "0", "0", "E"))
            lista.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num180", "Anual", "Numero", "0", "0", "E"))

            Dim templateFieldCol As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Field_Collection

            'Determinamos posicion en X, Y y TabIndex
            Dim PosX As Double = 5
            ' PosX grows by 20 before each use, so the 22 fields take Coord_Y 25 through 5 + 22*20
            ' = 445 and TabIndex 5 through 110.
            Dim IncX As Double = 20
            Dim TabIndex As Double = 0
            Dim IncTab As Double = 5

            'Iteramos la lista de campos para asignarle sus características
            For Each item As String In lista

                Dim oTemplateflds = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

                ' Splitting on commas means a description with a comma would misalign the type,
                ' length and section parts.
                Dim arr() As String = item.Split(CChar(","))

                'Definimos posiciones
                PosX = PosX + IncX
                TabIndex = TabIndex + IncTab

                oTemplateflds.Coord_X = 5
                ' X stays fixed at 5 and the running PosX goes to Coord_Y, so fields are laid out
                ' vertically in list order.
                oTemplateflds.Coord_Y = CInt(PosX)
                oTemplateflds.TabIndex = CInt(TabIndex)

                oTemplateflds.Hide = False
                oTemplateflds.isMandatory = False

                oTemplateflds.FieldName = arr(0)
                oTemplateflds.Description = arr(1)

                'Definimos el tipo de datos
                Select Case arr(2)
                    Case "Texto"
                        oTemplateflds.FieldType = "TEXTO"
                    Case "Clave"
                        oTemplateflds.FieldType = "CLAVE"
                    Case "Numero"
                        oTemplateflds.FieldType = "NUMERO"
                        ' Letter is cleared only for numeric fields. An unlisted type string falls
                        ' through the Select and leaves FieldType as the new object holds it.
                        oTemplateflds.Letter = ""
                    Case "Fecha"
                        oTemplateflds.FieldType = "FECHA"
                    Case "Archivo"
                        oTemplateflds.FieldType = "ARCHIVO"
                    Case "SINO"
                        oTemplateflds.FieldType = "SINO"
                End Select

                'Validamos si es un campo alfanumerico
                If arr(3) <> "0" Then
                    ' Only the first three specs (cve189, txt354, txt355) carry "50"; the numeric
                    ' ones pass "0" and get no Length.
                    oTemplateflds.Length = CInt(arr(3))
                End If

                'Validamos si el campo seleccionado tiene un campo base
                If arr(4) <> "0" Then
                    ' No spec in this list has a base field, so this branch is never taken by the
                    ' shown data.
                    oTemplateflds.BaseField = CInt(arr(4))
                End If

                oTemplateflds.Width = 112
                oTemplateflds.Read_Only = False
                oTemplateflds.DefaultValue = ""

                'Definimos en que sección se encuentra el campo
                If arr(5) = "E" Then
                    ' All specs use "E"; a code other than "E" or "D" leaves SectionType and
                    ' ActualizaChecka unset.
                    oTemplateflds.SectionType = Convert.ToChar("E")
                    oTemplateflds.ActualizaChecka = True
                ElseIf arr(5) = "D" Then
                    oTemplateflds.SectionType = Convert.ToChar("D")
                    oTemplateflds.ActualizaChecka = True
                End If

                templateFieldCol.Add(oTemplateflds)

            Next

            Return templateFieldCol


        End Function

        ''' <summary>
        ''' The header and detail table names are fixed literals here, not derived from one another
        ''' as in the annual book. The template always carries TemplateVersion.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim oBook As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                Dim oBookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                oBookInfo.Description = BookName
                oBookInfo.HeaderTableName = "dbENC152"  'sólo nos interesa el nombre de la tabla principal
                oBookInfo.DetailTableName = "dbDET152"
                oBookInfo.Name = BookName
                oBookInfo.IsForModule = True
                oBookInfo.ModuleName = AssemblyName

                Dim oTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template
                oTemplate.Description = BookName
                oTemplate.Fields = GetTemplateFieldCollection()
                oTemplate.Version = TemplateVersion

                oBook = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, "Book para el registro de Acumulados", oTemplate)

            Catch ex As Exception
                ' The method name is prefixed to the message and the original exception is kept as
                ' the inner exception.
                Throw New Exception(String.Format("CLS_AcumuladosBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try

            Return oBook
        End Function

        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_AcumuladosInfo
            Try
                ' A new DAL instance is created per call instead of using m_EntityObjectDAL.
                Dim oEntityDAL As New DataLayer.CLS_AcumuladosDAL
                Return oEntityDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_AcumuladosBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                ' Only the message is copied, so the caught exception is not linked as
                ' InnerException.
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' An Id of 0 means insert and return the DAL's new Id. Any other value means update and
        ''' return that same Id.
        ''' </summary>
        Public Function Save(ByVal EntityObject As EntityObjects.CLS_AcumuladosInfo) As Integer
            Dim Id As Integer = 0
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        If EntityObject.Id = 0 Then
                            Id = m_EntityObjectDAL.Insert(EntityObject)
                        Else
                            m_EntityObjectDAL.Update(EntityObject)
                            Id = .Id
                        End If
                        Return Id
                    End With
                Else
                    ' Raised inside the Try, so it is caught below and rethrown with the "Save:"
                    ' prefix after being printed.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_AcumuladosBAL.Save: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
