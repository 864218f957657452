' Describes the "Datos Extras" book for the eBook framework and stores its records through the
' data layer. GetBookStructure builds the book info that points at the dbENC78 header table and
' the dbDET78 detail table. It then attaches a template whose fields come from
' GetTemplateFieldCollection and wraps both in a book structure for the calling assembly.
' GetEntityObject and Save pass work through to CLS_DatosExtrasDAL, and every failure is rethrown
' with the method name prefixed to the message.
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects


Namespace BusinessLayer
Public Class CLS_DatosExtrasBAL
    Public Const BookName As String = "Datos Extras"
    Public Const SubSetName As String = "SubSet-Datos Extras"
    ''' <summary>
    ''' Shared data-layer instance used by Save; GetEntityObject creates its own instance instead.
    ''' </summary>
    Private m_EntityObjectDAL As New CLS_DatosExtrasDAL


#Region "Atributos del Book"
    Public Const TemplateVersion As String = "4.4.7.3"
#End Region

    Public Function GetTemplateFieldCollection() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        ' Each entry is a comma-separated spec: field name, description, type word, length, base
        ' field and section letter, read by position after the split below, so a description
        ' cannot contain a comma and fewer than six parts raises an index error.
        Dim Fields As New List(Of String)

        Fields.Add("fha153,TarjetaSalud,Fecha,0,0,E")
        Fields.Add("txt155,Induccion,Texto,50,0,E")
        Fields.Add("txt156,Locker,Texto,50,0,E")
        Fields.Add("txt157,Referencia,Texto,50,0,E")
        Fields.Add("cve121,CalcularNomina,Clave,50,0,E")
        Fields.Add("fha535,VencimientoFM3,Fecha,0,0,E")
        Fields.Add("txt536,LlamarAccidente,Texto,50,0,E")
        Fields.Add("txt537,TelefonoAccidente,Texto,50,0,E")
        Fields.Add("txt538,txt538,Texto,10,0,E")

        Fields.Add("txt588,txt588,Texto,10,0,E")
        Fields.Add("txt590,txt590,Texto,100,0,E")
        Fields.Add("txt592,txt592,Texto,100,0,E")
        Fields.Add("txt594,txt594,Texto,100,0,E")
        Fields.Add("txt596,txt596,Texto,100,0,E")

        Fields.Add("num341,num341,Numero,0,0,E")
        Fields.Add("num342,num342,Numero,0,0,E")
        Fields.Add("num343,num343,Numero,0,0,E")

        Fields.Add("num344,num344,Numero,0,0,E")

        Fields.Add("num345,PorcentajeBeneficiario4,Numero,0,0,E")

        Fields.Add("fha598,fha598,Fecha,0,0,E")

        Fields.Add("num346,num346,Numero,0,0,E") 'Porcentaje de gratificacion para nominas administrativas

        Fields.Add("OMITE_CALCULO,OmiteCalculo,Numero,0,0,E") ' Omite o no el calculo 0 - No activo , 1 - Activo
        Fields.Add("vig_tarjeta,VigTarjeta,Numero,0,0,E")
        Fields.Add("correo_electronico,CorreoElectronico,Texto,50,0,E")

        Dim FieldCollection As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        ' Both counters are increased before they are assigned, so the first field gets Y 25 and
        ' tab 5, and field n gets Y 5+20n and tab 5n; the 24 entries above end at Y 485 and tab
        ' 120.
        Dim coord_y As Double = 5
        Dim plus_y As Double = 20
        Dim taborder As Double = 0
        Dim plus_taborder As Double = 5

        For Each item In Fields
            Dim field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            Dim Values() As String = item.Split(","c)

            coord_y += plus_y
            taborder += plus_taborder

            field.Coord_X = 5
            field.Coord_Y = CInt(coord_y)
            field.TabIndex = CInt(taborder)
            field.Hide = False
            field.isMandatory = False

            field.FieldName = Values(0)
            field.Description = Values(1)

            ' The type word is mapped to the uppercase type name; a word not listed leaves
            ' FieldType at whatever the new field object holds, and only the number type also
            ' clears Letter.
            Select Case Values(2)
                Case "Texto"
                    field.FieldType = "TEXTO"
                Case "Clave"
                    field.FieldType = "CLAVE"
                Case "Numero"
                    field.FieldType = "NUMERO"
                    field.Letter = ""
                Case "Fecha"
                    field.FieldType = "FECHA"
                Case "Archivo"
                    field.FieldType = "ARCHIVO"
                Case "SINO"
                    field.FieldType = "SINO"

            End Select

            ' A "0" in the length or base-field slot leaves that property at its default; any
            ' other value must parse as an integer or CInt throws.
            If Not Values(3) = "0" Then field.Length = CInt(Values(3))
            If Not Values(4) = "0" Then field.BaseField = CInt(Values(4))

            field.Width = 112

            field.Read_Only = False
            field.DefaultValue = ""

            ' Only the letters E and D set the section and ActualizaChecka; any other letter
            ' leaves both untouched, and all entries above use E.
            If Values(5) = "E" Then
                field.SectionType = "E"c
                field.ActualizaChecka = True
            ElseIf Values(5) = "D" Then
                field.SectionType = "D"c
                field.ActualizaChecka = True
            End If

            FieldCollection.Add(field)
        Next

        Return FieldCollection
    End Function

    Public Function GetBookStructure(AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim m_BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
        Try
            'Datos generales del libro
            Dim m_BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            m_BookInfo.Description = BookName
            m_BookInfo.HeaderTableName = "dbENC78"
            m_BookInfo.DetailTableName = "dbDET78"
            m_BookInfo.Name = BookName
            m_BookInfo.IsForModule = True
            m_BookInfo.ModuleName = AssemblyName

            Dim Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            Template.Description = BookName
            Template.Fields = GetTemplateFieldCollection()
            Template.Version = TemplateVersion

            ' The structure is built from the assembly name, the book info, a fixed description
            ' and the template with its generated fields.
            m_BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, m_BookInfo, "Book para el registro de DatosExtras", Template)
        Catch ex As Exception
            ' The original exception is kept as the inner exception here, so its stack trace
            ' survives the rewrap.
            Throw New Exception($"CLS_DatosExtrasBAL.GetBookStructure: {ex.Message}", ex)
        End Try
        Return m_BookStructure
    End Function

    Public Function GetEntityObject(Id As Integer) As CLS_DatosExtrasInfo
        Try
            ' A fresh DAL is created per call rather than using the shared field; the result is
            ' whatever the DAL returns for the given Id.
            Dim _EntityObjectDAL As New CLS_DatosExtrasDAL
            Return _EntityObjectDAL.GetEntityObject(Id)
        Catch ex As Exception
            Dim msg As String = $"CLS_DatosExtrasBAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(msg)
            ' The new exception carries only the prefixed message text, which is also written to
            ' the console first.
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Guarda o actualiza un CLS_DatosExtrasInfo
    ''' </summary>
    ''' <param name="EntityObject">CLS_DatosExtrasInfo a guardar</param>
    ''' <returns>Regresa el identificador del objeto creado o modificado</returns>
    Public Function Save(ByVal EntityObject As CLS_DatosExtrasInfo) As Integer
        Dim Id As Integer = 0
        Try

            If Not EntityObject Is Nothing Then
                Dim m_EntityObject As CLS_DatosExtrasInfo = EntityObject
                ' An Id of 0 marks a new record, and the value Insert returns becomes the result;
                ' otherwise the record is updated and its existing Id is returned unchanged.
                If EntityObject.Id = 0 Then 'Nuevo
                    Id = m_EntityObjectDAL.Insert(EntityObject)
                Else
                    m_EntityObjectDAL.Update(EntityObject)
                    Id = m_EntityObject.Id
                End If
                Return Id
            Else
                ' This throw is caught by the handler below, so the caller sees the message
                ' prefixed with "CLS_DatosExtrasBAL.Save: ".
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception
            Dim msg As String = $"CLS_DatosExtrasBAL.Save: {ex.Message}"
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class
End Namespace
