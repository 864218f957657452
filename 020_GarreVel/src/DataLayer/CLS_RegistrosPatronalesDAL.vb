' Reads and writes employer registration records kept in a configurable book of the system
' database, mapping CLS_RegistrosPatronalesInfo properties to the book's coded column names.
' GetEntityObject looks up the physical header table for BookName, selects one row by document
' number and copies its columns onto a new entity. Insert and Update build a list of column, value
' and field-type entries and pass it with BookName to InsertinBook. Every method uses
' CONFIG.SystemConnectionString. All three write any failure to the console and rethrow it as a
' new exception whose message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.EVRERA.DataAccess

Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_RegistrosPatronalesDAL


    ''' <summary>
    ''' Book identifier passed to GetHeaderTableName and InsertinBook; the table that
    ''' GetEntityObject queries comes from that lookup, not from HeaderTableName below.
    ''' </summary>
    Public Const BookName As String = "registros patronales"
    Public Const SubSetName As String = "SubSet-registros patronales"
    Public Const HeaderTableName As String = "dbENC128"
    Public Const DetailTableName As String = "dbDET128"


    ''' <summary>
    ''' Returns a filled entity when a row with num_doc equal to Id exists. Otherwise it returns a
    ''' new, unfilled entity rather than Nothing, so callers must inspect its fields to detect a
    ''' miss.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_RegistrosPatronalesInfo
        Try
            Dim strTableName As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so only its digits are placed in the text; for Id 42 the query is
            ' "Select * from <resolved table> where num_doc = 42".
            Dim strQuery As String = String.Format("Select * from {0} where num_doc = {1}", strTableName, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(strQuery, CONFIG.SystemConnectionString)
            Dim rgObjectItem As New CLS_RegistrosPatronalesInfo
            ' Only the first row is read; any further rows with the same num_doc are ignored.
            If Not (dt Is Nothing) AndAlso dt.Rows.Count > 0 Then


                ' Each column below follows the same pattern: a DBNull value becomes an empty
                ' string, and any other value is assigned as the DataTable holds it. IIf evaluates
                ' both branches before choosing, so the row lookup runs even for null columns. The
                ' chosen Object is converted at run time to the property's type.
                rgObjectItem.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                rgObjectItem.Clave = IIf(IsDBNull(dt.Rows(0)("cve13")), "", dt.Rows(0)("cve13"))
                rgObjectItem.Nombre = IIf(IsDBNull(dt.Rows(0)("txt8")), "", dt.Rows(0)("txt8"))
                rgObjectItem.GuiaMagnetica = IIf(IsDBNull(dt.Rows(0)("txt9")), "", dt.Rows(0)("txt9"))
                rgObjectItem.ZonaEconomica = IIf(IsDBNull(dt.Rows(0)("cve14")), "", dt.Rows(0)("cve14"))
                rgObjectItem.Clase = IIf(IsDBNull(dt.Rows(0)("txt329")), "", dt.Rows(0)("txt329"))
                rgObjectItem.RiesgodeTrabajo = IIf(IsDBNull(dt.Rows(0)("num156")), "", dt.Rows(0)("num156"))
                rgObjectItem.Actividad = IIf(IsDBNull(dt.Rows(0)("txt10")), "", dt.Rows(0)("txt10"))
                rgObjectItem.RepresentanteLegal = IIf(IsDBNull(dt.Rows(0)("txt11")), "", dt.Rows(0)("txt11"))
                rgObjectItem.OcupacionRepLegal = IIf(IsDBNull(dt.Rows(0)("txt319")), "", dt.Rows(0)("txt319"))
                rgObjectItem.Calle = IIf(IsDBNull(dt.Rows(0)("txt323")), "", dt.Rows(0)("txt323"))
                rgObjectItem.Colonia = IIf(IsDBNull(dt.Rows(0)("txt324")), "", dt.Rows(0)("txt324"))
                rgObjectItem.Poblacion = IIf(IsDBNull(dt.Rows(0)("txt320")), "", dt.Rows(0)("txt320"))
                rgObjectItem.Municipio = IIf(IsDBNull(dt.Rows(0)("txt321")), "", dt.Rows(0)("txt321"))
                rgObjectItem.Estado = IIf(IsDBNull(dt.Rows(0)("txt322")), "", dt.Rows(0)("txt322"))
                rgObjectItem.CodigoPostal = IIf(IsDBNull(dt.Rows(0)("num154")), "", dt.Rows(0)("num154"))
                rgObjectItem.RFC = IIf(IsDBNull(dt.Rows(0)("txt494")), "", dt.Rows(0)("txt494"))
                rgObjectItem.Telefono1 = IIf(IsDBNull(dt.Rows(0)("txt330")), "", dt.Rows(0)("txt330"))
                rgObjectItem.Telefono2 = IIf(IsDBNull(dt.Rows(0)("txt331")), "", dt.Rows(0)("txt331"))
                rgObjectItem.Telefono3 = IIf(IsDBNull(dt.Rows(0)("txt332")), "", dt.Rows(0)("txt332"))
                rgObjectItem.Refunica = IIf(IsDBNull(dt.Rows(0)("refunica")), "", dt.Rows(0)("refunica"))
            End If
            Return rgObjectItem
        Catch ex As Exception
            Dim ErrMsg As String
            ErrMsg = String.Format("CLS_RegistrosPatronalesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns for the record. Id is not part of the field list, so
    ''' the document number is not taken from the entity here.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_RegistrosPatronalesInfo) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                ' Each entry pairs a book column with an entity value and a FieldType tag. The
                ' column codes must stay aligned with those read in GetEntityObject, or saved
                ' values will come back in the wrong properties.
                Dim colFields As New List(Of CLS_FieldValues)
                With EntityObject
                    colFields.Add(New CLS_FieldValues("cve13", .Clave, FieldType.Key))
                    colFields.Add(New CLS_FieldValues("txt8", .Nombre, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt9", .GuiaMagnetica, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("cve14", .ZonaEconomica, FieldType.Key))
                    colFields.Add(New CLS_FieldValues("txt329", .Clase, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("num156", .RiesgodeTrabajo, FieldType.Number))
                    colFields.Add(New CLS_FieldValues("txt10", .Actividad, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt11", .RepresentanteLegal, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt319", .OcupacionRepLegal, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt323", .Calle, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt324", .Colonia, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt320", .Poblacion, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt321", .Municipio, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt322", .Estado, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("num154", .CodigoPostal, FieldType.Number))
                    colFields.Add(New CLS_FieldValues("txt494", .RFC, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt330", .Telefono1, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt331", .Telefono2, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt332", .Telefono3, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("refunica", .Refunica, FieldType.Number))

                End With
                ' The third argument is passed as Nothing; BookName and the system connection
                ' string decide where the fields are written.
                Return InsertinBook(BookName, colFields, Nothing, CONFIG.SystemConnectionString)
            Else
                ' The Catch below catches this throw, so the caller sees
                ' "CLS_RegistrosPatronalesDAL.Insert: No recibí el parámetro de Registros
                ' Patronales.".
                Throw New Exception("No recibí el parámetro de Registros Patronales.")
            End If
        Catch ex As Exception
            Dim ErrMsg As String
            ErrMsg = String.Format("CLS_RegistrosPatronalesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same twenty-entry field list as Insert, with identical column codes and types and
    ''' without Id, and returns the result of InsertinBook.
    ''' </summary>
    Public Function Update(EntityObject As CLS_RegistrosPatronalesInfo) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                Dim colFields As New List(Of CLS_FieldValues)
                With EntityObject
                    colFields.Add(New CLS_FieldValues("cve13", .Clave, FieldType.Key))
                    colFields.Add(New CLS_FieldValues("txt8", .Nombre, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt9", .GuiaMagnetica, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("cve14", .ZonaEconomica, FieldType.Key))
                    colFields.Add(New CLS_FieldValues("txt329", .Clase, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("num156", .RiesgodeTrabajo, FieldType.Number))
                    colFields.Add(New CLS_FieldValues("txt10", .Actividad, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt11", .RepresentanteLegal, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt319", .OcupacionRepLegal, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt323", .Calle, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt324", .Colonia, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt320", .Poblacion, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt321", .Municipio, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt322", .Estado, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("num154", .CodigoPostal, FieldType.Number))
                    colFields.Add(New CLS_FieldValues("txt494", .RFC, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt330", .Telefono1, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt331", .Telefono2, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("txt332", .Telefono3, FieldType.Text))
                    colFields.Add(New CLS_FieldValues("refunica", .Refunica, FieldType.Number))
                End With
                Return InsertinBook(BookName, colFields, Nothing, CONFIG.SystemConnectionString)
            Else
                ' A Nothing argument stops here, and the Catch below rethrows it with the Update
                ' prefix instead of the Insert one.
                Throw New Exception("No recibí el parámetro de Registros Patronales.")
            End If
        Catch ex As Exception
            Dim ErrMsg As String
            ErrMsg = String.Format("CLS_RegistrosPatronalesDAL.Update: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
    End Function

End Class
End Namespace
