' Reads and writes one employee record of the "ABC de Trabajadores" book, made of a header row
' plus detail rows, and runs lookup queries over the same header table. GetEntityObject turns the
' header row and its detail rows into a CLS_ABCTrabajadoresInfo with a Detalle list. Insert and
' Update go the other way, flattening that object into column/value/type triples that the eBOOK
' functions write under BookName. The column-to-property mapping is repeated in all three methods
' and must stay identical in each. The remaining methods build SQL text directly and hand it to
' SqlHelper.
Imports System.Text
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    ''' <summary>
    ''' Its only instance state is the connection string, and only GetTrabjadoresByBusines reads it.
    ''' Every other method uses CONFIG.SystemConnectionString, so it behaves the same on any
    ''' instance.
    ''' </summary>
    Public Class CLS_ABCTrabajadoresDAL
        ''' <summary>
        ''' Defaults to the system connection string, so the parameterless constructor leaves a
        ''' usable value.
        ''' </summary>
        Private m_ConnectionString As String = CONFIG.SystemConnectionString
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Con is typed Object but treated as text. Nothing, an empty string or whitespace-only
        ''' input falls back to the system connection string; anything else is converted with CType
        ''' and stored as is. For example, passing "  " keeps the system string.
        ''' </summary>
        Public Sub New(ByVal Con As Object)
            If String.IsNullOrWhiteSpace(Con) Then
                m_ConnectionString = CONFIG.SystemConnectionString
            Else
                m_ConnectionString = CType(Con, String)
            End If
        End Sub

        ''' <summary>
        ''' Setting this replaces the value read by GetTrabjadoresByBusines. There is no validation,
        ''' so Nothing or an empty string is stored as given.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal Value As String)
                m_ConnectionString = Value
            End Set
        End Property


        ''' <summary>
        ''' BookName is the key passed to the eBOOK functions, both for the table-name lookups and
        ''' for InsertinBook and UpdateinBook. Changing it points GetEntityObject, Insert, Update
        ''' and CreaFoto at a different book.
        ''' </summary>
        Public Const BookName As String = "ABC de Trabajadores"
        Public Const SubSetName As String = "SubSet-ABC de Trabajadores"
        ''' <summary>
        ''' The GetTrab queries use this literal name directly instead of looking it up through
        ''' BookName. If the lookup ever returned a different name, the read/write methods and those
        ''' queries would address different tables.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC77"
        Public Const DetailTableName As String = "dbDET77"

        ''' <summary>
        ''' Loads one document by its num_doc. The header query fills the scalar properties from the
        ''' first row only, and the detail query adds one CLS_ABCTrabajadoresDETInfo to Detalle per
        ''' row. When no header row matches, a fresh object with default property values is
        ''' returned, still carrying any detail rows found for that Id. Failures are rethrown as a
        ''' new Exception whose message is prefixed with the method name.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_ABCTrabajadoresInfo
            Try

                ' Table names are resolved from BookName on every call, so they follow whatever
                ' the book configuration holds rather than the constants above.
                Dim TABLE_ENC As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim TABLE_DET As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                ' Id is an Integer formatted straight into the text. For example, Id = 12 gives
                ' "Select * from <header table> where num_doc = 12".
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TABLE_ENC, Id), CONFIG.SystemConnectionString)
                Dim GarreVel As New CLS_ABCTrabajadoresInfo
                ' A Nothing table or zero rows skips the whole mapping, leaving every property at
                ' whatever the Info class's constructor sets.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf is a function, so both the DBNull test and the column read run on every
                    ' line. A column name missing from the table raises an error even when the
                    ' value would have been null. Null columns yield "", which is then converted
                    ' implicitly to the property's type.
                    GarreVel.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    GarreVel.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve107")), "", dt.Rows(0)("cve107"))
                    GarreVel.FechaIngreso = IIf(IsDBNull(dt.Rows(0)("fha90")), "", dt.Rows(0)("fha90"))
                    GarreVel.ApellidoPaterno = IIf(IsDBNull(dt.Rows(0)("txt91")), "", dt.Rows(0)("txt91"))
                    GarreVel.ApellidoMaterno = IIf(IsDBNull(dt.Rows(0)("txt92")), "", dt.Rows(0)("txt92"))
                    GarreVel.Nombre = IIf(IsDBNull(dt.Rows(0)("txt93")), "", dt.Rows(0)("txt93"))
                    GarreVel.Empresa = IIf(IsDBNull(dt.Rows(0)("cve340")), "", dt.Rows(0)("cve340"))
                    GarreVel.Sucursal = IIf(IsDBNull(dt.Rows(0)("cve111")), "", dt.Rows(0)("cve111"))
                    GarreVel.Puesto = IIf(IsDBNull(dt.Rows(0)("cve110")), "", dt.Rows(0)("cve110"))
                    GarreVel.Departamento = IIf(IsDBNull(dt.Rows(0)("cve109")), "", dt.Rows(0)("cve109"))
                    GarreVel.SueldoDiario = IIf(IsDBNull(dt.Rows(0)("num65")), "", dt.Rows(0)("num65"))
                    GarreVel.SueldoVariable = IIf(IsDBNull(dt.Rows(0)("num66")), "", dt.Rows(0)("num66"))
                    GarreVel.SueldoIntegrado = IIf(IsDBNull(dt.Rows(0)("num67")), "", dt.Rows(0)("num67"))
                    GarreVel.ImsseInfonavit = IIf(IsDBNull(dt.Rows(0)("num74")), "", dt.Rows(0)("num74"))
                    GarreVel.DatosdeNomina = IIf(IsDBNull(dt.Rows(0)("num75")), "", dt.Rows(0)("num75"))
                    GarreVel.DatosdeRH = IIf(IsDBNull(dt.Rows(0)("num76")), "", dt.Rows(0)("num76"))
                    GarreVel.DatosExtras = IIf(IsDBNull(dt.Rows(0)("num77")), "", dt.Rows(0)("num77"))
                    GarreVel.RegistrodeNotas = IIf(IsDBNull(dt.Rows(0)("num78")), "", dt.Rows(0)("num78"))
                    GarreVel.Reloj = IIf(IsDBNull(dt.Rows(0)("num79")), "", dt.Rows(0)("num79"))
                    GarreVel.Contratacion = IIf(IsDBNull(dt.Rows(0)("num80")), "", dt.Rows(0)("num80"))
                    GarreVel.ArchivodeFoto = IIf(IsDBNull(dt.Rows(0)("txt162")), "", dt.Rows(0)("txt162"))
                    GarreVel.DescripcionDep = IIf(IsDBNull(dt.Rows(0)("txt462")), "", dt.Rows(0)("txt462"))
                    GarreVel.DescripcionPuesto = IIf(IsDBNull(dt.Rows(0)("txt463")), "", dt.Rows(0)("txt463"))
                    GarreVel.DescripcionSucursal = IIf(IsDBNull(dt.Rows(0)("txt464")), "", dt.Rows(0)("txt464"))
                    GarreVel.TipoTrabajador = IIf(IsDBNull(dt.Rows(0)("cve329")), "", dt.Rows(0)("cve329"))
                    GarreVel.IntegradoInfonavit = IIf(IsDBNull(dt.Rows(0)("num273")), "", dt.Rows(0)("num273"))
                    GarreVel.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt545")), "", dt.Rows(0)("txt545"))
                    GarreVel.DescripcionEmpresa = IIf(IsDBNull(dt.Rows(0)("txt564")), "", dt.Rows(0)("txt564"))
                    GarreVel.Factor = IIf(IsDBNull(dt.Rows(0)("num316")), "", dt.Rows(0)("num316"))
                    GarreVel.Tipo = IIf(IsDBNull(dt.Rows(0)("cve330")), "", dt.Rows(0)("cve330"))
                    GarreVel.ClaveCentroCostos = IIf(IsDBNull(dt.Rows(0)("cve342")), "", dt.Rows(0)("cve342"))
                    GarreVel.DescripcionCentros = IIf(IsDBNull(dt.Rows(0)("txt568")), "", dt.Rows(0)("txt568"))
                    GarreVel.Activo = IIf(IsDBNull(dt.Rows(0)("cve343")), "", dt.Rows(0)("cve343"))
                    GarreVel.FechaAlta = IIf(IsDBNull(dt.Rows(0)("fha569")), "", dt.Rows(0)("fha569"))
                    GarreVel.NumerodeOficina = IIf(IsDBNull(dt.Rows(0)("num336")), "", dt.Rows(0)("num336"))
                    GarreVel.FechaInicioPension = IIf(IsDBNull(dt.Rows(0)("fha572")), "", dt.Rows(0)("fha572"))
                    GarreVel.Valor = IIf(IsDBNull(dt.Rows(0)("num337")), "", dt.Rows(0)("num337"))
                    GarreVel.FhaOtorgaPension = IIf(IsDBNull(dt.Rows(0)("fha573")), "", dt.Rows(0)("fha573"))
                    GarreVel.TipoPension = IIf(IsDBNull(dt.Rows(0)("num338")), "", dt.Rows(0)("num338"))
                    GarreVel.TratamientoPension = IIf(IsDBNull(dt.Rows(0)("num339")), "", dt.Rows(0)("num339"))
                    GarreVel.FechaBaja = IIf(IsDBNull(dt.Rows(0)("fha578")), "", dt.Rows(0)("fha578"))
                    ' These last three columns use plain names rather than the prefix-and-number
                    ' pattern of the others. They must exist in the header table or the IIf read
                    ' fails.
                    GarreVel.ANTIGUEDAD = IIf(IsDBNull(dt.Rows(0)("ANTIGUEDAD")), "", dt.Rows(0)("ANTIGUEDAD"))
                    GarreVel.SueldoMensual = IIf(IsDBNull(dt.Rows(0)("sueldo_mensual")), "", dt.Rows(0)("sueldo_mensual"))
                    GarreVel.REQUISICION = IIf(IsDBNull(dt.Rows(0)("REQUISICION")), "", dt.Rows(0)("REQUISICION"))

                End If

                ' The num_doc>0 condition means an Id of zero or below returns no detail rows,
                ' even if the header query matched a row. For example, Id = 0 leaves Detalle with
                ' no rows added here.
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", TABLE_DET, Id), CONFIG.SystemConnectionString)
                Dim DetalleDildera As List(Of CLS_ABCTrabajadoresDETInfo) = New List(Of CLS_ABCTrabajadoresDETInfo)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Each detail row becomes a new DETInfo appended to the header object's
                    ' Detalle list, in the order the rows come back. No ORDER BY is given, so that
                    ' order is whatever the server returns.
                    For Each reg As DataRow In dt.Rows
                        Dim x As CLS_ABCTrabajadoresDETInfo = New CLS_ABCTrabajadoresDETInfo
                        ' In the detail mapping null columns become 0, whereas the header mapping
                        ' above uses "".
                        x.Periodo = IIf(IsDBNull(reg("cve232")), 0, reg("cve232"))
                        x.Fecha = IIf(IsDBNull(reg("fha251")), 0, reg("fha251"))
                        x.Observaciones = IIf(IsDBNull(reg("txt252")), 0, reg("txt252"))
                        x.Percepciones = IIf(IsDBNull(reg("num123")), 0, reg("num123"))
                        x.DatosBase = IIf(IsDBNull(reg("num124")), 0, reg("num124"))
                        GarreVel.Detalle.Add(x)
                    Next
                End If
                ' Reached only after both queries succeed. An error in either one sends the caller
                ' the wrapped exception, never a partly filled object.
                Return GarreVel
            Catch ex As Exception
                ' The new Exception carries only the prefixed message text; the original
                ' exception's type and stack trace are not attached. The message is also written
                ' to the console before the rethrow.
                Dim msg As String = String.Format("CLS_ABCTrabajadoresDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


        ''' <summary>
        ''' Flattens the entity into one list of header triples (column name, value, field type) and
        ''' one list per detail row. Both go to InsertinBook under BookName, and its integer result
        ''' is returned unchanged. Id is not among the values sent. The column names here mirror
        ''' GetEntityObject's mapping.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_ABCTrabajadoresInfo) As Integer
            Try
                ' A Nothing argument is rejected before any list is built; the Catch below then
                ' rewraps it with the Insert prefix.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de ABC Trabajadores")
                ' The type tag follows the column prefix throughout: cve columns use fdtString,
                ' fha columns fdtNumeric, txt columns fdtTexto and num columns Numerico.
                ' ANTIGUEDAD and sueldo_mensual use Numerico, and REQUISICION uses fdtTexto.
                ' Update uses the same tags.
                Dim FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    FieldValues.Add(New CLS_FieldValues("cve107", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("fha90", .FechaIngreso, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                    FieldValues.Add(New CLS_FieldValues("txt91", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("txt92", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("txt93", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("cve340", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("cve111", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("cve110", .Puesto, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("cve109", .Departamento, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("num65", .SueldoDiario, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num66", .SueldoVariable, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num67", .SueldoIntegrado, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num74", .ImsseInfonavit, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num75", .DatosdeNomina, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num76", .DatosdeRH, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num77", .DatosExtras, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num78", .RegistrodeNotas, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num79", .Reloj, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num80", .Contratacion, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("txt162", .ArchivodeFoto, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("txt462", .DescripcionDep, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("txt463", .DescripcionPuesto, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("txt464", .DescripcionSucursal, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("cve329", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("num273", .IntegradoInfonavit, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("txt545", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("txt564", .DescripcionEmpresa, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("num316", .Factor, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("cve330", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("cve342", .ClaveCentroCostos, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("txt568", .DescripcionCentros, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    FieldValues.Add(New CLS_FieldValues("cve343", .Activo, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                    FieldValues.Add(New CLS_FieldValues("fha569", .FechaAlta, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                    FieldValues.Add(New CLS_FieldValues("num336", .NumerodeOficina, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("fha572", .FechaInicioPension, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                    FieldValues.Add(New CLS_FieldValues("num337", .Valor, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("fha573", .FhaOtorgaPension, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                    FieldValues.Add(New CLS_FieldValues("num338", .TipoPension, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("num339", .TratamientoPension, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("fha578", .FechaBaja, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                    FieldValues.Add(New CLS_FieldValues("ANTIGUEDAD", .ANTIGUEDAD, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("sueldo_mensual", .SueldoMensual, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New CLS_FieldValues("REQUISICION", .REQUISICION, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                End With

                ' Builds one inner list per detail item. An empty Detalle yields an empty outer
                ' list. A Detalle of Nothing raises when enumerated, and the Catch rewraps that
                ' error.
                Dim DetailValues As New List(Of List(Of CLS_FieldValues))
                For Each d As CLS_ABCTrabajadoresDETInfo In EntityObject.Detalle
                    Dim FieldValuesDet As New List(Of CLS_FieldValues)
                    With d
                        ' These five detail columns and their type tags are the same as in Update;
                        ' keep the two lists aligned.
                        FieldValuesDet.Add(New CLS_FieldValues("cve232", .Periodo, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValuesDet.Add(New CLS_FieldValues("fha251", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                        FieldValuesDet.Add(New CLS_FieldValues("txt252", .Observaciones, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValuesDet.Add(New CLS_FieldValues("num123", .Percepciones, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValuesDet.Add(New CLS_FieldValues("num124", .DatosBase, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    End With
                    DetailValues.Add(FieldValuesDet)
                Next

                ' All header and detail values travel in this single call, so whether they are
                ' stored together depends on InsertinBook.
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValues, DetailValues, CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Same wrapping as GetEntityObject, with the Insert prefix, so a console line
                ' shows which method failed.
                Dim msg As String = String.Format("CLS_ABCTrabajadoresDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Does the same flattening as Insert, but calls UpdateinBook and passes EntityObject.Id
        ''' alongside the values; its integer result is returned. Every header column and every
        ''' detail row is always sent. So an object loaded with GetEntityObject, partly changed and
        ''' passed back resends all its other values exactly as loaded.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_ABCTrabajadoresInfo) As Integer
            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de ABC Trabajadores.")
                With EntityObject

                    Dim FieldValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        FieldValues.Add(New CLS_FieldValues("cve107", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("fha90", .FechaIngreso, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                        FieldValues.Add(New CLS_FieldValues("txt91", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("txt92", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("txt93", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("cve340", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("cve111", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("cve110", .Puesto, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("cve109", .Departamento, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("num65", .SueldoDiario, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num66", .SueldoVariable, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num67", .SueldoIntegrado, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num74", .ImsseInfonavit, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num75", .DatosdeNomina, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num76", .DatosdeRH, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num77", .DatosExtras, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num78", .RegistrodeNotas, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num79", .Reloj, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num80", .Contratacion, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("txt162", .ArchivodeFoto, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("txt462", .DescripcionDep, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("txt463", .DescripcionPuesto, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("txt464", .DescripcionSucursal, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("cve329", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("num273", .IntegradoInfonavit, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("txt545", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("txt564", .DescripcionEmpresa, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("num316", .Factor, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("cve330", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("cve342", .ClaveCentroCostos, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("txt568", .DescripcionCentros, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                        FieldValues.Add(New CLS_FieldValues("cve343", .Activo, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                        FieldValues.Add(New CLS_FieldValues("fha569", .FechaAlta, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                        FieldValues.Add(New CLS_FieldValues("num336", .NumerodeOficina, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("fha572", .FechaInicioPension, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                        FieldValues.Add(New CLS_FieldValues("num337", .Valor, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("fha573", .FhaOtorgaPension, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                        FieldValues.Add(New CLS_FieldValues("num338", .TipoPension, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("num339", .TratamientoPension, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("fha578", .FechaBaja, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                        FieldValues.Add(New CLS_FieldValues("ANTIGUEDAD", .ANTIGUEDAD, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("sueldo_mensual", .SueldoMensual, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        FieldValues.Add(New CLS_FieldValues("REQUISICION", .REQUISICION, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                    End With

                    Dim DetailValues As New List(Of List(Of CLS_FieldValues))
                    For Each d As CLS_ABCTrabajadoresDETInfo In EntityObject.Detalle
                        Dim FieldValuesDet As New List(Of CLS_FieldValues)
                        With d
                            FieldValuesDet.Add(New CLS_FieldValues("cve232", .Periodo, eBOOK.DataLayer.ModEnums.FieldType.fdtString))
                            FieldValuesDet.Add(New CLS_FieldValues("fha251", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.fdtNumeric))
                            FieldValuesDet.Add(New CLS_FieldValues("txt252", .Observaciones, eBOOK.DataLayer.ModEnums.FieldType.fdtTexto))
                            FieldValuesDet.Add(New CLS_FieldValues("num123", .Percepciones, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                            FieldValuesDet.Add(New CLS_FieldValues("num124", .DatosBase, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        End With
                        DetailValues.Add(FieldValuesDet)
                    Next

                    ' Id is read from the entity at this point. An entity that was never loaded
                    ' passes its default Id through unchanged.
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValues, DetailValues, EntityObject.Id, CONFIG.SystemConnectionString)
                End With
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ABCTrabajadoresDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Ensures the header table has a FOTO column of type IMAGE, adding it only when
        ''' information_schema shows it is missing. Once the column exists, calling this again does
        ''' nothing. There is no Try here, so any database error propagates as is. True is returned
        ''' only after the command has run.
        ''' </summary>
        Public Function CreaFoto() As Boolean
            Dim TABLE_ENC As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' The text joins two parts. For a table T it reads: IF NOT EXISTS (SELECT column_name
            ' FROM information_schema.columns WHERE table_name = 'T' AND column_name = 'FOTO'),
            ' then a CRLF, then ALTER TABLE T ADD FOTO IMAGE. The IF guards only the ALTER
            ' statement after it.
            Dim strSQL As String = String.Format("IF NOT EXISTS (SELECT column_name FROM information_schema.columns WHERE table_name = '{1}' AND column_name = 'FOTO') {0}", vbCrLf, TABLE_ENC) & String.Format("ALTER TABLE {0} ADD FOTO IMAGE", TABLE_ENC)
            SqlHelper.ExecuteNonQuery(strSQL, CONFIG.SystemConnectionString)
            Return True
        End Function
        ''' <summary>
        ''' Returns the basic data of the employee whose cve107 equals NumEmployee, plus one text
        ''' column from each of four joined tables. All joins are INNER. An employee whose cve111,
        ''' cve109, cve110 or cve340 has no matching row in its joined table is therefore left out,
        ''' giving an empty DataTable.
        ''' </summary>
        Public Function GetTrabDataBasic(ByVal NumEmployee As String) As DataTable
            Try
                Dim strSQL As New StringBuilder
                strSQL.AppendLine("SELECT ")
                ' txt93 is selected as is, so it can come back as DBNull. Every other column is
                ' wrapped in ISNULL and comes back as '' when null, and its alias keeps the
                ' original column name for readers of the DataTable.
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "txt93")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "txt91")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "txt92")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve340")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve111")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve109")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve110")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "fha569")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "fha90")
                ' The joined tables are named literally here and in the JOIN clauses below, not
                ' looked up through BookName.
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", "dbENC102", "txt204")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", "dbENC7", "txt576")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", "dbENC2", "txt2")
                strSQL.AppendFormat("ISNULL({0}.{1},'') AS {1} ", "dbENC5", "txt6")
                strSQL.AppendFormat("FROM {0} ", HeaderTableName)
                strSQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC7", "cve16", HeaderTableName, "cve111")
                strSQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC2", "cve3", HeaderTableName, "cve109")
                strSQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC5", "cve10", HeaderTableName, "cve110")
                strSQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC102", "cve153", HeaderTableName, "cve340")
                ' NumEmployee is compared as a quoted string with each single quote doubled. For
                ' example, A'1 becomes 'A''1'.
                strSQL.AppendFormat("WHERE {0}.{1} = '{2}'", HeaderTableName, "cve107", Replace(NumEmployee, "'", "''"))
                Return SqlHelper.ExecuteDatatable(strSQL.ToString, CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Only the message survives the rethrow. Unlike the methods above, no prefix is
                ' added and nothing is written to the console.
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Lists the employees a login may see, together with every column of the header table and
        ''' the joined table. The whole batch runs as one command: it creates #PERFILES, fills it
        ''' from sp_GRL_GetPerfilUsuario_ for the login, then filters the header so six keys must
        ''' each appear among that login's claves for their letter. No return type is declared, so
        ''' the DataTable comes back typed as Object.
        ''' </summary>
        Public Function GetTrabjadoresByBusinesAndUser(ByVal Business As String, ByVal Login As String)
            Try
                Dim strSQL As New StringBuilder
                ' The temp table's shape (TIPO up to 5 characters, CLAVE up to 20) must accept the
                ' columns the stored procedure returns, in order, or the INSERT ... EXEC fails.
                strSQL.AppendLine("CREATE TABLE #PERFILES(TIPO nvarchar(5),CLAVE nvarchar(20)) ")
                strSQL.AppendLine("INSERT INTO #PERFILES ")
                ' The login is quoted with single quotes doubled. No newline is appended, so the
                ' trailing space alone separates this statement from the SELECT that follows.
                strSQL.AppendFormat("EXEC sp_GRL_GetPerfilUsuario_ '{0}' ", Replace(Login, "'", "''"))

                strSQL.AppendLine("SELECT ")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "cve107")
                ' NOMBRE_C is txt91, txt92 and txt93 joined by single spaces, with each null part
                ' replaced by ''. For example, 'A', NULL, 'B' gives "A  B" with two spaces.
                strSQL.AppendFormat("ISNULL({0}.{1},'') + ' '+ISNULL({0}.{2},'') +' '+ISNULL({0}.{3},'') AS NOMBRE_C, ", HeaderTableName, "txt91", "txt92", "txt93")
                strSQL.AppendLine("* ")
                strSQL.AppendFormat("FROM {0} ", HeaderTableName)
                ' dbENC73 rows are matched on Num_Doc equal to the header's num75, the
                ' DatosdeNomina property. Employees with no match there drop out.
                strSQL.AppendFormat("INNER JOIN DBENC73 ON {0}.{1} = {2}.{3} ", "dbENC73", "Num_Doc", HeaderTableName, "num75")
                strSQL.AppendLine("WHERE ")
                ' The letters E, S, D, P and F filter the header columns cve340, cve111, cve109,
                ' cve110 and cve329; N filters cve116 of dbENC73. The conditions are ANDed, so a
                ' login whose profile has no rows for any one letter sees no employees at all.
                strSQL.AppendFormat("{0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'E') ", HeaderTableName, "cve340")
                strSQL.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'S') ", HeaderTableName, "cve111")
                strSQL.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'D') ", HeaderTableName, "cve109")
                strSQL.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'P') ", HeaderTableName, "cve110")
                strSQL.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'F') ", HeaderTableName, "cve329")
                strSQL.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'N') ", "dbENC73", "cve116")
                strSQL.AppendFormat("ORDER BY {0}.{1} ", HeaderTableName, "cve107")
                Return SqlHelper.ExecuteDatatable(strSQL.ToString, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Lists the key and full name (the same NOMBRE_C concatenation as above) of the employees
        ''' whose cve340 equals Business, ordered by cve107. It is the only method that reads the
        ''' instance connection string, so it follows whatever the constructor or the
        ''' ConnectionString setter stored. Like the method above, it returns the DataTable typed as
        ''' Object.
        ''' </summary>
        Public Function GetTrabjadoresByBusines(ByVal Business As String)
            Try
                Dim strSQL As New StringBuilder
                strSQL.AppendLine("SELECT ")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "cve107")
                strSQL.AppendFormat("ISNULL({0}.{1},'') + ' '+ISNULL({0}.{2},'') +' '+ISNULL({0}.{3},'') AS NOMBRE_C ", HeaderTableName, "txt91", "txt92", "txt93")
                strSQL.AppendFormat("FROM {0} ", HeaderTableName)
                strSQL.AppendLine("WHERE ")
                ' Business is quoted with single quotes doubled and compared with plain equality,
                ' not LIKE. A partial key therefore matches nothing.
                strSQL.AppendFormat("{0}.{1} = '{2}' ", HeaderTableName, "cve340", Replace(Business, "'", "''"))
                strSQL.AppendFormat("ORDER BY {0}.{1} ", HeaderTableName, "cve107")
                Return SqlHelper.ExecuteDatatable(strSQL.ToString, m_ConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

    End Class

End Namespace
