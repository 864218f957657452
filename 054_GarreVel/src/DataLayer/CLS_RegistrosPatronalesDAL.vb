' Reads and writes employer registration records stored as a book of header rows whose columns
' have opaque names such as cve13, txt8 and num156. GetEntityObject resolves the header table
' through Functions using BookName, fetches the row whose num_doc matches, and copies each column
' into a CLS_RegistrosPatronalesInfo. Insert and Update turn an entity into the same ordered list
' of column, value and field type triples, then hand that list to Functions.InsertinBook with the
' system connection string. Every method logs failures to the console and rethrows a new exception
' that keeps only the prefixed message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_RegistrosPatronalesDAL


    ''' <summary>
    ''' Key passed to every Functions call in this class, so renaming it changes which book is read
    ''' and written.
    ''' </summary>
    Public Const BookName As String = "registros patronales"
    Public Const SubSetName As String = "SubSet-registros patronales"
    ''' <summary>
    ''' GetEntityObject asks Functions for the header table name at run time rather than reading
    ''' this constant.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC128"
    Public Const DetailTableName As String = "dbDET128"

    ''' <summary>
    ''' Returns a new, unfilled entity when no row matches, so callers get a default object rather
    ''' than Nothing on a missing Id.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_RegistrosPatronalesInfo
        Try
            Dim headerTable As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is an Integer, so the formatted value holds only an optional sign and digits,
            ' e.g. Id 42 gives "where num_doc = 42".
            Dim sql = String.Format("Select * from {0} where num_doc = {1}", headerTable, Id)
            Dim tabla = SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
            Dim entidad As New CLS_RegistrosPatronalesInfo
            With tabla
                ' Only the first row is read; if num_doc matched several rows, the others are
                ' ignored.
                If (tabla IsNot Nothing AndAlso tabla.Rows.Count > 0) Then
                    ' Each DBNull column becomes String.Empty before it is assigned to the
                    ' property. IIf evaluates both branches, which is harmless here because both
                    ' only read the same existing column.
                    entidad.Id = IIf(IsDBNull(tabla.Rows(0).Item("Num_Doc")), String.Empty, tabla.Rows(0).Item("Num_Doc"))
                    entidad.Clave = IIf(IsDBNull(tabla.Rows(0).Item("cve13")), String.Empty, tabla.Rows(0).Item("cve13"))
                    entidad.Nombre = IIf(IsDBNull(tabla.Rows(0).Item("txt8")), String.Empty, tabla.Rows(0).Item("txt8"))
                    entidad.GuiaMagnetica = IIf(IsDBNull(tabla.Rows(0).Item("txt9")), String.Empty, tabla.Rows(0).Item("txt9"))
                    entidad.ZonaEconomica = IIf(IsDBNull(tabla.Rows(0).Item("cve14")), String.Empty, tabla.Rows(0).Item("cve14"))
                    entidad.Clase = IIf(IsDBNull(tabla.Rows(0).Item("txt329")), String.Empty, tabla.Rows(0).Item("txt329"))
                    ' num156 and num154 are numeric columns, yet their DBNull fallback is also
                    ' String.Empty, so the result depends on how the property converts an empty
                    ' string.
                    entidad.RiesgodeTrabajo = IIf(IsDBNull(tabla.Rows(0).Item("num156")), String.Empty, tabla.Rows(0).Item("num156"))
                    entidad.Actividad = IIf(IsDBNull(tabla.Rows(0).Item("txt10")), String.Empty, tabla.Rows(0).Item("txt10"))
                    entidad.RepresentanteLegal = IIf(IsDBNull(tabla.Rows(0).Item("txt11")), String.Empty, tabla.Rows(0).Item("txt11"))
                    entidad.OcupacionRepLegal = IIf(IsDBNull(tabla.Rows(0).Item("txt319")), String.Empty, tabla.Rows(0).Item("txt319"))
                    entidad.Calle = IIf(IsDBNull(tabla.Rows(0).Item("txt323")), String.Empty, tabla.Rows(0).Item("txt323"))
                    entidad.Colonia = IIf(IsDBNull(tabla.Rows(0).Item("txt324")), String.Empty, tabla.Rows(0).Item("txt324"))
                    entidad.Poblacion = IIf(IsDBNull(tabla.Rows(0).Item("txt320")), String.Empty, tabla.Rows(0).Item("txt320"))
                    entidad.Municipio = IIf(IsDBNull(tabla.Rows(0).Item("txt321")), String.Empty, tabla.Rows(0).Item("txt321"))
                    entidad.Estado = IIf(IsDBNull(tabla.Rows(0).Item("txt322")), String.Empty, tabla.Rows(0).Item("txt322"))
                    entidad.CodigoPostal = IIf(IsDBNull(tabla.Rows(0).Item("num154")), String.Empty, tabla.Rows(0).Item("num154"))
                    entidad.RFC = IIf(IsDBNull(tabla.Rows(0).Item("txt494")), String.Empty, tabla.Rows(0).Item("txt494"))
                    entidad.Telefono1 = IIf(IsDBNull(tabla.Rows(0).Item("txt330")), String.Empty, tabla.Rows(0).Item("txt330"))
                    entidad.Telefono2 = IIf(IsDBNull(tabla.Rows(0).Item("txt331")), String.Empty, tabla.Rows(0).Item("txt331"))
                    entidad.Telefono3 = IIf(IsDBNull(tabla.Rows(0).Item("txt332")), String.Empty, tabla.Rows(0).Item("txt332"))
                    entidad.Refunica = IIf(IsDBNull(tabla.Rows(0).Item("refunica")), String.Empty, tabla.Rows(0).Item("refunica"))
                End If
            End With
            Return entidad
        Catch ex As Exception
            Dim msg = String.Format("CLS_RegistrosPatronalesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Functions.InsertinBook returns for the new record.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_RegistrosPatronalesInfo) As Integer
        Try
            ' A Nothing entity throws inside the Try, so the caller sees
            ' "CLS_RegistrosPatronalesDAL.Insert: No recibí el parámetro de Registros Patronales."
            If (EntityObject IsNot Nothing) Then
                Dim cx As New List(Of CLS_FieldValues)
                With EntityObject

                    ' The field type follows the column prefix: cve columns are Key, txt columns
                    ' are Text, num columns are Numeric. refunica is also sent as Numeric. Num_Doc
                    ' is not in the list.
                    cx.Add(New CLS_FieldValues("cve13", .Clave, ModEnums.FieldType.Key))
                    cx.Add(New CLS_FieldValues("txt8", .Nombre, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt9", .GuiaMagnetica, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("cve14", .ZonaEconomica, ModEnums.FieldType.Key))
                    cx.Add(New CLS_FieldValues("txt329", .Clase, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("num156", .RiesgodeTrabajo, ModEnums.FieldType.Numeric))
                    cx.Add(New CLS_FieldValues("txt10", .Actividad, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt11", .RepresentanteLegal, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt319", .OcupacionRepLegal, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt323", .Calle, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt324", .Colonia, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt320", .Poblacion, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt321", .Municipio, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt322", .Estado, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("num154", .CodigoPostal, ModEnums.FieldType.Numeric))
                    cx.Add(New CLS_FieldValues("txt494", .RFC, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt330", .Telefono1, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt331", .Telefono2, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt332", .Telefono3, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("refunica", .Refunica, ModEnums.FieldType.Numeric))

                End With
                ' The third argument is Nothing; Update passes the same values in the same call.
                Return Functions.InsertinBook(BookName, cx, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Registros Patronales.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_RegistrosPatronalesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds exactly the list Insert builds, column for column, so a column added to one method
    ''' must be added to the other and to GetEntityObject to keep reads and writes matched.
    ''' </summary>
    Public Function Update(EntityObject As CLS_RegistrosPatronalesInfo) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                Dim cx As New List(Of CLS_FieldValues)
                With EntityObject

                    cx.Add(New CLS_FieldValues("cve13", .Clave, ModEnums.FieldType.Key))
                    cx.Add(New CLS_FieldValues("txt8", .Nombre, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt9", .GuiaMagnetica, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("cve14", .ZonaEconomica, ModEnums.FieldType.Key))
                    cx.Add(New CLS_FieldValues("txt329", .Clase, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("num156", .RiesgodeTrabajo, ModEnums.FieldType.Numeric))
                    cx.Add(New CLS_FieldValues("txt10", .Actividad, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt11", .RepresentanteLegal, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt319", .OcupacionRepLegal, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt323", .Calle, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt324", .Colonia, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt320", .Poblacion, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt321", .Municipio, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt322", .Estado, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("num154", .CodigoPostal, ModEnums.FieldType.Numeric))
                    cx.Add(New CLS_FieldValues("txt494", .RFC, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt330", .Telefono1, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt331", .Telefono2, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("txt332", .Telefono3, ModEnums.FieldType.Text))
                    cx.Add(New CLS_FieldValues("refunica", .Refunica, ModEnums.FieldType.Numeric))

                End With
                ' The entity's Id is not placed in the list, so the call receives only the column
                ' values and the book name.
                Return Functions.InsertinBook(BookName, cx, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Registros Patronales.")
            End If
        Catch ex As Exception
            ' The message carries the Insert prefix, so console logs from Update and Insert read
            ' the same and cannot be told apart by prefix.
            Dim msg = String.Format("CLS_RegistrosPatronalesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
