' Loads, inserts and updates records of the book named "ABC de Trabajadores", each stored as one
' header row plus any number of detail rows, and can add a FOTO picture column to the header
' table. GetEntityObject asks eBOOK.DataLayer.Functions for the book's real table names, runs two
' SELECTs and copies the columns into a CLS_ABCTrabajadoresInfo with a list of
' CLS_ABCTrabajadoresDETInfo. Insert and Update go the other way: each property becomes a
' CLS_FieldValues triple of column name, value and field type, and the header and detail lists go
' to InsertinBook or UpdateinBook. All methods share BookName and the system connection string
' from [GLOBAL].CONFIG. The three data methods wrap any failure in a new Exception prefixed with
' the method name, while CreaFoto lets errors propagate unchanged.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA

Namespace Zalbeno.DataLayer
''' <summary>
''' Stateless data-access class: it holds only constants, so one instance can serve any number of
''' calls, and each call opens its own round trips through DataAccess.SqlHelper.
''' </summary>
Public Class CLS_ABCTrabajadoresDAL


  ''' <summary>
  ''' Key passed to every table-name lookup and to InsertinBook/UpdateinBook, so changing it points
  ''' every method at a different book.
  ''' </summary>
  Public Const BookName As String = "ABC de Trabajadores"
  Public Const SubSetName As String = "SubSet-ABC de Trabajadores"
  ''' <summary>
  ''' In GetEntityObject and CreaFoto, local variables of the same name shadow these two constants,
  ''' so those methods use whatever table names the lookup returns for BookName rather than these
  ''' literals.
  ''' </summary>
  Public Const HeaderTableName As String = "dbENC77"
  Public Const DetailTableName As String = "dbDET77"

  ''' <summary>
  ''' Builds the entity for document number Id from the header table and its detail rows. When no
  ''' header row matches, it returns a new entity with only its default property values, plus any
  ''' detail rows that match.
  ''' </summary>
  Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_ABCTrabajadoresInfo

    Try

      ' Both names are resolved again on every call, which costs two lookups before either SELECT
      ' runs.
      Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
      Dim DetailTableName As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

      Dim cSQL As String
      Dim dt As DataTable

      ' Id is an Integer, so it is formatted as plain digits; for example, Id 15 gives "Select *
      ' from <header> where num_doc = 15".
      cSQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
      dt = DataAccess.SqlHelper.ExecuteDatatable(cSQL, [GLOBAL].CONFIG.SystemConnectionString)
      ' Created before the row check so the method always returns an object, never Nothing, even
      ' when the header query finds nothing.
      Dim EntityObject As New EntityObjects.CLS_ABCTrabajadoresInfo
      ' Only the first returned row is read; if several header rows share the same num_doc, the
      ' others are ignored.
      If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
        ' IIf evaluates both branches, so Item is read even for null columns, and a column absent
        ' from the table raises an exception that the Catch below rewraps. A DBNull value becomes
        ' an empty string before assignment, so what a missing value turns into depends on the
        ' target property's type.
        EntityObject.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
        EntityObject.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve107")), "", dt.Rows(0).Item("cve107"))
        EntityObject.FechaIngreso = IIf(IsDBNull(dt.Rows(0).Item("fha90")), "", dt.Rows(0).Item("fha90"))
        EntityObject.ApellidoPaterno = IIf(IsDBNull(dt.Rows(0).Item("txt91")), "", dt.Rows(0).Item("txt91"))
        EntityObject.ApellidoMaterno = IIf(IsDBNull(dt.Rows(0).Item("txt92")), "", dt.Rows(0).Item("txt92"))
        EntityObject.Nombre = IIf(IsDBNull(dt.Rows(0).Item("txt93")), "", dt.Rows(0).Item("txt93"))
        EntityObject.Empresa = IIf(IsDBNull(dt.Rows(0).Item("cve340")), "", dt.Rows(0).Item("cve340"))
        EntityObject.Sucursal = IIf(IsDBNull(dt.Rows(0).Item("cve111")), "", dt.Rows(0).Item("cve111"))
        EntityObject.Puesto = IIf(IsDBNull(dt.Rows(0).Item("cve110")), "", dt.Rows(0).Item("cve110"))
        EntityObject.Departamento = IIf(IsDBNull(dt.Rows(0).Item("cve109")), "", dt.Rows(0).Item("cve109"))
        ' The num-prefixed columns get the same empty-string substitute as text columns, so a null
        ' amount arrives as "" and is converted by the property assignment, not read as zero here.
        EntityObject.SueldoDiario = IIf(IsDBNull(dt.Rows(0).Item("num65")), "", dt.Rows(0).Item("num65"))
        EntityObject.SueldoVariable = IIf(IsDBNull(dt.Rows(0).Item("num66")), "", dt.Rows(0).Item("num66"))
        EntityObject.SueldoIntegrado = IIf(IsDBNull(dt.Rows(0).Item("num67")), "", dt.Rows(0).Item("num67"))
        EntityObject.ImsseInfonavit = IIf(IsDBNull(dt.Rows(0).Item("num74")), "", dt.Rows(0).Item("num74"))
        EntityObject.DatosdeNomina = IIf(IsDBNull(dt.Rows(0).Item("num75")), "", dt.Rows(0).Item("num75"))
        EntityObject.DatosdeRH = IIf(IsDBNull(dt.Rows(0).Item("num76")), "", dt.Rows(0).Item("num76"))
        EntityObject.DatosExtras = IIf(IsDBNull(dt.Rows(0).Item("num77")), "", dt.Rows(0).Item("num77"))
        EntityObject.RegistrodeNotas = IIf(IsDBNull(dt.Rows(0).Item("num78")), "", dt.Rows(0).Item("num78"))
        EntityObject.Reloj = IIf(IsDBNull(dt.Rows(0).Item("num79")), "", dt.Rows(0).Item("num79"))
        EntityObject.Contratacion = IIf(IsDBNull(dt.Rows(0).Item("num80")), "", dt.Rows(0).Item("num80"))
        EntityObject.ArchivodeFoto = IIf(IsDBNull(dt.Rows(0).Item("txt162")), "", dt.Rows(0).Item("txt162"))
        EntityObject.DescripcionDep = IIf(IsDBNull(dt.Rows(0).Item("txt462")), "", dt.Rows(0).Item("txt462"))
        EntityObject.DescripcionPuesto = IIf(IsDBNull(dt.Rows(0).Item("txt463")), "", dt.Rows(0).Item("txt463"))
        EntityObject.DescripcionSucursal = IIf(IsDBNull(dt.Rows(0).Item("txt464")), "", dt.Rows(0).Item("txt464"))
        EntityObject.TipoTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve329")), "", dt.Rows(0).Item("cve329"))
        EntityObject.IntegradoInfonavit = IIf(IsDBNull(dt.Rows(0).Item("num273")), "", dt.Rows(0).Item("num273"))
        EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("txt545")), "", dt.Rows(0).Item("txt545"))
        EntityObject.DescripcionEmpresa = IIf(IsDBNull(dt.Rows(0).Item("txt564")), "", dt.Rows(0).Item("txt564"))
        EntityObject.Factor = IIf(IsDBNull(dt.Rows(0).Item("num316")), "", dt.Rows(0).Item("num316"))
        EntityObject.Tipo = IIf(IsDBNull(dt.Rows(0).Item("cve330")), "", dt.Rows(0).Item("cve330"))
        EntityObject.ClaveCentroCostos = IIf(IsDBNull(dt.Rows(0).Item("cve342")), "", dt.Rows(0).Item("cve342"))
        EntityObject.DescripcionCentros = IIf(IsDBNull(dt.Rows(0).Item("txt568")), "", dt.Rows(0).Item("txt568"))
        EntityObject.Activo = IIf(IsDBNull(dt.Rows(0).Item("cve343")), "", dt.Rows(0).Item("cve343"))
        EntityObject.FechaAlta = IIf(IsDBNull(dt.Rows(0).Item("fha569")), "", dt.Rows(0).Item("fha569"))
        EntityObject.NumerodeOficina = IIf(IsDBNull(dt.Rows(0).Item("num336")), "", dt.Rows(0).Item("num336"))
        EntityObject.FechaInicioPension = IIf(IsDBNull(dt.Rows(0).Item("fha572")), "", dt.Rows(0).Item("fha572"))
        EntityObject.Valor = IIf(IsDBNull(dt.Rows(0).Item("num337")), "", dt.Rows(0).Item("num337"))
        EntityObject.FhaOtorgaPension = IIf(IsDBNull(dt.Rows(0).Item("fha573")), "", dt.Rows(0).Item("fha573"))
        EntityObject.TipoPension = IIf(IsDBNull(dt.Rows(0).Item("num338")), "", dt.Rows(0).Item("num338"))
        EntityObject.TratamientoPension = IIf(IsDBNull(dt.Rows(0).Item("num339")), "", dt.Rows(0).Item("num339"))
        EntityObject.FechaBaja = IIf(IsDBNull(dt.Rows(0).Item("fha578")), "", dt.Rows(0).Item("fha578"))
        ' These last three columns use plain names instead of the prefix-plus-number pattern; they
        ' must exist in the header table or the whole read fails.
        EntityObject.ANTIGUEDAD = IIf(IsDBNull(dt.Rows(0).Item("ANTIGUEDAD")), "", dt.Rows(0).Item("ANTIGUEDAD"))
        EntityObject.SueldoMensual = IIf(IsDBNull(dt.Rows(0).Item("sueldo_mensual")), "", dt.Rows(0).Item("sueldo_mensual"))
        EntityObject.REQUISICION = IIf(IsDBNull(dt.Rows(0).Item("REQUISICION")), "", dt.Rows(0).Item("REQUISICION"))
      End If

      ' The num_doc>0 condition means an Id of zero or below never returns detail rows. This query
      ' runs whether or not a header row was found.
      cSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
      dt = DataAccess.SqlHelper.ExecuteDatatable(cSQL, [GLOBAL].CONFIG.SystemConnectionString)
      Dim Detalle As New List(Of EntityObjects.CLS_ABCTrabajadoresDETInfo)
      If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
        For Each rw As DataRow In dt.Rows
          Dim Det = New EntityObjects.CLS_ABCTrabajadoresDETInfo()
          ' Detail nulls are replaced with 0, unlike the header, which uses "", including the date
          ' and text columns fha251 and txt252.
          Det.Periodo = IIf(IsDBNull(rw("cve232")), 0, rw("cve232"))
          Det.Fecha = IIf(IsDBNull(rw("fha251")), 0, rw("fha251"))
          Det.Observaciones = IIf(IsDBNull(rw("txt252")), 0, rw("txt252"))
          Det.Percepciones = IIf(IsDBNull(rw("num123")), 0, rw("num123"))
          Det.DatosBase = IIf(IsDBNull(rw("num124")), 0, rw("num124"))
          ' Rows are appended to the entity's own Detalle collection in whatever order the query
          ' returns them, since the SELECT has no ORDER BY.
          EntityObject.Detalle.Add(Det)
        Next
      End If

      Return EntityObject

    Catch ex As Exception
      ' The new exception carries only the original message, prefixed with the method name, so
      ' callers see type Exception without the original stack or inner exception; the same text is
      ' also written to the console.
      Dim msg As String = String.Format("CLS_ABCTrabajadoresDAL.GetEntityObject: {0}", ex.Message)
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try

  End Function

  ''' <summary>
  ''' Sends a new record to the book: header fields go as one list and each detail line as its own
  ''' list, and the function returns whatever integer InsertinBook returns. Id is not among the
  ''' fields sent.
  ''' </summary>
  Public Function Insert(ByVal EntityObject As EntityObjects.CLS_ABCTrabajadoresInfo) As Integer

    Try

      ' A Nothing argument skips to the Throw below, which this method's own Catch then rewraps.
      If EntityObject IsNot Nothing Then

        With EntityObject

          ' The column names here must match those GetEntityObject reads and those Update sends,
          ' or values will not round-trip.
          Dim cList As New List(Of Common.DataLayer.CLS_FieldValues)

          With EntityObject
            ' The field type follows the column prefix: cve is LookUpValue, fha is DateValue, txt
            ' is TextValue and num is NumericValue. Keep that pairing when adding a column.
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve107", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha90", .FechaIngreso, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt91", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt92", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt93", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve340", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve111", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve110", .Puesto, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve109", .Departamento, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num65", .SueldoDiario, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num66", .SueldoVariable, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num67", .SueldoIntegrado, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num74", .ImsseInfonavit, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num75", .DatosdeNomina, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num76", .DatosdeRH, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num77", .DatosExtras, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num78", .RegistrodeNotas, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num79", .Reloj, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num80", .Contratacion, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt162", .ArchivodeFoto, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt462", .DescripcionDep, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt463", .DescripcionPuesto, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt464", .DescripcionSucursal, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve329", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num273", .IntegradoInfonavit, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt545", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt564", .DescripcionEmpresa, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num316", .Factor, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve330", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve342", .ClaveCentroCostos, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt568", .DescripcionCentros, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve343", .Activo, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha569", .FechaAlta, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num336", .NumerodeOficina, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha572", .FechaInicioPension, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num337", .Valor, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha573", .FhaOtorgaPension, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num338", .TipoPension, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num339", .TratamientoPension, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha578", .FechaBaja, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            ' Columns without a prefix have their types set by hand: ANTIGUEDAD and sueldo_mensual
            ' are numeric, and REQUISICION is text.
            cList.Add(New Common.DataLayer.CLS_FieldValues("ANTIGUEDAD", .ANTIGUEDAD, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("sueldo_mensual", .SueldoMensual, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("REQUISICION", .REQUISICION, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
          End With

          'Detalle
          Dim DetList As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
          ' Reassigned for each detail item, so every entry in DetList is a separate list rather
          ' than one shared list being refilled.
          Dim cListDet As List(Of Common.DataLayer.CLS_FieldValues)

          ' An empty Detalle produces an empty DetList, and the header is still inserted. If
          ' Detalle is Nothing, For Each raises an exception that is rewrapped below.
          For Each det In EntityObject.Detalle

            cListDet = New List(Of Common.DataLayer.CLS_FieldValues)

            With det
              ' The same five detail columns and types as the SELECT in GetEntityObject; order
              ' within the list matches the header lists, column name first and type last.
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("cve232", .Periodo, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("fha251", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("txt252", .Observaciones, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("num123", .Percepciones, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("num124", .DatosBase, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            End With

            ' Detail lists keep the order of EntityObject.Detalle, so the first item in the
            ' collection becomes the first list passed.
            DetList.Add(cListDet)

          Next

          ' The result is returned by assigning to the function name. On any exception, control
          ' leaves through the Catch and no value is returned.
          Insert = eBOOK.DataLayer.Functions.InsertinBook(BookName, cList, DetList, [GLOBAL].CONFIG.SystemConnectionString)

        End With

      Else
        ' This text ends up after the prefix, e.g. "CLS_ABCTrabajadoresDAL.Insert: No recibí el
        ' parámetro de ABC Trabajadores".
        Throw New Exception("No recibí el parámetro de ABC Trabajadores")
      End If

    Catch ex As Exception
      ' Same wrapping as in GetEntityObject: a new Exception with the method-name prefix, also
      ' printed to the console.
      Dim msg As String = String.Format("CLS_ABCTrabajadoresDAL.Insert: {0}", ex.Message)
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try

  End Function

  ''' <summary>
  ''' Rewrites the record identified by EntityObject.Id with the entity's current header values and
  ''' detail lines, returning whatever integer UpdateinBook returns.
  ''' </summary>
  Public Function Update(ByVal EntityObject As EntityObjects.CLS_ABCTrabajadoresInfo) As Integer

    Try

      ' The same null guard as Insert; the thrown message is caught and rewrapped by this method's
      ' own Catch.
      If EntityObject IsNot Nothing Then

        With EntityObject

          Dim cList As New List(Of Common.DataLayer.CLS_FieldValues)

          With EntityObject
            ' This list mirrors Insert column for column and type for type, so a column added to
            ' one method needs the same line in the other and in GetEntityObject.
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve107", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha90", .FechaIngreso, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt91", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt92", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt93", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve340", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve111", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve110", .Puesto, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve109", .Departamento, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num65", .SueldoDiario, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num66", .SueldoVariable, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num67", .SueldoIntegrado, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num74", .ImsseInfonavit, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num75", .DatosdeNomina, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num76", .DatosdeRH, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num77", .DatosExtras, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num78", .RegistrodeNotas, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num79", .Reloj, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num80", .Contratacion, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt162", .ArchivodeFoto, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt462", .DescripcionDep, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt463", .DescripcionPuesto, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt464", .DescripcionSucursal, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve329", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num273", .IntegradoInfonavit, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt545", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt564", .DescripcionEmpresa, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num316", .Factor, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve330", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve342", .ClaveCentroCostos, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("txt568", .DescripcionCentros, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("cve343", .Activo, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha569", .FechaAlta, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num336", .NumerodeOficina, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha572", .FechaInicioPension, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num337", .Valor, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha573", .FhaOtorgaPension, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num338", .TipoPension, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("num339", .TratamientoPension, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("fha578", .FechaBaja, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("ANTIGUEDAD", .ANTIGUEDAD, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("sueldo_mensual", .SueldoMensual, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            cList.Add(New Common.DataLayer.CLS_FieldValues("REQUISICION", .REQUISICION, eBOOK.DataLayer.ModEnums.FieldType.TextValue))

          End With

          'Detalle
          Dim DetList As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
          ' As in Insert, a fresh list is made for each detail item, so entries in DetList never
          ' share storage.
          Dim cListDet As List(Of Common.DataLayer.CLS_FieldValues)

          ' Every current detail item is sent, so the detail lines passed are exactly the entity's
          ' Detalle collection at call time.
          For Each det In EntityObject.Detalle

            cListDet = New List(Of Common.DataLayer.CLS_FieldValues)

            With det
              ' The same five detail columns and field types as in Insert.
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("cve232", .Periodo, eBOOK.DataLayer.ModEnums.FieldType.LookUpValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("fha251", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.DateValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("txt252", .Observaciones, eBOOK.DataLayer.ModEnums.FieldType.TextValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("num123", .Percepciones, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
              cListDet.Add(New Common.DataLayer.CLS_FieldValues("num124", .DatosBase, eBOOK.DataLayer.ModEnums.FieldType.NumericValue))
            End With

            DetList.Add(cListDet)

          Next

          ' Inside the outer With block, .Id is EntityObject.Id, which UpdateinBook receives
          ' alongside the book name to identify the record being changed.
          Update = eBOOK.DataLayer.Functions.UpdateinBook(BookName, cList, DetList, .Id, [GLOBAL].CONFIG.SystemConnectionString)

        End With

      Else
        ' The message differs from Insert's only by its final period.
        Throw New Exception("No recibí el parámetro de ABC Trabajadores.")
      End If

    Catch ex As Exception
      ' Wraps the failure with the Update prefix, prints it to the console and rethrows it as a
      ' plain Exception.
      Dim msg As String = String.Format("CLS_ABCTrabajadoresDAL.Update: {0}", ex.Message)
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try
    
  End Function


  ''' <summary>
  ''' Adds an IMAGE column named FOTO to the book's header table unless one already exists, so
  ''' repeated calls leave the table unchanged. It has no Try block, so a lookup or SQL failure
  ''' reaches the caller as raised.
  ''' </summary>
  Public Function CreaFoto() As Boolean

    ' Resolved through the lookup; this local shadows the class constant of the same name.
    Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

    ' Placeholder {1} takes the table name and {0} the line break. If the lookup returned dbENC77,
    ' the batch would read "IF NOT EXISTS (... table_name = 'dbENC77' AND column_name = 'FOTO')",
    ' then a line break, then the ALTER TABLE.
    Dim cSQL As String = String.Format("IF NOT EXISTS (SELECT column_name FROM information_schema.columns WHERE table_name = '{1}' AND column_name = 'FOTO') {0}", vbCrLf, HeaderTableName)
    ' Appended directly after the IF condition, so the ALTER TABLE is the single statement that
    ' the IF controls and runs only when the column lookup finds no row.
    cSQL += String.Format("ALTER TABLE {0} ADD FOTO IMAGE", HeaderTableName)
    ' The condition and the change run as one batch in a single call, so no separate existence
    ' check is needed from this code.
    DataAccess.SqlHelper.ExecuteNonQuery(cSQL, [GLOBAL].CONFIG.SystemConnectionString)

    ' Reaching this line means the batch ran without raising, whether or not the column was
    ' actually added; the method has no other result.
    Return True

  End Function

End Class
End Namespace
