' Defines the "Acumula Contratos" book and handles its record reads and saves. GetBookStructure
' calls GetTemplateFieldCollection to build eleven stacked form fields. It combines them with the
' header and detail table names and the template version. Save uses the data-layer object created
' in the constructor, while GetEntityObject creates its own. Each public method prefixes any error
' message with the class and method name before rethrowing.
Imports LORVAVEX.ZALBENO.DataLayer
Imports LORVAVEX.ZALBENO.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace Zalbeno.BusinessLayer

Public Class CLS_AcomulaContratosBAL
    Public Const BookName = "Acumula Contratos"
    Public Const SubSetName = "SubSet-Acumula Contratos"
    ''' <summary>
    ''' Created once in New and used only by Save, so Save never runs against an unset reference.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_AcomulaContratosDAL
    Public Const TemplateVersion As String = "4.4.7.1"

    Public Sub New()
        m_EntityObjectDAL = New CLS_AcomulaContratosDAL
    End Sub


    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        'Aquí vamos a crear la colección apropiada para conocer los datos y
        'el acomodo de las cajas de texto.
        Dim objFieldNames As New Generic.List(Of String)

        ' Each entry holds six comma-separated parts in a fixed order: field name, description,
        ' type word, length, base field and section letter. The loop splits on commas, so no part
        ' may contain a comma.
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt390", "Descripcion", "Texto", "50", "0", "E"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve214", "Clave", "Clave", "50", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt391", "Paterno", "Texto", "50", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt392", "Materno", "Texto", "50", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt393", "Nombre", "Texto", "50", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha394", "UltimoContrato", "Fecha", "0", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num214", "Duracion", "Numero", "0", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha395", "FechaFin", "Fecha", "0", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt396", "Estado", "Texto", "50", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num215", "DiasAcomulados", "Numero", "0", "0", "D"))
        objFieldNames.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha397", "FechaUltimoContrato", "Fecha", "0", "0", "D"))

        Dim objColl As New CLS_Template_Field_Collection
        ' Y and X grow before each use, so the first field gets Y = 25 and TabIndex 5, the second
        ' gets 45 and 10, and the eleventh gets 225 and 55.
        Dim intY As Double = 5
        Dim intHeight As Double = 20

        Dim intX As Double = 0
        Dim intW As Double = 5

        For Each Item As String In objFieldNames

            Dim objEntity As New CLS_Template_Fields 'En esta EntityObject se guardan los datos.
            Dim arrCadena() As String = Item.Split(","c)

            intY = intY + intHeight
            intX = intX + intW

            ' Every field shares the same left edge, so fields differ only in vertical position.
            objEntity.Coord_X = 5
            objEntity.Coord_Y = CInt(intY)
            objEntity.TabIndex = CInt(intX)
            objEntity.Hide = False
            objEntity.isMandatory = False
            objEntity.FieldName = arrCadena(0)
            objEntity.Description = arrCadena(1)

            'Aquí vamos a obtener el tipo de dato con el que se identifica el campo
            Select Case arrCadena(2)
                Case "Texto"
                    objEntity.FieldType = "TEXTO"
                Case "Clave"
                    objEntity.FieldType = "CLAVE"
                Case "Numero"
                    objEntity.FieldType = "NUMERO"
                    objEntity.Letter = ""
                Case "Fecha"
                    objEntity.FieldType = "FECHA"
                Case "Archivo"
                    objEntity.FieldType = "ARCHIVO"
                Case "SINO"
                    objEntity.FieldType = "SINO"
            End Select

            ' "0" means "not given", so Length and BaseField keep their defaults for the date and
            ' number entries. A non-numeric part would make CInt throw.
            If arrCadena(3) <> "0" Then objEntity.Length = CInt(arrCadena(3))
            If arrCadena(4) <> "0" Then objEntity.BaseField = CInt(arrCadena(4))


            objEntity.Width = 112
            objEntity.Read_Only = False
            objEntity.DefaultValue = ""
            ' Only the first entry is "E"; the rest are "D". Any other letter leaves SectionType
            ' at its default, though every listed entry uses one of the two.
            If arrCadena(5) = "E" Then
                objEntity.SectionType = "E"c
                objEntity.ActualizaChecka = True
            ElseIf arrCadena(5) = "D" Then
                objEntity.SectionType = "D"c
                objEntity.ActualizaChecka = True
            End If

            objColl.Add(objEntity)
        Next

        Return objColl

    End Function

    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        Dim objStructure As CLS_BookStructure = Nothing

        Try


            Dim objBookInfo As New CLS_BookInfo

            With objBookInfo
                .Description = BookName
                ' The header and detail tables are named here. Field data is stored against these
                ' names, so renaming them separates the book from existing rows.
                .HeaderTableName = "dbENC165"
                .DetailTableName = "dbDET165"
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName
            End With


            Dim objTemplate As New CLS_Template()
            With objTemplate
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                ' The version string travels with the template, so changing the field list here
                ' would normally go with a new TemplateVersion.
                .Version = TemplateVersion
            End With

            objStructure = New CLS_BookStructure(AssemblyName, objBookInfo, "Book para el registro de AcomulaContratos", objTemplate)

        Catch ex As Exception
            Dim strError As String = String.Format("CLS_AcomulaContratosBAL.GetBookStructure: {0}", ex.Message)
            ' The original exception is kept as the inner exception, so callers still see the full
            ' chain.
            Throw New Exception(strError, ex)
        End Try
        Return objStructure
    End Function

    Public Function GetEntityObject(ByVal Id As Integer) As LORVAVEX.ZALBENO.EntityObjects.CLS_AcomulaContratosInfo
        Try
            ' A new data-layer object is created per call instead of reusing m_EntityObjectDAL.
            Dim objDal As New CLS_AcomulaContratosDAL

            Return objDal.GetEntityObject(Id)

        Catch ex As Exception
            Dim strError As String = String.Format("CLS_AcomulaContratosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            ' Unlike GetBookStructure, only the message text survives; the original exception and
            ' its stack are dropped.
            Throw New Exception(strError)
        End Try
    End Function
    Public Function Save(ByVal EntityObject As LORVAVEX.ZALBENO.EntityObjects.CLS_AcomulaContratosInfo) As Integer
        Dim intAtsId As Integer = 0
        Try


            If EntityObject IsNot Nothing Then
                With EntityObject
                    ' Id 0 marks a new record: Insert supplies the new Id. Any other Id is updated
                    ' in place and returned unchanged.
                    If EntityObject.Id = 0 Then
                        intAtsId = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        intAtsId = .Id
                    End If
                End With

                Return intAtsId
            Else
                ' This exception is caught by the Catch below. It reaches the caller with the
                ' "CLS_AcomulaContratosBAL.Save: " prefix added.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception

            Dim strError As String = String.Format("CLS_AcomulaContratosBAL.Save: {0}", ex.Message)
            ' The message is written to the console before rethrowing, as GetEntityObject also
            ' does.
            Console.WriteLine(strError)

            Throw New Exception(strError)

        End Try
    End Function

End Class
End Namespace
