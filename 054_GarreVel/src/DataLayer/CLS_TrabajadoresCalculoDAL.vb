' Loads, inserts and updates worker calculation records kept in a book, reading with plain SQL
' against the table name that Functions.GetHeaderTableName returns for BookName. Writing goes
' through Functions.InsertinBook and Functions.UpdateinBook, which take an ordered list of
' CLS_FieldValues entries, each holding a column name, the value as text and a field type. Both
' GetEntityObject overloads map the same columns with the same null fallbacks, and Insert and
' Update build the same field list, so a column added to the entity must be added in all four
' places. The class keeps no instance state; every call opens its own work against
' CONFIG.SystemConnectionString. Any failure is written to the console and rethrown as a new
' Exception whose message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_TrabajadoresCalculoDAL

#Region "Const"
        ''' <summary>
        ''' Every call to Functions in this class passes this book name; the table it queries is
        ''' whatever GetHeaderTableName resolves for it.
        ''' </summary>
        Public Const BookName As String = "Nom_TrabajadoresCalculo"
        ''' <summary>
        ''' The concatenation is done at compile time and yields "SubSet-Nom_TrabajadoresCalculo".
        ''' </summary>
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const HeaderTableName As String = "Nom_TrabajadoresCalculoENC"
        Public Const DetailTableName As String = "Nom_TrabajadoresCalculoDET"
#End Region

        ''' <summary>
        ''' Returns the record whose NUM_DOC equals Id. If no row matches, it returns a freshly
        ''' constructed entity with no properties assigned rather than Nothing, so callers must
        ''' check the entity's contents to tell a miss from a hit.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_TrabajadoresCalculoInfo
            Try
                Dim strTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so the placeholder always renders as plain digits. For
                ' example, Id 42 produces "Select * from <table> where NUM_DOC = 42" with no
                ' quoting.
                Dim strSQL As String = String.Format("Select * from {0} where NUM_DOC = {1}", strTableName, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)
                Dim _entity As New CLS_TrabajadoresCalculoInfo
                ' A Nothing table or an empty result skips all mapping, and the unfilled entity
                ' falls through to the Return.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' DataRow column lookup ignores case, so "num_doc" reads the same NUM_DOC
                    ' column the query filtered on. IIf evaluates both branches before choosing,
                    ' which only costs a second cell read here. It returns Object, and the
                    ' assignment converts that value to the property's type.
                    _entity.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    ' Text columns fall back to "" when the cell is DBNull.
                    _entity.Clave = IIf(IsDBNull(dt.Rows(0)("Clave")), "", dt.Rows(0)("Clave"))
                    _entity.ClaveCompania = IIf(IsDBNull(dt.Rows(0)("ClaveCompania")), "", dt.Rows(0)("ClaveCompania"))
                    _entity.ClaveSucursal = IIf(IsDBNull(dt.Rows(0)("ClaveSucursal")), "", dt.Rows(0)("ClaveSucursal"))
                    ' Date columns such as this one also fall back to "" on DBNull, and that value
                    ' is converted on assignment like the rest.
                    _entity.FechaUltimoMov = IIf(IsDBNull(dt.Rows(0)("FechaUltimoMov")), "", dt.Rows(0)("FechaUltimoMov"))
                    _entity.ClaveTipoNomina = IIf(IsDBNull(dt.Rows(0)("ClaveTipoNomina")), "", dt.Rows(0)("ClaveTipoNomina"))
                    ' Numeric columns fall back to 0 on DBNull. For example, a DBNull
                    ' DiasTrabajados loads as 0, and a later Insert or Update writes it back as
                    ' "0".
                    _entity.DiasTrabajados = IIf(IsDBNull(dt.Rows(0)("DiasTrabajados")), 0, dt.Rows(0)("DiasTrabajados"))
                    _entity.TipoTrabajador = IIf(IsDBNull(dt.Rows(0)("TipoTrabajador")), "", dt.Rows(0)("TipoTrabajador"))
                    _entity.SueldoIntegrado = IIf(IsDBNull(dt.Rows(0)("SueldoIntegrado")), 0, dt.Rows(0)("SueldoIntegrado"))
                    _entity.SueldoDiario = IIf(IsDBNull(dt.Rows(0)("SueldoDiario")), 0, dt.Rows(0)("SueldoDiario"))
                    _entity.CategoriaFactor = IIf(IsDBNull(dt.Rows(0)("CategoriaFactor")), "", dt.Rows(0)("CategoriaFactor"))
                    _entity.DiasMovimiento = IIf(IsDBNull(dt.Rows(0)("DiasMovimiento")), 0, dt.Rows(0)("DiasMovimiento"))
                    _entity.SalarioAnterior = IIf(IsDBNull(dt.Rows(0)("SalarioAnterior")), 0, dt.Rows(0)("SalarioAnterior"))
                    _entity.ClaveDepartamento = IIf(IsDBNull(dt.Rows(0)("ClaveDepartamento")), "", dt.Rows(0)("ClaveDepartamento"))
                    _entity.ClavePuesto = IIf(IsDBNull(dt.Rows(0)("ClavePuesto")), "", dt.Rows(0)("ClavePuesto"))
                    _entity.Descanso1 = IIf(IsDBNull(dt.Rows(0)("Descanso1")), "", dt.Rows(0)("Descanso1"))
                    _entity.f_pvaca = IIf(IsDBNull(dt.Rows(0)("f_pvaca")), 0, dt.Rows(0)("f_pvaca"))
                    _entity.FechaIngreso = IIf(IsDBNull(dt.Rows(0)("FechaIngreso")), "", dt.Rows(0)("FechaIngreso"))
                    _entity.FechaAlta = IIf(IsDBNull(dt.Rows(0)("FechaAlta")), "", dt.Rows(0)("FechaAlta"))
                    _entity.f_vaca = IIf(IsDBNull(dt.Rows(0)("f_vaca")), 0, dt.Rows(0)("f_vaca"))
                    _entity.Aplica_Uma = IIf(IsDBNull(dt.Rows(0)("Aplica_Uma")), "", dt.Rows(0)("Aplica_Uma"))
                    _entity.FechaIniciaCredito = IIf(IsDBNull(dt.Rows(0)("FechaIniciaCredito")), "", dt.Rows(0)("FechaIniciaCredito"))
                    _entity.FechaOtorgamiento = IIf(IsDBNull(dt.Rows(0)("FechaOtorgamiento")), "", dt.Rows(0)("FechaOtorgamiento"))
                    _entity.ValorCredito = IIf(IsDBNull(dt.Rows(0)("ValorCredito")), 0, dt.Rows(0)("ValorCredito"))
                    _entity.TipoFactor = IIf(IsDBNull(dt.Rows(0)("TipoFactor")), "", dt.Rows(0)("TipoFactor"))
                    _entity.MovimientoEnPeriodoActual = IIf(IsDBNull(dt.Rows(0)("MovimientoEnPeriodoActual")), 0, dt.Rows(0)("MovimientoEnPeriodoActual"))
                    _entity.DIASF = IIf(IsDBNull(dt.Rows(0)("DIASF")), 0, dt.Rows(0)("DIASF"))
                    _entity.DPXP = IIf(IsDBNull(dt.Rows(0)("DPXP")), 0, dt.Rows(0)("DPXP"))
                    _entity.DINCAP = IIf(IsDBNull(dt.Rows(0)("DINCAP")), 0, dt.Rows(0)("DINCAP"))
                    _entity.DIASM = IIf(IsDBNull(dt.Rows(0)("DIASM")), 0, dt.Rows(0)("DIASM"))
                    _entity.DIAST = IIf(IsDBNull(dt.Rows(0)("DIAST")), 0, dt.Rows(0)("DIAST"))
                    _entity.DIASO = IIf(IsDBNull(dt.Rows(0)("DIASO")), 0, dt.Rows(0)("DIASO"))
                    _entity.DIASP = IIf(IsDBNull(dt.Rows(0)("DIASP")), 0, dt.Rows(0)("DIASP"))
                    _entity.DIASR = IIf(IsDBNull(dt.Rows(0)("DIASR")), 0, dt.Rows(0)("DIASR"))
                    _entity.DIASS = IIf(IsDBNull(dt.Rows(0)("DIASS")), 0, dt.Rows(0)("DIASS"))
                    _entity.DIASC = IIf(IsDBNull(dt.Rows(0)("DIASC")), 0, dt.Rows(0)("DIASC"))
                    _entity.DDESC = IIf(IsDBNull(dt.Rows(0)("DDESC")), 0, dt.Rows(0)("DDESC"))
                    _entity.DIASX = IIf(IsDBNull(dt.Rows(0)("DIASX")), 0, dt.Rows(0)("DIASX"))
                    ' The mapped columns end here. Keep this list, the one in the Clave overload,
                    ' and the field lists in Insert and Update in step.
                    _entity.DVAC = IIf(IsDBNull(dt.Rows(0)("DVAC")), 0, dt.Rows(0)("DVAC"))
                End If
                ' Reached both when a row was found and when none was, so this method does not
                ' signal "not found" by returning Nothing or by throwing.
                Return _entity
            Catch ex As Exception
                ' Only the message text is carried forward. Callers receive a plain Exception
                ' whose text reads "CLS_TrabajadoresCalculoDAL.GetEntityObject: " followed by the
                ' original message, and the original exception is not attached.
                Dim msg As String = String.Format("CLS_TrabajadoresCalculoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Looks a record up by its Clave instead of its number. Only rows with num_doc greater
        ''' than 0 qualify, so rows numbered 0 or below are never returned. With several matches,
        ''' only the first row of the result is mapped, and because there is no ORDER BY the
        ''' database decides which row that is.
        ''' </summary>
        Public Function GetEntityObject(Clave As String) As CLS_TrabajadoresCalculoInfo
            Try
                Dim strTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Replace doubles each single quote so the value stays inside the SQL string
                ' literal; for example O'Neil becomes 'O''Neil'. An empty Clave renders as Clave =
                ' '' in the query.
                Dim strSQL As String = String.Format("Select * from {0} where num_doc > 0 and Clave = '{1}'", strTableName, Replace(Clave, "'", "''"))
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)
                Dim _entity As New CLS_TrabajadoresCalculoInfo
                ' The mapping below matches the Id overload column for column, with the same null
                ' fallbacks: "" for text and date columns and 0 for numeric ones.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    _entity.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    _entity.Clave = IIf(IsDBNull(dt.Rows(0)("Clave")), "", dt.Rows(0)("Clave"))
                    _entity.ClaveCompania = IIf(IsDBNull(dt.Rows(0)("ClaveCompania")), "", dt.Rows(0)("ClaveCompania"))
                    _entity.ClaveSucursal = IIf(IsDBNull(dt.Rows(0)("ClaveSucursal")), "", dt.Rows(0)("ClaveSucursal"))
                    _entity.FechaUltimoMov = IIf(IsDBNull(dt.Rows(0)("FechaUltimoMov")), "", dt.Rows(0)("FechaUltimoMov"))
                    _entity.ClaveTipoNomina = IIf(IsDBNull(dt.Rows(0)("ClaveTipoNomina")), "", dt.Rows(0)("ClaveTipoNomina"))
                    _entity.DiasTrabajados = IIf(IsDBNull(dt.Rows(0)("DiasTrabajados")), 0, dt.Rows(0)("DiasTrabajados"))
                    _entity.TipoTrabajador = IIf(IsDBNull(dt.Rows(0)("TipoTrabajador")), "", dt.Rows(0)("TipoTrabajador"))
                    _entity.SueldoIntegrado = IIf(IsDBNull(dt.Rows(0)("SueldoIntegrado")), 0, dt.Rows(0)("SueldoIntegrado"))
                    _entity.SueldoDiario = IIf(IsDBNull(dt.Rows(0)("SueldoDiario")), 0, dt.Rows(0)("SueldoDiario"))
                    _entity.CategoriaFactor = IIf(IsDBNull(dt.Rows(0)("CategoriaFactor")), "", dt.Rows(0)("CategoriaFactor"))
                    _entity.DiasMovimiento = IIf(IsDBNull(dt.Rows(0)("DiasMovimiento")), 0, dt.Rows(0)("DiasMovimiento"))
                    _entity.SalarioAnterior = IIf(IsDBNull(dt.Rows(0)("SalarioAnterior")), 0, dt.Rows(0)("SalarioAnterior"))
                    _entity.ClaveDepartamento = IIf(IsDBNull(dt.Rows(0)("ClaveDepartamento")), "", dt.Rows(0)("ClaveDepartamento"))
                    _entity.ClavePuesto = IIf(IsDBNull(dt.Rows(0)("ClavePuesto")), "", dt.Rows(0)("ClavePuesto"))
                    _entity.Descanso1 = IIf(IsDBNull(dt.Rows(0)("Descanso1")), "", dt.Rows(0)("Descanso1"))
                    _entity.f_pvaca = IIf(IsDBNull(dt.Rows(0)("f_pvaca")), 0, dt.Rows(0)("f_pvaca"))
                    _entity.FechaIngreso = IIf(IsDBNull(dt.Rows(0)("FechaIngreso")), "", dt.Rows(0)("FechaIngreso"))
                    _entity.FechaAlta = IIf(IsDBNull(dt.Rows(0)("FechaAlta")), "", dt.Rows(0)("FechaAlta"))
                    _entity.f_vaca = IIf(IsDBNull(dt.Rows(0)("f_vaca")), 0, dt.Rows(0)("f_vaca"))
                    _entity.Aplica_Uma = IIf(IsDBNull(dt.Rows(0)("Aplica_Uma")), "", dt.Rows(0)("Aplica_Uma"))
                    _entity.FechaIniciaCredito = IIf(IsDBNull(dt.Rows(0)("FechaIniciaCredito")), "", dt.Rows(0)("FechaIniciaCredito"))
                    _entity.FechaOtorgamiento = IIf(IsDBNull(dt.Rows(0)("FechaOtorgamiento")), "", dt.Rows(0)("FechaOtorgamiento"))
                    _entity.ValorCredito = IIf(IsDBNull(dt.Rows(0)("ValorCredito")), 0, dt.Rows(0)("ValorCredito"))
                    _entity.TipoFactor = IIf(IsDBNull(dt.Rows(0)("TipoFactor")), "", dt.Rows(0)("TipoFactor"))
                    _entity.MovimientoEnPeriodoActual = IIf(IsDBNull(dt.Rows(0)("MovimientoEnPeriodoActual")), 0, dt.Rows(0)("MovimientoEnPeriodoActual"))
                    _entity.DIASF = IIf(IsDBNull(dt.Rows(0)("DIASF")), 0, dt.Rows(0)("DIASF"))
                    _entity.DPXP = IIf(IsDBNull(dt.Rows(0)("DPXP")), 0, dt.Rows(0)("DPXP"))
                    _entity.DINCAP = IIf(IsDBNull(dt.Rows(0)("DINCAP")), 0, dt.Rows(0)("DINCAP"))
                    _entity.DIASM = IIf(IsDBNull(dt.Rows(0)("DIASM")), 0, dt.Rows(0)("DIASM"))
                    _entity.DIAST = IIf(IsDBNull(dt.Rows(0)("DIAST")), 0, dt.Rows(0)("DIAST"))
                    _entity.DIASO = IIf(IsDBNull(dt.Rows(0)("DIASO")), 0, dt.Rows(0)("DIASO"))
                    _entity.DIASP = IIf(IsDBNull(dt.Rows(0)("DIASP")), 0, dt.Rows(0)("DIASP"))
                    _entity.DIASR = IIf(IsDBNull(dt.Rows(0)("DIASR")), 0, dt.Rows(0)("DIASR"))
                    _entity.DIASS = IIf(IsDBNull(dt.Rows(0)("DIASS")), 0, dt.Rows(0)("DIASS"))
                    _entity.DIASC = IIf(IsDBNull(dt.Rows(0)("DIASC")), 0, dt.Rows(0)("DIASC"))
                    _entity.DDESC = IIf(IsDBNull(dt.Rows(0)("DDESC")), 0, dt.Rows(0)("DDESC"))
                    _entity.DIASX = IIf(IsDBNull(dt.Rows(0)("DIASX")), 0, dt.Rows(0)("DIASX"))
                    ' Last column shared with the Id overload; changing either mapping means
                    ' changing both.
                    _entity.DVAC = IIf(IsDBNull(dt.Rows(0)("DVAC")), 0, dt.Rows(0)("DVAC"))
                End If
                ' As in the Id overload, a miss returns the unfilled entity rather than Nothing.
                Return _entity
            Catch ex As Exception
                ' Both overloads report under the same method name, so the message alone does not
                ' show whether the lookup was by Id or by Clave.
                Dim msg As String = String.Format("CLS_TrabajadoresCalculoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Turns the entity into an ordered list of column, value and type entries and hands it to
        ''' Functions.InsertinBook. The method returns whatever integer that call returns. The list
        ''' carries no num_doc entry, so the entity's Id is never sent on insert.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_TrabajadoresCalculoInfo) As Integer
            Try
                ' A Nothing entity throws here, and the Catch below rewraps the error with the
                ' "CLS_TrabajadoresCalculoDAL.Insert: " prefix.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
                ' Each entry carries its value as a string. The order here matches the read
                ' mapping and the list in Update.
                Dim FieldValues As New List(Of CLS_FieldValues)

                With EntityObject

                    ' Clave is the only entry tagged as FieldType.Key; all the others are Text,
                    ' Numeric or DateTime.
                    FieldValues.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Key))
                    FieldValues.Add(New CLS_FieldValues("ClaveCompania", .ClaveCompania, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("ClaveSucursal", .ClaveSucursal, ModEnums.FieldType.Text))
                    ' Dates and numbers are turned into text with CStr, which formats according to
                    ' the current culture. A value of 1234.5 therefore becomes "1234.5" or
                    ' "1234,5" depending on the machine's settings.
                    FieldValues.Add(New CLS_FieldValues("FechaUltimoMov", CStr(.FechaUltimoMov), ModEnums.FieldType.DateTime))
                    FieldValues.Add(New CLS_FieldValues("ClaveTipoNomina", .ClaveTipoNomina, ModEnums.FieldType.Text))
                    ' Numeric entries pass CStr of the property. A value loaded as 0 from a DBNull
                    ' column is written back as "0", not as null.
                    FieldValues.Add(New CLS_FieldValues("DiasTrabajados", CStr(.DiasTrabajados), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("TipoTrabajador", .TipoTrabajador, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("SueldoIntegrado", CStr(.SueldoIntegrado), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("SueldoDiario", CStr(.SueldoDiario), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("CategoriaFactor", .CategoriaFactor, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("DiasMovimiento", CStr(.DiasMovimiento), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("SalarioAnterior", CStr(.SalarioAnterior), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("ClaveDepartamento", .ClaveDepartamento, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("ClavePuesto", .ClavePuesto, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("Descanso1", .Descanso1, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("f_pvaca", CStr(.f_pvaca), ModEnums.FieldType.Numeric))
                    ' Date columns loaded as "" from DBNull are passed through CStr unchanged, so
                    ' they arrive here as empty text tagged DateTime.
                    FieldValues.Add(New CLS_FieldValues("FechaIngreso", CStr(.FechaIngreso), ModEnums.FieldType.DateTime))
                    FieldValues.Add(New CLS_FieldValues("FechaAlta", CStr(.FechaAlta), ModEnums.FieldType.DateTime))
                    FieldValues.Add(New CLS_FieldValues("f_vaca", CStr(.f_vaca), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("Aplica_Uma", .Aplica_Uma, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("FechaIniciaCredito", CStr(.FechaIniciaCredito), ModEnums.FieldType.DateTime))
                    FieldValues.Add(New CLS_FieldValues("FechaOtorgamiento", CStr(.FechaOtorgamiento), ModEnums.FieldType.DateTime))
                    FieldValues.Add(New CLS_FieldValues("ValorCredito", CStr(.ValorCredito), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("TipoFactor", .TipoFactor, ModEnums.FieldType.Text))
                    FieldValues.Add(New CLS_FieldValues("MovimientoEnPeriodoActual", CStr(.MovimientoEnPeriodoActual), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASF", CStr(.DIASF), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DPXP", CStr(.DPXP), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DINCAP", CStr(.DINCAP), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASM", CStr(.DIASM), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIAST", CStr(.DIAST), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASO", CStr(.DIASO), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASP", CStr(.DIASP), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASR", CStr(.DIASR), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASS", CStr(.DIASS), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASC", CStr(.DIASC), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DDESC", CStr(.DDESC), ModEnums.FieldType.Numeric))
                    FieldValues.Add(New CLS_FieldValues("DIASX", CStr(.DIASX), ModEnums.FieldType.Numeric))
                    ' Last entry. Its position in the list matches its position in the read
                    ' mapping of both GetEntityObject overloads.
                    FieldValues.Add(New CLS_FieldValues("DVAC", CStr(.DVAC), ModEnums.FieldType.Numeric))
                End With
                ' The third argument is passed as Nothing, the same way Update passes it.
                Dim intResult As Integer = Functions.InsertinBook(BookName, FieldValues, Nothing, CONFIG.SystemConnectionString)

                Return intResult
            Catch ex As Exception
                ' Same wrapping as the readers: the message is written to the console, then a new
                ' Exception carrying only that text is thrown.
                Dim msg As String = String.Format("CLS_TrabajadoresCalculoDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same field list as Insert and passes it with the entity's Id to
        ''' Functions.UpdateinBook. The method returns whatever integer that call returns. An entity
        ''' obtained from GetEntityObject already has Id set from num_doc, so load, modify, Update
        ''' works as a round trip.
        ''' </summary>
        Public Function Update(EntityObject As CLS_TrabajadoresCalculoInfo) As Integer
            Try
                ' As in Insert, a Nothing entity throws before any list is built, and the error is
                ' rewrapped with the Update prefix.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")

                ' This outer With keeps EntityObject in scope so that .Id can be read when
                ' UpdateinBook is called after the inner block ends.
                With EntityObject

                    Dim FieldValues As New List(Of CLS_FieldValues)
                    ' The inner With targets the same object as the outer one, so every member
                    ' reference inside it resolves exactly as it would without it.
                    With EntityObject
                        ' Clave is sent as the Key entry on update as well, with the same list
                        ' order and field types as Insert.
                        FieldValues.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Key))
                        FieldValues.Add(New CLS_FieldValues("ClaveCompania", .ClaveCompania, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("ClaveSucursal", .ClaveSucursal, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("FechaUltimoMov", CStr(.FechaUltimoMov), ModEnums.FieldType.DateTime))
                        FieldValues.Add(New CLS_FieldValues("ClaveTipoNomina", .ClaveTipoNomina, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("DiasTrabajados", CStr(.DiasTrabajados), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("TipoTrabajador", .TipoTrabajador, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("SueldoIntegrado", CStr(.SueldoIntegrado), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("SueldoDiario", CStr(.SueldoDiario), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("CategoriaFactor", .CategoriaFactor, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("DiasMovimiento", CStr(.DiasMovimiento), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("SalarioAnterior", CStr(.SalarioAnterior), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("ClaveDepartamento", .ClaveDepartamento, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("ClavePuesto", .ClavePuesto, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("Descanso1", .Descanso1, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("f_pvaca", CStr(.f_pvaca), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("FechaIngreso", CStr(.FechaIngreso), ModEnums.FieldType.DateTime))
                        FieldValues.Add(New CLS_FieldValues("FechaAlta", CStr(.FechaAlta), ModEnums.FieldType.DateTime))
                        FieldValues.Add(New CLS_FieldValues("f_vaca", CStr(.f_vaca), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("Aplica_Uma", .Aplica_Uma, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("FechaIniciaCredito", CStr(.FechaIniciaCredito), ModEnums.FieldType.DateTime))
                        FieldValues.Add(New CLS_FieldValues("FechaOtorgamiento", CStr(.FechaOtorgamiento), ModEnums.FieldType.DateTime))
                        FieldValues.Add(New CLS_FieldValues("ValorCredito", CStr(.ValorCredito), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("TipoFactor", .TipoFactor, ModEnums.FieldType.Text))
                        FieldValues.Add(New CLS_FieldValues("MovimientoEnPeriodoActual", CStr(.MovimientoEnPeriodoActual), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASF", CStr(.DIASF), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DPXP", CStr(.DPXP), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DINCAP", CStr(.DINCAP), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASM", CStr(.DIASM), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIAST", CStr(.DIAST), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASO", CStr(.DIASO), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASP", CStr(.DIASP), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASR", CStr(.DIASR), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASS", CStr(.DIASS), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASC", CStr(.DIASC), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DDESC", CStr(.DDESC), ModEnums.FieldType.Numeric))
                        FieldValues.Add(New CLS_FieldValues("DIASX", CStr(.DIASX), ModEnums.FieldType.Numeric))
                        ' Last entry; keep this list identical to the one in Insert.
                        FieldValues.Add(New CLS_FieldValues("DVAC", CStr(.DVAC), ModEnums.FieldType.Numeric))
                    End With
                    ' Unlike Insert, this call also passes the entity's Id, which selects the
                    ' record to change.
                    Dim intResult As Integer = Functions.UpdateinBook(BookName, FieldValues, Nothing, .Id, CONFIG.SystemConnectionString)

                    Return intResult
                End With
            Catch ex As Exception
                ' Failures, including the Nothing check above, are written to the console and
                ' rethrown as a plain Exception prefixed "CLS_TrabajadoresCalculoDAL.Update: ".
                Dim msg As String = String.Format("CLS_TrabajadoresCalculoDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
