' Reads and writes one human-resources record stored as a header row of the "Datos de Rec Humanos"
' book. GetEntityObject looks up the book's header table, selects the row whose num_doc equals the
' given Id and copies Num_Doc plus 24 coded columns into a CLS_DatosRecHumanosInfo. Insert and
' Update carry the same 24 properties the other way, pairing each with its column code in a
' CLS_FieldValues list that the eBOOK layer writes. The column codes in the three methods must
' stay aligned, or a value written under one code is read back into a different property. All
' three methods report failures by printing to the console and throwing a new Exception whose
' message names the method.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
Public Class CLS_DatosRecHumanosDAL
    ''' <summary>
    ''' BookName is the key the eBOOK functions use to find the book; GetEntityObject, Insert and
    ''' Update all pass it, so changing it points every call at a different book.
    ''' </summary>
    Public Const BookName As String = "Datos de Rec Humanos"
    Public Const SubSetName As String = "SubSet-Datos de Rec Humanos"
    ''' <summary>
    ''' GetEntityObject does not read this constant: it declares a local of the same name that
    ''' shadows it and holds the table name looked up from BookName.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC76"
    Public Const DetailTableName As String = "dbDET76"

    ''' <summary>
    ''' In every case that does not throw, this returns a new CLS_DatosRecHumanosInfo. When the
    ''' query yields no table or no rows, the object comes back with its default property values
    ''' instead of Nothing, so a null check cannot detect a missing record.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_DatosRecHumanosInfo
        Try
            Dim cadQuery As String
            Dim dt As DataTable
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so it goes into the SQL text as plain digits; for Id 42 the WHERE
            ' clause reads num_doc = 42.
            cadQuery = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dt = SqlHelper.ExecuteDatatable(cadQuery, CONFIG.SystemConnectionString)

            Dim oEntityObject As New CLS_DatosRecHumanosInfo
            If Not dt Is Nothing Then
                ' Only the first row is copied; any further rows with the same num_doc are
                ' ignored.
                If dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing, which here only means reading
                    ' the column twice; a DBNull column yields an empty string for the text
                    ' properties.
                    oEntityObject.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                    oEntityObject.Calle = IIf(IsDBNull(dt.Rows(0).Item("txt134")), "", dt.Rows(0).Item("txt134"))
                    oEntityObject.Numero = IIf(IsDBNull(dt.Rows(0).Item("txt135")), "", dt.Rows(0).Item("txt135"))
                    oEntityObject.Colonia = IIf(IsDBNull(dt.Rows(0).Item("txt136")), "", dt.Rows(0).Item("txt136"))
                    oEntityObject.MunicipiooDel = IIf(IsDBNull(dt.Rows(0).Item("txt137")), "", dt.Rows(0).Item("txt137"))
                    oEntityObject.Estado = IIf(IsDBNull(dt.Rows(0).Item("txt138")), "", dt.Rows(0).Item("txt138"))
                    oEntityObject.Telefono1 = IIf(IsDBNull(dt.Rows(0).Item("txt139")), "", dt.Rows(0).Item("txt139"))
                    oEntityObject.Telefono2 = IIf(IsDBNull(dt.Rows(0).Item("txt140")), "", dt.Rows(0).Item("txt140"))
                    oEntityObject.Telefono3 = IIf(IsDBNull(dt.Rows(0).Item("txt141")), "", dt.Rows(0).Item("txt141"))
                    oEntityObject.Direccion = IIf(IsDBNull(dt.Rows(0).Item("txt142")), "", dt.Rows(0).Item("txt142"))
                    oEntityObject.Sexo = IIf(IsDBNull(dt.Rows(0).Item("txt143")), "", dt.Rows(0).Item("txt143"))
                    oEntityObject.EstadoCivil = IIf(IsDBNull(dt.Rows(0).Item("txt144")), "", dt.Rows(0).Item("txt144"))
                    oEntityObject.Escolaridad = IIf(IsDBNull(dt.Rows(0).Item("txt145")), "", dt.Rows(0).Item("txt145"))
                    ' The date, CP (num81) and estadonivel columns fall back to Nothing rather
                    ' than an empty string, matching the Date and Numeric types they are written
                    ' with in Insert and Update.
                    oEntityObject.FechaNacimiento = IIf(IsDBNull(dt.Rows(0).Item("fha146")), Nothing, dt.Rows(0).Item("fha146"))
                    oEntityObject.LugarNacimiento = IIf(IsDBNull(dt.Rows(0).Item("txt147")), "", dt.Rows(0).Item("txt147"))
                    oEntityObject.NombrePadre = IIf(IsDBNull(dt.Rows(0).Item("txt148")), "", dt.Rows(0).Item("txt148"))
                    oEntityObject.NombreMadre = IIf(IsDBNull(dt.Rows(0).Item("txt149")), "", dt.Rows(0).Item("txt149"))
                    oEntityObject.Nota = IIf(IsDBNull(dt.Rows(0).Item("txt152")), "", dt.Rows(0).Item("txt152"))
                    oEntityObject.CP = IIf(IsDBNull(dt.Rows(0).Item("num81")), Nothing, dt.Rows(0).Item("num81"))
                    oEntityObject.Nacionalidad = IIf(IsDBNull(dt.Rows(0).Item("txt488")), "", dt.Rows(0).Item("txt488"))
                    ' cve271 and cve_instituto are written with FieldType.Catalogic in Insert and
                    ' Update, but here they are read back as plain values with an empty string for
                    ' null.
                    oEntityObject.EntidadFederativa = IIf(IsDBNull(dt.Rows(0).Item("cve271")), "", dt.Rows(0).Item("cve271"))
                    oEntityObject.Carrera = IIf(IsDBNull(dt.Rows(0).Item("txt586")), "", dt.Rows(0).Item("txt586"))
                    oEntityObject.Localidad = IIf(IsDBNull(dt.Rows(0).Item("localidad")), "", dt.Rows(0).Item("localidad"))
                    oEntityObject.ClaveInstituto = IIf(IsDBNull(dt.Rows(0).Item("cve_instituto")), "", dt.Rows(0).Item("cve_instituto"))
                    oEntityObject.EstadoNivel = IIf(IsDBNull(dt.Rows(0).Item("estadonivel")), Nothing, dt.Rows(0).Item("estadonivel"))
                End If
            End If

            Return oEntityObject
        Catch ex As Exception
            ' The new exception carries only the prefixed message. For a failing query, the caller
            ' sees CLS_DatosRecHumanosDAL.GetEntityObject: followed by the original message, and
            ' the same text has already been printed to the console.
            Dim cadMessage As String = String.Format("CLS_DatosRecHumanosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(cadMessage)
            Throw New Exception(cadMessage)
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer InsertinBook gives back. .Id is not in the field list, so the record
    ''' number is not taken from the entity.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_DatosRecHumanosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    ' Each CLS_FieldValues pairs a column code with a property value; the
                    ' three-argument form marks the Date, Numeric and Catalogic columns, and every
                    ' text column uses the two-argument form.
                    Dim FieldValuesCollection As New List(Of CLS_FieldValues)
                    With EntityObject
                        FieldValuesCollection.Add(New CLS_FieldValues("txt134", .Calle))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt135", .Numero))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt136", .Colonia))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt137", .MunicipiooDel))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt138", .Estado))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt139", .Telefono1))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt140", .Telefono2))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt141", .Telefono3))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt142", .Direccion))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt143", .Sexo))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt144", .EstadoCivil))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt145", .Escolaridad))
                        FieldValuesCollection.Add(New CLS_FieldValues("fha146", .FechaNacimiento, FieldType.Date))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt147", .LugarNacimiento))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt148", .NombrePadre))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt149", .NombreMadre))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt152", .Nota))
                        FieldValuesCollection.Add(New CLS_FieldValues("num81", .CP, FieldType.Numeric))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt488", .Nacionalidad))
                        FieldValuesCollection.Add(New CLS_FieldValues("cve271", .EntidadFederativa, FieldType.Catalogic))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt586", .Carrera))
                        FieldValuesCollection.Add(New CLS_FieldValues("localidad", .Localidad))
                        FieldValuesCollection.Add(New CLS_FieldValues("cve_instituto", .ClaveInstituto, FieldType.Catalogic))
                        FieldValuesCollection.Add(New CLS_FieldValues("estadonivel", .EstadoNivel, FieldType.Numeric))

                    End With
                    ' The empty second argument leaves that optional parameter of InsertinBook at
                    ' its default.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValuesCollection,, CONFIG.SystemConnectionString)
                End With
            Else
                ' This is raised inside the Try, so the Catch below wraps it; a Nothing argument
                ' surfaces as CLS_DatosRecHumanosDAL.Insert: No recibí el parámetro de
                ' DatosRecHumanos.
                Throw New Exception("No recibí el parámetro de DatosRecHumanos.")
            End If

        Catch ex As Exception
            Dim cadMessage As String = String.Format("CLS_DatosRecHumanosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(cadMessage)
            Throw New Exception(cadMessage)
        End Try
    End Function

    ''' <summary>
    ''' The list here matches Insert pair for pair and goes to UpdateinBook for the record chosen
    ''' by .Id.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_DatosRecHumanosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim FieldValuesCollection As New List(Of CLS_FieldValues)
                    With EntityObject
                        FieldValuesCollection.Add(New CLS_FieldValues("txt134", .Calle))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt135", .Numero))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt136", .Colonia))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt137", .MunicipiooDel))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt138", .Estado))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt139", .Telefono1))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt140", .Telefono2))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt141", .Telefono3))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt142", .Direccion))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt143", .Sexo))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt144", .EstadoCivil))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt145", .Escolaridad))
                        FieldValuesCollection.Add(New CLS_FieldValues("fha146", .FechaNacimiento, FieldType.Date))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt147", .LugarNacimiento))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt148", .NombrePadre))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt149", .NombreMadre))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt152", .Nota))
                        FieldValuesCollection.Add(New CLS_FieldValues("num81", .CP, FieldType.Numeric))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt488", .Nacionalidad))
                        FieldValuesCollection.Add(New CLS_FieldValues("cve271", .EntidadFederativa, FieldType.Catalogic))
                        FieldValuesCollection.Add(New CLS_FieldValues("txt586", .Carrera))
                        FieldValuesCollection.Add(New CLS_FieldValues("localidad", .Localidad))
                        FieldValuesCollection.Add(New CLS_FieldValues("cve_instituto", .ClaveInstituto, FieldType.Catalogic))
                        FieldValuesCollection.Add(New CLS_FieldValues("estadonivel", .EstadoNivel, FieldType.Numeric))
                    End With
                    ' The inner With has already ended, so the outer With block is what binds .Id
                    ' to EntityObject.Id here; the third argument is passed as Nothing.
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValuesCollection, Nothing, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                ' As in Insert, the Catch wraps this, so the caller sees the message prefixed with
                ' CLS_DatosRecHumanosDAL.Update:.
                Throw New Exception("No recibí el parámetro de DatosRecHumanos.")
            End If

        Catch ex As Exception
            Dim cadMessage As String = String.Format("CLS_DatosRecHumanosDAL.Update: {0}", ex.Message)
            Console.WriteLine(cadMessage)
            Throw New Exception(cadMessage)
        End Try
    End Function
End Class
End Namespace
