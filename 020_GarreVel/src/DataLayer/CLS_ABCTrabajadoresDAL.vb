' Loads, saves and queries worker records kept as one header row per document plus detail rows,
' converting between database rows and CLS_ABCTrabajadoresInfo objects. GetEntityObject looks up
' the header and detail table names from BookName, reads one header row by num_doc and then its
' detail rows into the entity. Insert and Update turn the entity into lists of column, value and
' type entries and pass them to the shared book routines in Functions, which do the actual write.
' The other methods build SQL text by hand against the fixed table name constants: one adds a
' photo column, one fetches a single worker with lookup descriptions, and two list a company's
' workers, one of them also filtered by the user's profile. All methods except
' GetTrabjadoresByBusines connect through CONFIG.SystemConnectionString.
Imports GarreVel.EntityObjects
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
''' <summary>
''' Data access for the worker book. An instance holds only a connection string, so the methods
''' share no other state and can be called in any order.
''' </summary>
Public Class CLS_ABCTrabajadoresDAL

#Region "Atributos"
    ''' <summary>
    ''' Filled by the constructors or by the ConnectionString property. Of the methods shown, only
    ''' GetTrabjadoresByBusines reads it; every other method connects through
    ''' CONFIG.SystemConnectionString.
    ''' </summary>
    Private m_ConnectionString As String
    'Libro
    Public Const BookName As String = "ABC de Trabajadores"
    'Nombre de Subconjunto en el XML de configuracion.
    Public Const SubSetName As String = "SubSet-ABC de Trabajadores"
    ' Constantes de la tabla
    Public Const HeaderTableName As String = "dbENC77"
    ''' <summary>
    ''' Together with HeaderTableName, these are fixed physical table names used by the hand-built
    ''' queries further down. GetEntityObject, CreaFoto, Insert and Update instead resolve their
    ''' table names or write through BookName.
    ''' </summary>
    Public Const DetailTableName As String = "dbDET77"
#End Region

#Region "Constructores"

    ''' <summary>
    ''' Starts with the system-wide connection string from configuration.
    ''' </summary>
    Public Sub New()
        Me.m_ConnectionString = CONFIG.SystemConnectionString
    End Sub

    ''' <summary>
    ''' Con is an Object, so it is converted to String before the blank check. Nothing, "" or "   "
    ''' all fall back to the configured connection string, and any other value is stored as given.
    ''' </summary>
    Public Sub New(ByVal Con As Object)
        If String.IsNullOrWhiteSpace(Con) Then
            Me.m_ConnectionString = CONFIG.SystemConnectionString
        Else
            Me.m_ConnectionString = Con
        End If
    End Sub

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Changing this value affects only GetTrabjadoresByBusines, because the other methods ignore
    ''' the instance connection string.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return Me.m_ConnectionString
        End Get
        Set(ByVal value As String)
            Me.m_ConnectionString = value
        End Set
    End Property

#End Region

#Region "Metodos"

#Region "Publicos"

    ''' <summary>
    ''' Builds one worker entity from the header row whose num_doc equals Id, then appends each
    ''' detail row with the same num_doc to its Detalle list. When no header row matches, it still
    ''' returns a new, unfilled entity, along with any detail rows found. Because Id is an Integer,
    ''' it goes into the SQL text as a plain number.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ABCTrabajadoresInfo

#Region "Variables"

        Dim Header, Detail, Sql As String
        Dim dtHea, dtDet As DataTable
        Dim objHea As CLS_ABCTrabajadoresInfo
        Dim dtDetail As List(Of CLS_ABCTrabajadoresDETInfo)
        Dim dato As CLS_ABCTrabajadoresDETInfo

#End Region

        Try

            'Nombre de tabla
            Header = Functions.GetHeaderTableName(CLS_ABCTrabajadoresDAL.BookName, CONFIG.SystemConnectionString)
            ' Both table names come from the book registry keyed by BookName, not from the
            ' HeaderTableName and DetailTableName constants.
            Detail = Functions.GetDetailTableName(CLS_ABCTrabajadoresDAL.BookName, CONFIG.SystemConnectionString)
            'HEADER
            Sql = String.Format("Select * from {0} where num_doc = {1}", Header, Id)
            'Valor de tabla
            dtHea = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
            'Objeto
            objHea = New CLS_ABCTrabajadoresInfo
            'Valiadar si hay o no datos
            If Not dtHea Is Nothing AndAlso dtHea.Rows.Count > 0 Then

                ' IIf evaluates both branches. Reading Rows(0) twice is fine here because the row
                ' count was checked first. A DBNull column is replaced with an empty string before
                ' it is assigned to the property.
                With objHea
                    ' Num_Doc is the document key. It is the value the WHERE clause matched, and
                    ' Update later sends it back as obje.Id.
                    .Id = IIf(IsDBNull(dtHea.Rows(0)("Num_Doc")), "", dtHea.Rows(0)("Num_Doc"))
                    .ClaveTrabajador = IIf(IsDBNull(dtHea.Rows(0)("cve107")), "", dtHea.Rows(0)("cve107"))
                    .FechaIngreso = IIf(IsDBNull(dtHea.Rows(0)("fha90")), "", dtHea.Rows(0)("fha90"))
                    .ApellidoPaterno = IIf(IsDBNull(dtHea.Rows(0)("txt91")), "", dtHea.Rows(0)("txt91"))
                    .ApellidoMaterno = IIf(IsDBNull(dtHea.Rows(0)("txt92")), "", dtHea.Rows(0)("txt92"))
                    .Nombre = IIf(IsDBNull(dtHea.Rows(0)("txt93")), "", dtHea.Rows(0)("txt93"))
                    .Empresa = IIf(IsDBNull(dtHea.Rows(0)("cve340")), "", dtHea.Rows(0)("cve340"))
                    .Sucursal = IIf(IsDBNull(dtHea.Rows(0)("cve111")), "", dtHea.Rows(0)("cve111"))
                    .Puesto = IIf(IsDBNull(dtHea.Rows(0)("cve110")), "", dtHea.Rows(0)("cve110"))
                    .Departamento = IIf(IsDBNull(dtHea.Rows(0)("cve109")), "", dtHea.Rows(0)("cve109"))
                    .SueldoDiario = IIf(IsDBNull(dtHea.Rows(0)("num65")), "", dtHea.Rows(0)("num65"))
                    .SueldoVariable = IIf(IsDBNull(dtHea.Rows(0)("num66")), "", dtHea.Rows(0)("num66"))
                    .SueldoIntegrado = IIf(IsDBNull(dtHea.Rows(0)("num67")), "", dtHea.Rows(0)("num67"))
                    .ImsseInfonavit = IIf(IsDBNull(dtHea.Rows(0)("num74")), "", dtHea.Rows(0)("num74"))
                    .DatosdeNomina = IIf(IsDBNull(dtHea.Rows(0)("num75")), "", dtHea.Rows(0)("num75"))
                    .DatosdeRH = IIf(IsDBNull(dtHea.Rows(0)("num76")), "", dtHea.Rows(0)("num76"))
                    .DatosExtras = IIf(IsDBNull(dtHea.Rows(0)("num77")), "", dtHea.Rows(0)("num77"))
                    .RegistrodeNotas = IIf(IsDBNull(dtHea.Rows(0)("num78")), "", dtHea.Rows(0)("num78"))
                    .Reloj = IIf(IsDBNull(dtHea.Rows(0)("num79")), "", dtHea.Rows(0)("num79"))
                    .Contratacion = IIf(IsDBNull(dtHea.Rows(0)("num80")), "", dtHea.Rows(0)("num80"))
                    .ArchivodeFoto = IIf(IsDBNull(dtHea.Rows(0)("txt162")), "", dtHea.Rows(0)("txt162"))
                    .DescripcionDep = IIf(IsDBNull(dtHea.Rows(0)("txt462")), "", dtHea.Rows(0)("txt462"))
                    .DescripcionPuesto = IIf(IsDBNull(dtHea.Rows(0)("txt463")), "", dtHea.Rows(0)("txt463"))
                    .DescripcionSucursal = IIf(IsDBNull(dtHea.Rows(0)("txt464")), "", dtHea.Rows(0)("txt464"))
                    .TipoTrabajador = IIf(IsDBNull(dtHea.Rows(0)("cve329")), "", dtHea.Rows(0)("cve329"))
                    .IntegradoInfonavit = IIf(IsDBNull(dtHea.Rows(0)("num273")), "", dtHea.Rows(0)("num273"))
                    .Descripcion = IIf(IsDBNull(dtHea.Rows(0)("txt545")), "", dtHea.Rows(0)("txt545"))
                    .DescripcionEmpresa = IIf(IsDBNull(dtHea.Rows(0)("txt564")), "", dtHea.Rows(0)("txt564"))
                    .Factor = IIf(IsDBNull(dtHea.Rows(0)("num316")), "", dtHea.Rows(0)("num316"))
                    .Tipo = IIf(IsDBNull(dtHea.Rows(0)("cve330")), "", dtHea.Rows(0)("cve330"))
                    .ClaveCentroCostos = IIf(IsDBNull(dtHea.Rows(0)("cve342")), "", dtHea.Rows(0)("cve342"))
                    .DescripcionCentros = IIf(IsDBNull(dtHea.Rows(0)("txt568")), "", dtHea.Rows(0)("txt568"))
                    .Activo = IIf(IsDBNull(dtHea.Rows(0)("cve343")), "", dtHea.Rows(0)("cve343"))
                    .FechaAlta = IIf(IsDBNull(dtHea.Rows(0)("fha569")), "", dtHea.Rows(0)("fha569"))
                    .NumerodeOficina = IIf(IsDBNull(dtHea.Rows(0)("num336")), "", dtHea.Rows(0)("num336"))
                    .FechaInicioPension = IIf(IsDBNull(dtHea.Rows(0)("fha572")), "", dtHea.Rows(0)("fha572"))
                    .Valor = IIf(IsDBNull(dtHea.Rows(0)("num337")), "", dtHea.Rows(0)("num337"))
                    .FhaOtorgaPension = IIf(IsDBNull(dtHea.Rows(0)("fha573")), "", dtHea.Rows(0)("fha573"))
                    .TipoPension = IIf(IsDBNull(dtHea.Rows(0)("num338")), "", dtHea.Rows(0)("num338"))
                    .TratamientoPension = IIf(IsDBNull(dtHea.Rows(0)("num339")), "", dtHea.Rows(0)("num339"))
                    .FechaBaja = IIf(IsDBNull(dtHea.Rows(0)("fha578")), "", dtHea.Rows(0)("fha578"))
                    .ANTIGUEDAD = IIf(IsDBNull(dtHea.Rows(0)("ANTIGUEDAD")), "", dtHea.Rows(0)("ANTIGUEDAD"))
                    .SueldoMensual = IIf(IsDBNull(dtHea.Rows(0)("sueldo_mensual")), "", dtHea.Rows(0)("sueldo_mensual"))
                    .REQUISICION = IIf(IsDBNull(dtHea.Rows(0)("REQUISICION")), "", dtHea.Rows(0)("REQUISICION"))
                End With

            End If

            'DETALLES
            'Instruccion
            Sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", Detail, Id)
            'Datatable
            dtHea = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
            'Inicializacion de nuevo objeto
            dtDetail = New List(Of CLS_ABCTrabajadoresDETInfo)
            'Valiadar si hay o no datos
            If Not dtHea Is Nothing AndAlso dtHea.Rows.Count > 0 Then

                ' The detail query also requires num_doc > 0, so an Id of 0 or below never loads
                ' details, even when the header query found a row.
                For Each dtRow As DataRow In dtHea.Rows

                    dato = New CLS_ABCTrabajadoresDETInfo
                    With dato
                        ' A null period becomes the number 0, and CStr turns it into the string
                        ' "0". Observaciones gets the same treatment below, so a null note reads
                        ' as "0", not as an empty string.
                        .Periodo = CStr(IIf(IsDBNull(dtRow("cve232")), 0, dtRow("cve232")))
                        ' A null detail date becomes Date.MinValue, and null amounts in the next
                        ' lines become 0.0. Callers cannot tell these defaults apart from stored
                        ' zeros.
                        .Fecha = CDate(IIf(IsDBNull(dtRow("fha251")), Date.MinValue, dtRow("fha251")))
                        .Observaciones = CStr(IIf(IsDBNull(dtRow("txt252")), 0, dtRow("txt252")))
                        .Percepciones = CDbl(IIf(IsDBNull(dtRow("num123")), 0, dtRow("num123")))
                        .DatosBase = CDbl(IIf(IsDBNull(dtRow("num124")), 0, dtRow("num124")))
                    End With
                    objHea.Detalle.Add(dato)

                Next

            End If 'Detalle.

            ' The header fields and the details have both been loaded by this point. A missing
            ' header is not treated as an error.
            Return objHea

        Catch ex As Exception
            ' The failure is logged to the console and rethrown as a new Exception. Only the
            ' message text, prefixed with the method name, carries over, so the original exception
            ' type and stack trace are lost.
            Dim Desc As String = String.Format("CLS_ABCTrabajadoresDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Desc)
            Throw New Exception(Desc)
        End Try

    End Function

    ''' <summary>
    ''' Turns the entity into one list of header columns and a list of detail rows, then lets
    ''' Functions.InsertinBook write them into the book named by BookName. The method returns that
    ''' routine's integer result.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ABCTrabajadoresInfo) As Integer

#Region "Variables"

        Dim obje As CLS_ABCTrabajadoresInfo
        Dim FieldValues As List(Of CLS_FieldValues)
        Dim FieldDetail As List(Of List(Of CLS_FieldValues))
        Dim FielvaluesRowDetail As List(Of CLS_FieldValues)
        Dim ObjeEnc As CLS_ABCTrabajadoresInfo
        Dim ObjDet As CLS_ABCTrabajadoresDETInfo

#End Region

        Try

            ' A Nothing argument throws inside the Try, so the caller receives
            ' "CLS_ABCTrabajadoresDAL.Insert: No recibí el parámetro de ABC Trabajadores".
            If Not EntityObject Is Nothing Then

                obje = EntityObject

                'Encabezado
                FieldValues = New List(Of CLS_FieldValues)


                ObjeEnc = EntityObject

                ' Each entry pairs a physical column with an entity property and a FieldType tag.
                ' The columns are the same ones GetEntityObject reads, except Num_Doc, which is
                ' never sent. Adding a field means changing GetEntityObject, Insert and Update
                ' together.
                FieldValues.Add(New CLS_FieldValues("cve107", ObjeEnc.ClaveTrabajador, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("fha90", ObjeEnc.FechaIngreso, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("txt91", ObjeEnc.ApellidoPaterno, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt92", ObjeEnc.ApellidoMaterno, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt93", ObjeEnc.Nombre, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("cve340", ObjeEnc.Empresa, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve111", ObjeEnc.Sucursal, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve110", ObjeEnc.Puesto, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve109", ObjeEnc.Departamento, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("num65", ObjeEnc.SueldoDiario, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num66", ObjeEnc.SueldoVariable, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num67", ObjeEnc.SueldoIntegrado, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num74", ObjeEnc.ImsseInfonavit, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num75", ObjeEnc.DatosdeNomina, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num76", ObjeEnc.DatosdeRH, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num77", ObjeEnc.DatosExtras, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num78", ObjeEnc.RegistrodeNotas, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num79", ObjeEnc.Reloj, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num80", ObjeEnc.Contratacion, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("txt162", ObjeEnc.ArchivodeFoto, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt462", ObjeEnc.DescripcionDep, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt463", ObjeEnc.DescripcionPuesto, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt464", ObjeEnc.DescripcionSucursal, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("cve329", ObjeEnc.TipoTrabajador, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("num273", ObjeEnc.IntegradoInfonavit, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("txt545", ObjeEnc.Descripcion, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt564", ObjeEnc.DescripcionEmpresa, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("num316", ObjeEnc.Factor, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("cve330", ObjeEnc.Tipo, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve342", ObjeEnc.ClaveCentroCostos, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("txt568", ObjeEnc.DescripcionCentros, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("cve343", ObjeEnc.Activo, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("fha569", ObjeEnc.FechaAlta, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("num336", ObjeEnc.NumerodeOficina, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("fha572", ObjeEnc.FechaInicioPension, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("num337", ObjeEnc.Valor, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("fha573", ObjeEnc.FhaOtorgaPension, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("num338", ObjeEnc.TipoPension, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num339", ObjeEnc.TratamientoPension, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("fha578", ObjeEnc.FechaBaja, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("ANTIGUEDAD", ObjeEnc.ANTIGUEDAD, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("sueldo_mensual", ObjeEnc.SueldoMensual, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("REQUISICION", ObjeEnc.REQUISICION, FieldType.texto))

                'Detalle
                FieldDetail = New List(Of List(Of CLS_FieldValues))
                ' Each detail becomes its own inner list of five column entries. For example, an
                ' entity with three details produces FieldDetail with three lists of five entries
                ' each, and an empty Detalle produces an empty outer list.
                For Each ObjDet In EntityObject.Detalle
                    FielvaluesRowDetail = New List(Of CLS_FieldValues)

                    With ObjDet
                        FielvaluesRowDetail.Add(New CLS_FieldValues("cve232", .Periodo, FieldType.cadena))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("fha251", .Fecha, FieldType.fecha))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("txt252", .Observaciones, FieldType.texto))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("num123", .Percepciones, FieldType.numerico))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("num124", .DatosBase, FieldType.numerico))
                    End With

                    ' The outer list keeps the order of Detalle, so rows reach InsertinBook in the
                    ' entity's order.
                    FieldDetail.Add(FielvaluesRowDetail)
                Next

                'Insercion,
                'recibe el nombre del libro, los valores de los campos y los detalles
                Return Functions.InsertinBook(CLS_ABCTrabajadoresDAL.BookName, FieldValues, FieldDetail, CONFIG.SystemConnectionString)

            Else
                Throw New Exception("No recibí el parámetro de ABC Trabajadores")
            End If

        Catch ex As Exception
            Dim Desc As String = String.Format("CLS_ABCTrabajadoresDAL.Insert: {0}", ex.Message)
            Console.WriteLine(Desc)
            Throw New Exception(Desc)
        End Try

    End Function

    ''' <summary>
    ''' Builds the same header and detail lists as Insert, then calls Functions.UpdateinBook with
    ''' obje.Id to identify which document to overwrite. The method returns that routine's integer
    ''' result.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ABCTrabajadoresInfo) As Integer

#Region "Variables"

        Dim obje As CLS_ABCTrabajadoresInfo
        Dim FieldValues As List(Of CLS_FieldValues)
        Dim FieldDetail As List(Of List(Of CLS_FieldValues))
        Dim FielvaluesRowDetail As List(Of CLS_FieldValues)
        Dim ObjeEnc As CLS_ABCTrabajadoresInfo
        Dim ObjDet As CLS_ABCTrabajadoresDETInfo

#End Region

        Try

            ' As in Insert, a Nothing argument ends up as an exception whose message begins
            ' "CLS_ABCTrabajadoresDAL.Update: ".
            If Not EntityObject Is Nothing Then

                obje = EntityObject

                'Encabezado
                FieldValues = New List(Of CLS_FieldValues)


                ObjeEnc = EntityObject

                ' This list must stay column-for-column in step with Insert, because both feed the
                ' same book definition.
                FieldValues.Add(New CLS_FieldValues("cve107", ObjeEnc.ClaveTrabajador, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("fha90", ObjeEnc.FechaIngreso, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("txt91", ObjeEnc.ApellidoPaterno, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt92", ObjeEnc.ApellidoMaterno, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt93", ObjeEnc.Nombre, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("cve340", ObjeEnc.Empresa, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve111", ObjeEnc.Sucursal, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve110", ObjeEnc.Puesto, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve109", ObjeEnc.Departamento, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("num65", ObjeEnc.SueldoDiario, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num66", ObjeEnc.SueldoVariable, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num67", ObjeEnc.SueldoIntegrado, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num74", ObjeEnc.ImsseInfonavit, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num75", ObjeEnc.DatosdeNomina, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num76", ObjeEnc.DatosdeRH, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num77", ObjeEnc.DatosExtras, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num78", ObjeEnc.RegistrodeNotas, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num79", ObjeEnc.Reloj, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num80", ObjeEnc.Contratacion, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("txt162", ObjeEnc.ArchivodeFoto, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt462", ObjeEnc.DescripcionDep, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt463", ObjeEnc.DescripcionPuesto, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt464", ObjeEnc.DescripcionSucursal, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("cve329", ObjeEnc.TipoTrabajador, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("num273", ObjeEnc.IntegradoInfonavit, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("txt545", ObjeEnc.Descripcion, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("txt564", ObjeEnc.DescripcionEmpresa, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("num316", ObjeEnc.Factor, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("cve330", ObjeEnc.Tipo, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("cve342", ObjeEnc.ClaveCentroCostos, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("txt568", ObjeEnc.DescripcionCentros, FieldType.texto))
                FieldValues.Add(New CLS_FieldValues("cve343", ObjeEnc.Activo, FieldType.cadena))
                FieldValues.Add(New CLS_FieldValues("fha569", ObjeEnc.FechaAlta, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("num336", ObjeEnc.NumerodeOficina, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("fha572", ObjeEnc.FechaInicioPension, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("num337", ObjeEnc.Valor, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("fha573", ObjeEnc.FhaOtorgaPension, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("num338", ObjeEnc.TipoPension, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("num339", ObjeEnc.TratamientoPension, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("fha578", ObjeEnc.FechaBaja, FieldType.fecha))
                FieldValues.Add(New CLS_FieldValues("ANTIGUEDAD", ObjeEnc.ANTIGUEDAD, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("sueldo_mensual", ObjeEnc.SueldoMensual, FieldType.numerico))
                FieldValues.Add(New CLS_FieldValues("REQUISICION", ObjeEnc.REQUISICION, FieldType.texto))

                'Detalle
                FieldDetail = New List(Of List(Of CLS_FieldValues))
                ' The full current Detalle list is sent. The shared routine decides how the stored
                ' detail rows are replaced.
                For Each ObjDet In EntityObject.Detalle
                    FielvaluesRowDetail = New List(Of CLS_FieldValues)

                    With ObjDet
                        FielvaluesRowDetail.Add(New CLS_FieldValues("cve232", .Periodo, FieldType.cadena))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("fha251", .Fecha, FieldType.fecha))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("txt252", .Observaciones, FieldType.texto))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("num123", .Percepciones, FieldType.numerico))
                        FielvaluesRowDetail.Add(New CLS_FieldValues("num124", .DatosBase, FieldType.numerico))
                    End With

                    FieldDetail.Add(FielvaluesRowDetail)
                Next

                ' The document key is passed separately here because the header field list does
                ' not contain Num_Doc.
                Return Functions.UpdateinBook(CLS_ABCTrabajadoresDAL.BookName, FieldValues, FieldDetail, obje.Id, CONFIG.SystemConnectionString)

            Else
                Throw New Exception("No recibí el parámetro de ABC Trabajadores.")
            End If

        Catch ex As Exception
            Dim Desc As String = String.Format("CLS_ABCTrabajadoresDAL.Update: {0}", ex.Message)
            Console.WriteLine(Desc)
            Throw New Exception(Desc)
        End Try

    End Function

#Region "Prueba"
    ''' <summary>
    ''' Adds a FOTO column of type IMAGE to the header table only when information_schema shows it
    ''' is missing, so repeated calls leave the table unchanged. There is no Try block, so database
    ''' errors reach the caller directly, and True is returned only after the statement has run.
    ''' </summary>
    Public Function CreaFoto() As Boolean
        Dim sqlCampo As String

        sqlCampo = Functions.GetHeaderTableName(CLS_ABCTrabajadoresDAL.BookName, CONFIG.SystemConnectionString)

        ' Placeholder {1} is the table name and {0} is a line break. For a table T the batch reads
        ' IF NOT EXISTS (... table_name = 'T' AND column_name = 'FOTO'), then a new line, then
        ' ALTER TABLE T ADD FOTO IMAGE.
        Dim sSQL As String = String.Format("IF NOT EXISTS (SELECT column_name FROM information_schema.columns WHERE table_name = '{1}' AND column_name = 'FOTO') {0}", vbCrLf, sqlCampo)
        sSQL += String.Format("ALTER TABLE {0} ADD FOTO IMAGE", sqlCampo)

        SqlHelper.ExecuteNonQuery(sSQL, CONFIG.SystemConnectionString)

        Return True
    End Function

    ''' <summary>
    ''' Returns the name, organisation keys, dates and lookup descriptions for the worker whose
    ''' cve107 equals NumEmployee. It queries the fixed table dbENC77 and joins it to four lookup
    ''' tables.
    ''' </summary>
    Public Function GetTrabDataBasic(ByVal NumEmployee As String) As DataTable
        Try
            Dim sbSql As New StringBuilder
            sbSql.AppendLine("SELECT ")
            ' Unlike the other selected columns, txt93 is not wrapped in ISNULL, so it can come
            ' back as DBNull.
            sbSql.AppendFormat("{0}.{1},", HeaderTableName, "txt93")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "txt91")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "txt92")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve340")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve111")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve109")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "cve110")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "fha569")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", HeaderTableName, "fha90")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", "dbENC102", "txt204")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", "dbENC7", "txt576")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1}, ", "dbENC2", "txt2")
            sbSql.AppendFormat("ISNULL({0}.{1},'') AS {1} ", "dbENC5", "txt6")


            sbSql.AppendFormat("FROM {0} ", HeaderTableName)
            ' These are INNER JOINs, so a worker whose branch, department, position or company key
            ' has no match in its lookup table produces no row at all.
            sbSql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC7", "cve16", HeaderTableName, "cve111")
            sbSql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC2", "cve3", HeaderTableName, "cve109")
            sbSql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC5", "cve10", HeaderTableName, "cve110")
            sbSql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC102", "cve153", HeaderTableName, "cve340")
            ' Single quotes are doubled before the value goes into the literal. For example, A'1
            ' becomes 'A''1'.
            sbSql.AppendFormat("WHERE {0}.{1} = '{2}'", HeaderTableName, "cve107", Replace(NumEmployee, "'", "''"))

            Return SqlHelper.ExecuteDatatable(sbSql.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            ' Only the message text is kept when the exception is rethrown.
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Lists the workers of one company that also fall inside the profile of the given login. The
    ''' method has no As clause, so it returns Object, which at runtime is the filled DataTable.
    ''' </summary>
    Public Function GetTrabjadoresByBusinesAndUser(ByVal Business As String, ByVal Login As String)
        Try
            Dim sbSql As New StringBuilder
            'Filtro por departamentos y sucursal
            sbSql.AppendLine("CREATE TABLE #PERFILES(TIPO nvarchar(5),CLAVE nvarchar(20)) ")
            ' The temporary table is filled from the stored procedure's result set, which must
            ' return TIPO and CLAVE columns in that order. Login has its quotes doubled first.
            sbSql.AppendLine("INSERT INTO #PERFILES ")
            sbSql.AppendFormat("EXEC sp_GRL_GetPerfilUsuario_ '{0}' ", Replace(Login, "'", "''"))

            sbSql.AppendLine("SELECT ")
            sbSql.AppendFormat("{0}.{1},", HeaderTableName, "cve107")
            ' NOMBRE_C joins txt91, txt92 and txt93 with single spaces, and a NULL part becomes an
            ' empty string. For example, Ruiz, NULL and Ana give "Ruiz  Ana", with two spaces.
            sbSql.AppendFormat("ISNULL({0}.{1},'') + ' '+ISNULL({0}.{2},'') +' '+ISNULL({0}.{3},'') AS NOMBRE_C, ", HeaderTableName, "txt91", "txt92", "txt93")
            sbSql.AppendLine("* ")
            sbSql.AppendFormat("FROM {0} ", HeaderTableName)
            ' Joins each worker to dbENC73 through num75. SELECT * then returns the columns of
            ' both tables after cve107 and NOMBRE_C.
            sbSql.AppendFormat("INNER JOIN DBENC73 ON {0}.{1} = {2}.{3} ", "dbENC73", "Num_Doc", HeaderTableName, "num75")
            sbSql.AppendLine("WHERE ")
            ' Each filter requires the worker's key to appear in the profile under its type
            ' letter: E, S, D, P, F, and N for the dbENC73 key. If the profile has no entries for
            ' any one letter, the result is empty.
            sbSql.AppendFormat("{0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'E') ", HeaderTableName, "cve340")
            sbSql.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'S') ", HeaderTableName, "cve111")
            sbSql.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'D') ", HeaderTableName, "cve109")
            sbSql.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'P') ", HeaderTableName, "cve110")
            sbSql.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'F') ", HeaderTableName, "cve329")

            sbSql.AppendFormat("AND {0}.{1} IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'N') ", "dbENC73", "cve116")
            ' The company is passed as a SQL parameter rather than written into the text. It must
            ' also appear among the profile's E keys to return rows.
            sbSql.AppendFormat("AND {0}.{1} = @Business ", HeaderTableName, "cve340")

            sbSql.AppendFormat("ORDER BY {0}.{1} ", HeaderTableName, "cve107")

            ' The temporary table exists only within this connection's session, and the batch
            ' creates it again on every call.
            Using Cn As New System.Data.SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                Using Cmd As New System.Data.SqlClient.SqlCommand(sbSql.ToString, Cn)
                    ' CommandTimeout is in seconds, so this query may run for close to three hours
                    ' before it times out.
                    Cmd.CommandTimeout = 9999
                    Cmd.Parameters.AddWithValue("@Business", Business)
                    Dim Tabla As New DataTable
                    Using Da As New System.Data.SqlClient.SqlDataAdapter(Cmd)
                        Da.Fill(Tabla)
                    End Using
                    Return Tabla
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists cve107 and NOMBRE_C for every worker whose company key equals Business, ordered by
    ''' cve107. The method returns Object because it has no As clause.
    ''' </summary>
    Public Function GetTrabjadoresByBusines(ByVal Business As String)
        Try
            Dim sbSql As New StringBuilder
            'Busqueda 1 a 1
            sbSql.AppendLine("SELECT ")
            sbSql.AppendFormat("{0}.{1},", HeaderTableName, "cve107")
            sbSql.AppendFormat("ISNULL({0}.{1},'') + ' '+ISNULL({0}.{2},'') +' '+ISNULL({0}.{3},'') AS NOMBRE_C ", HeaderTableName, "txt91", "txt92", "txt93")
            sbSql.AppendFormat("FROM {0} ", HeaderTableName)
            sbSql.AppendLine("WHERE ")
            ' Business is written into the literal with its quotes doubled. For example, X'Y
            ' becomes 'X''Y'.
            sbSql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableName, "cve340", Replace(Business, "'", "''"))
            sbSql.AppendFormat("ORDER BY {0}.{1} ", HeaderTableName, "cve107")

            ' This is the only method that uses the instance connection string. It passes 9999 as
            ' the timeout.
            Return SqlHelper.ExecuteDatatable(sbSql.ToString, m_ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region
#End Region

End Class
End Namespace
