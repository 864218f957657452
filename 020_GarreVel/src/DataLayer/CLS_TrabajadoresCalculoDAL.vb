' Reads and writes worker calculation records for the "Nom_TrabajadoresCalculo" book, mapping one
' header-table row to and from a CLS_TrabajadoresCalculoInfo object. Both GetEntityObject
' overloads look up the physical header table from the book name, run a SELECT by document number
' or by Clave, and copy the first returned row into a new entity. Each null column becomes an
' empty string or zero. Insert and Update go the other way: they flatten the entity into a list of
' CLS_FieldValues and hand it to the book helpers in Functions with the same connection string.
' All four methods name the same columns in the same order, so a new field has to be added in each
' of them, and every method writes its failure message to the console before rethrowing it.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.ServiceModel
Imports GarreVel.EntityObjects
Imports GarreVel.Common

Namespace DataLayer
Public Class CLS_TrabajadoresCalculoDAL
    ''' <summary>
    ''' Book identifier passed to every Functions helper in this class. The header table name used
    ''' in the queries is looked up from it at run time rather than taken from HeaderTableName.
    ''' </summary>
    Public Const BookName As String = "Nom_TrabajadoresCalculo"
    Public Const SubSetName As String = "SubSet-Nom_TrabajadoresCalculo"
    Public Const HeaderTableName As String = "Nom_TrabajadoresCalculoENC"


    Public Const DetailTableName As String = "Nom_TrabajadoresCalculoDET"

    ''' <summary>
    ''' Loads one record by its document number. If no row matches, the caller gets a freshly
    ''' constructed entity with default values rather than Nothing, so a missing record has to be
    ''' detected from the returned fields.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_TrabajadoresCalculoInfo
        Try
            'Forma header o head_table del libro.
            Dim HeaderTable As String
            ' The table name is resolved from BookName on every call and spliced into the SQL text
            ' as returned, so whatever the helper gives back has to be a usable table identifier.
            HeaderTable = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            Dim Query As String
            ' Id is an Integer, so formatting it straight into the text can only produce digits
            ' and an optional minus sign. For Id 42 the query ends in "where NUM_DOC = 42".
            Query = String.Format("Select * from {0} where NUM_DOC = {1}", HeaderTable, Id)

            Dim Table As DataTable
            ' The result is checked below both for Nothing and for zero rows; in either case the
            ' copy is skipped.
            Table = SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)

            ' Created before the row check so that a not-found lookup still returns an object,
            ' with every property at its default.
            Dim EntityObject As New CLS_TrabajadoresCalculoInfo

            ' Both a Nothing table and an empty one fall straight through to the Return.
            If Not Table Is Nothing Then
                If Table.Rows.Count > 0 Then


                    ' Only Rows(0) is read. IIf evaluates both of its arguments, so each Item
                    ' lookup runs even when the value is null, and every column named here must
                    ' exist in the result set or DataRow throws. The Object that IIf returns is
                    ' converted to the property's type on assignment.
                    EntityObject.Id = IIf(IsDBNull(Table.Rows(0).Item("num_doc")), "", Table.Rows(0).Item("num_doc"))
                    EntityObject.Clave = IIf(IsDBNull(Table.Rows(0).Item("Clave")), "", Table.Rows(0).Item("Clave"))
                    EntityObject.ClaveCompania = IIf(IsDBNull(Table.Rows(0).Item("ClaveCompania")), "", Table.Rows(0).Item("ClaveCompania"))
                    EntityObject.ClaveSucursal = IIf(IsDBNull(Table.Rows(0).Item("ClaveSucursal")), "", Table.Rows(0).Item("ClaveSucursal"))
                    ' Date columns fall back to an empty string, like the text columns, not to a
                    ' date value. The conversion into the property's type happens on this
                    ' assignment.
                    EntityObject.FechaUltimoMov = IIf(IsDBNull(Table.Rows(0).Item("FechaUltimoMov")), "", Table.Rows(0).Item("FechaUltimoMov"))
                    EntityObject.ClaveTipoNomina = IIf(IsDBNull(Table.Rows(0).Item("ClaveTipoNomina")), "", Table.Rows(0).Item("ClaveTipoNomina"))
                    ' Numeric columns fall back to 0, so a null DiasTrabajados and a stored 0 look
                    ' the same to the caller.
                    EntityObject.DiasTrabajados = IIf(IsDBNull(Table.Rows(0).Item("DiasTrabajados")), 0, Table.Rows(0).Item("DiasTrabajados"))
                    EntityObject.TipoTrabajador = IIf(IsDBNull(Table.Rows(0).Item("TipoTrabajador")), "", Table.Rows(0).Item("TipoTrabajador"))
                    EntityObject.SueldoIntegrado = IIf(IsDBNull(Table.Rows(0).Item("SueldoIntegrado")), 0, Table.Rows(0).Item("SueldoIntegrado"))
                    EntityObject.SueldoDiario = IIf(IsDBNull(Table.Rows(0).Item("SueldoDiario")), 0, Table.Rows(0).Item("SueldoDiario"))
                    EntityObject.CategoriaFactor = IIf(IsDBNull(Table.Rows(0).Item("CategoriaFactor")), "", Table.Rows(0).Item("CategoriaFactor"))
                    EntityObject.DiasMovimiento = IIf(IsDBNull(Table.Rows(0).Item("DiasMovimiento")), 0, Table.Rows(0).Item("DiasMovimiento"))
                    EntityObject.SalarioAnterior = IIf(IsDBNull(Table.Rows(0).Item("SalarioAnterior")), 0, Table.Rows(0).Item("SalarioAnterior"))
                    EntityObject.ClaveDepartamento = IIf(IsDBNull(Table.Rows(0).Item("ClaveDepartamento")), "", Table.Rows(0).Item("ClaveDepartamento"))
                    EntityObject.ClavePuesto = IIf(IsDBNull(Table.Rows(0).Item("ClavePuesto")), "", Table.Rows(0).Item("ClavePuesto"))
                    EntityObject.Descanso1 = IIf(IsDBNull(Table.Rows(0).Item("Descanso1")), "", Table.Rows(0).Item("Descanso1"))
                    EntityObject.f_pvaca = IIf(IsDBNull(Table.Rows(0).Item("f_pvaca")), 0, Table.Rows(0).Item("f_pvaca"))
                    EntityObject.FechaIngreso = IIf(IsDBNull(Table.Rows(0).Item("FechaIngreso")), "", Table.Rows(0).Item("FechaIngreso"))
                    EntityObject.FechaAlta = IIf(IsDBNull(Table.Rows(0).Item("FechaAlta")), "", Table.Rows(0).Item("FechaAlta"))
                    EntityObject.f_vaca = IIf(IsDBNull(Table.Rows(0).Item("f_vaca")), 0, Table.Rows(0).Item("f_vaca"))
                    EntityObject.Aplica_Uma = IIf(IsDBNull(Table.Rows(0).Item("Aplica_Uma")), "", Table.Rows(0).Item("Aplica_Uma"))
                    EntityObject.FechaIniciaCredito = IIf(IsDBNull(Table.Rows(0).Item("FechaIniciaCredito")), "", Table.Rows(0).Item("FechaIniciaCredito"))
                    EntityObject.FechaOtorgamiento = IIf(IsDBNull(Table.Rows(0).Item("FechaOtorgamiento")), "", Table.Rows(0).Item("FechaOtorgamiento"))
                    EntityObject.ValorCredito = IIf(IsDBNull(Table.Rows(0).Item("ValorCredito")), 0, Table.Rows(0).Item("ValorCredito"))
                    EntityObject.TipoFactor = IIf(IsDBNull(Table.Rows(0).Item("TipoFactor")), "", Table.Rows(0).Item("TipoFactor"))
                    EntityObject.MovimientoEnPeriodoActual = IIf(IsDBNull(Table.Rows(0).Item("MovimientoEnPeriodoActual")), 0, Table.Rows(0).Item("MovimientoEnPeriodoActual"))
                    EntityObject.DIASF = IIf(IsDBNull(Table.Rows(0).Item("DIASF")), 0, Table.Rows(0).Item("DIASF"))
                    EntityObject.DPXP = IIf(IsDBNull(Table.Rows(0).Item("DPXP")), 0, Table.Rows(0).Item("DPXP"))
                    EntityObject.DINCAP = IIf(IsDBNull(Table.Rows(0).Item("DINCAP")), 0, Table.Rows(0).Item("DINCAP"))
                    EntityObject.DIASM = IIf(IsDBNull(Table.Rows(0).Item("DIASM")), 0, Table.Rows(0).Item("DIASM"))
                    EntityObject.DIAST = IIf(IsDBNull(Table.Rows(0).Item("DIAST")), 0, Table.Rows(0).Item("DIAST"))
                    EntityObject.DIASO = IIf(IsDBNull(Table.Rows(0).Item("DIASO")), 0, Table.Rows(0).Item("DIASO"))
                    EntityObject.DIASP = IIf(IsDBNull(Table.Rows(0).Item("DIASP")), 0, Table.Rows(0).Item("DIASP"))
                    EntityObject.DIASR = IIf(IsDBNull(Table.Rows(0).Item("DIASR")), 0, Table.Rows(0).Item("DIASR"))
                    EntityObject.DIASS = IIf(IsDBNull(Table.Rows(0).Item("DIASS")), 0, Table.Rows(0).Item("DIASS"))
                    EntityObject.DIASC = IIf(IsDBNull(Table.Rows(0).Item("DIASC")), 0, Table.Rows(0).Item("DIASC"))
                    EntityObject.DDESC = IIf(IsDBNull(Table.Rows(0).Item("DDESC")), 0, Table.Rows(0).Item("DDESC"))
                    EntityObject.DIASX = IIf(IsDBNull(Table.Rows(0).Item("DIASX")), 0, Table.Rows(0).Item("DIASX"))
                    ' Last of the copied columns. This same list, in the same order, is repeated
                    ' in the Clave overload and in the field lists of Insert and Update.
                    EntityObject.DVAC = IIf(IsDBNull(Table.Rows(0).Item("DVAC")), 0, Table.Rows(0).Item("DVAC"))

                End If
            End If

            Return EntityObject

        Catch ex As Exception
            Dim Mensaje As String
            ' Only the text of the caught exception survives: the new Exception carries no inner
            ' exception, so its original type and stack trace don't reach the caller. A failure
            ' inside GetHeaderTableName, for instance, arrives as
            ' "CLS_TrabajadoresCalculoDAL.GetEntityObject: " followed by that helper's message.
            Mensaje = String.Format("CLS_TrabajadoresCalculoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Loads the first record whose Clave matches exactly and whose num_doc is positive. Like the
    ''' Id overload, it returns an empty new entity when nothing matches.
    ''' </summary>
    Public Function GetEntityObject(ByVal Clave As String) As CLS_TrabajadoresCalculoInfo
        Try
            'Forma header o head_table del libro.
            Dim HeaderTable As String
            HeaderTable = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            Dim Query As String
            ' Single quotes in Clave are doubled before it is placed between quotes, so a key of
            ' AB'C appears in the SQL as 'AB''C'. The num_doc > 0 test keeps rows with a zero or
            ' negative document number out of the match.
            Query = String.Format("Select * from {0} where num_doc > 0 and Clave = '{1}'", HeaderTable, Replace(Clave, "'", "''"))

            Dim Table As DataTable
            ' There is no ORDER BY, so if several positive-numbered rows share the same Clave, the
            ' database decides which one ends up in Rows(0).
            Table = SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)

            ' As in the Id overload, a lookup with no match returns this object unfilled.
            Dim EntityObject As New CLS_TrabajadoresCalculoInfo

            If Not Table Is Nothing Then
                If Table.Rows.Count > 0 Then


                    ' The copy block is identical to the one in the Id overload, with the same
                    ' null fallbacks; a column added to one has to be added to the other as well.
                    EntityObject.Id = IIf(IsDBNull(Table.Rows(0).Item("num_doc")), "", Table.Rows(0).Item("num_doc"))
                    EntityObject.Clave = IIf(IsDBNull(Table.Rows(0).Item("Clave")), "", Table.Rows(0).Item("Clave"))
                    EntityObject.ClaveCompania = IIf(IsDBNull(Table.Rows(0).Item("ClaveCompania")), "", Table.Rows(0).Item("ClaveCompania"))
                    EntityObject.ClaveSucursal = IIf(IsDBNull(Table.Rows(0).Item("ClaveSucursal")), "", Table.Rows(0).Item("ClaveSucursal"))
                    EntityObject.FechaUltimoMov = IIf(IsDBNull(Table.Rows(0).Item("FechaUltimoMov")), "", Table.Rows(0).Item("FechaUltimoMov"))
                    EntityObject.ClaveTipoNomina = IIf(IsDBNull(Table.Rows(0).Item("ClaveTipoNomina")), "", Table.Rows(0).Item("ClaveTipoNomina"))
                    EntityObject.DiasTrabajados = IIf(IsDBNull(Table.Rows(0).Item("DiasTrabajados")), 0, Table.Rows(0).Item("DiasTrabajados"))
                    EntityObject.TipoTrabajador = IIf(IsDBNull(Table.Rows(0).Item("TipoTrabajador")), "", Table.Rows(0).Item("TipoTrabajador"))
                    EntityObject.SueldoIntegrado = IIf(IsDBNull(Table.Rows(0).Item("SueldoIntegrado")), 0, Table.Rows(0).Item("SueldoIntegrado"))
                    EntityObject.SueldoDiario = IIf(IsDBNull(Table.Rows(0).Item("SueldoDiario")), 0, Table.Rows(0).Item("SueldoDiario"))
                    EntityObject.CategoriaFactor = IIf(IsDBNull(Table.Rows(0).Item("CategoriaFactor")), "", Table.Rows(0).Item("CategoriaFactor"))
                    EntityObject.DiasMovimiento = IIf(IsDBNull(Table.Rows(0).Item("DiasMovimiento")), 0, Table.Rows(0).Item("DiasMovimiento"))
                    EntityObject.SalarioAnterior = IIf(IsDBNull(Table.Rows(0).Item("SalarioAnterior")), 0, Table.Rows(0).Item("SalarioAnterior"))
                    EntityObject.ClaveDepartamento = IIf(IsDBNull(Table.Rows(0).Item("ClaveDepartamento")), "", Table.Rows(0).Item("ClaveDepartamento"))
                    EntityObject.ClavePuesto = IIf(IsDBNull(Table.Rows(0).Item("ClavePuesto")), "", Table.Rows(0).Item("ClavePuesto"))
                    EntityObject.Descanso1 = IIf(IsDBNull(Table.Rows(0).Item("Descanso1")), "", Table.Rows(0).Item("Descanso1"))
                    EntityObject.f_pvaca = IIf(IsDBNull(Table.Rows(0).Item("f_pvaca")), 0, Table.Rows(0).Item("f_pvaca"))
                    EntityObject.FechaIngreso = IIf(IsDBNull(Table.Rows(0).Item("FechaIngreso")), "", Table.Rows(0).Item("FechaIngreso"))
                    EntityObject.FechaAlta = IIf(IsDBNull(Table.Rows(0).Item("FechaAlta")), "", Table.Rows(0).Item("FechaAlta"))
                    EntityObject.f_vaca = IIf(IsDBNull(Table.Rows(0).Item("f_vaca")), 0, Table.Rows(0).Item("f_vaca"))
                    EntityObject.Aplica_Uma = IIf(IsDBNull(Table.Rows(0).Item("Aplica_Uma")), "", Table.Rows(0).Item("Aplica_Uma"))
                    EntityObject.FechaIniciaCredito = IIf(IsDBNull(Table.Rows(0).Item("FechaIniciaCredito")), "", Table.Rows(0).Item("FechaIniciaCredito"))
                    EntityObject.FechaOtorgamiento = IIf(IsDBNull(Table.Rows(0).Item("FechaOtorgamiento")), "", Table.Rows(0).Item("FechaOtorgamiento"))
                    EntityObject.ValorCredito = IIf(IsDBNull(Table.Rows(0).Item("ValorCredito")), 0, Table.Rows(0).Item("ValorCredito"))
                    EntityObject.TipoFactor = IIf(IsDBNull(Table.Rows(0).Item("TipoFactor")), "", Table.Rows(0).Item("TipoFactor"))
                    EntityObject.MovimientoEnPeriodoActual = IIf(IsDBNull(Table.Rows(0).Item("MovimientoEnPeriodoActual")), 0, Table.Rows(0).Item("MovimientoEnPeriodoActual"))
                    EntityObject.DIASF = IIf(IsDBNull(Table.Rows(0).Item("DIASF")), 0, Table.Rows(0).Item("DIASF"))
                    EntityObject.DPXP = IIf(IsDBNull(Table.Rows(0).Item("DPXP")), 0, Table.Rows(0).Item("DPXP"))
                    EntityObject.DINCAP = IIf(IsDBNull(Table.Rows(0).Item("DINCAP")), 0, Table.Rows(0).Item("DINCAP"))
                    EntityObject.DIASM = IIf(IsDBNull(Table.Rows(0).Item("DIASM")), 0, Table.Rows(0).Item("DIASM"))
                    EntityObject.DIAST = IIf(IsDBNull(Table.Rows(0).Item("DIAST")), 0, Table.Rows(0).Item("DIAST"))
                    EntityObject.DIASO = IIf(IsDBNull(Table.Rows(0).Item("DIASO")), 0, Table.Rows(0).Item("DIASO"))
                    EntityObject.DIASP = IIf(IsDBNull(Table.Rows(0).Item("DIASP")), 0, Table.Rows(0).Item("DIASP"))
                    EntityObject.DIASR = IIf(IsDBNull(Table.Rows(0).Item("DIASR")), 0, Table.Rows(0).Item("DIASR"))
                    EntityObject.DIASS = IIf(IsDBNull(Table.Rows(0).Item("DIASS")), 0, Table.Rows(0).Item("DIASS"))
                    EntityObject.DIASC = IIf(IsDBNull(Table.Rows(0).Item("DIASC")), 0, Table.Rows(0).Item("DIASC"))
                    EntityObject.DDESC = IIf(IsDBNull(Table.Rows(0).Item("DDESC")), 0, Table.Rows(0).Item("DDESC"))
                    EntityObject.DIASX = IIf(IsDBNull(Table.Rows(0).Item("DIASX")), 0, Table.Rows(0).Item("DIASX"))
                    EntityObject.DVAC = IIf(IsDBNull(Table.Rows(0).Item("DVAC")), 0, Table.Rows(0).Item("DVAC"))

                End If
            End If

            Return EntityObject

        Catch ex As Exception
            Dim Mensaje As String
            ' The message prefix is the same as in the Id overload, so the console line alone
            ' doesn't show which overload failed.
            Mensaje = String.Format("CLS_TrabajadoresCalculoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Builds one CLS_FieldValues per column and passes the list to InsertinBook with Nothing as
    ''' the third argument, returning the Integer that call gives back. Id is not in the list, so
    ''' any value set on the entity's Id is ignored by this method.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_TrabajadoresCalculoInfo) As Integer
        Try
            ' A Nothing argument reaches the Else branch, whose exception is caught by this
            ' method's own Catch and rewrapped. The caller then sees
            ' "CLS_TrabajadoresCalculoDAL.Insert: No recibí el parámetro de .".
            If Not EntityObject Is Nothing Then
                With EntityObject

                    ' Each entry pairs a column name with the entity's current value and, for some
                    ' columns, a FieldType. Entries without a FieldType are built from name and
                    ' value alone.
                    Dim FieldList As New List(Of CLS_FieldValues)

                    With EntityObject

                        ' Clave is the only field tagged FieldType.Key, both here and in Update.
                        FieldList.Add(New CLS_FieldValues("Clave", .Clave, FieldType.Key))
                        FieldList.Add(New CLS_FieldValues("ClaveCompania", .ClaveCompania))
                        FieldList.Add(New CLS_FieldValues("ClaveSucursal", .ClaveSucursal))
                        ' Date columns are tagged FieldType.Date and numeric ones
                        ' FieldType.Numeric, while text columns such as ClaveCompania carry no
                        ' tag. Choosing the tag to match how GetEntityObject reads the column back
                        ' keeps a new field consistent: empty string for date and text columns, 0
                        ' for numeric ones.
                        FieldList.Add(New CLS_FieldValues("FechaUltimoMov", .FechaUltimoMov, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("ClaveTipoNomina", .ClaveTipoNomina))
                        ' The numeric tags cover every column that GetEntityObject defaults to 0,
                        ' from DiasTrabajados through DVAC.
                        FieldList.Add(New CLS_FieldValues("DiasTrabajados", .DiasTrabajados, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("TipoTrabajador", .TipoTrabajador))
                        FieldList.Add(New CLS_FieldValues("SueldoIntegrado", .SueldoIntegrado, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("SueldoDiario", .SueldoDiario, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("CategoriaFactor", .CategoriaFactor))
                        FieldList.Add(New CLS_FieldValues("DiasMovimiento", .DiasMovimiento, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("SalarioAnterior", .SalarioAnterior, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("ClaveDepartamento", .ClaveDepartamento))
                        FieldList.Add(New CLS_FieldValues("ClavePuesto", .ClavePuesto))
                        FieldList.Add(New CLS_FieldValues("Descanso1", .Descanso1))
                        FieldList.Add(New CLS_FieldValues("f_pvaca", .f_pvaca, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("FechaIngreso", .FechaIngreso, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("FechaAlta", .FechaAlta, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("f_vaca", .f_vaca, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Aplica_Uma", .Aplica_Uma))
                        FieldList.Add(New CLS_FieldValues("FechaIniciaCredito", .FechaIniciaCredito, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("FechaOtorgamiento", .FechaOtorgamiento, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("ValorCredito", .ValorCredito, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("TipoFactor", .TipoFactor))
                        FieldList.Add(New CLS_FieldValues("MovimientoEnPeriodoActual", .MovimientoEnPeriodoActual, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASF", .DIASF, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DPXP", .DPXP, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DINCAP", .DINCAP, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASM", .DIASM, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIAST", .DIAST, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASO", .DIASO, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASP", .DIASP, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASR", .DIASR, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASS", .DIASS, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASC", .DIASC, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DDESC", .DDESC, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASX", .DIASX, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DVAC", .DVAC, FieldType.Numeric))

                    End With

                    'Inserción del documento.
                    Return Functions.InsertinBook(BookName, FieldList, Nothing, CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí el parámetro de .")
            End If

        Catch ex As Exception
            ' Same wrapping as in the reads: the console gets the prefixed message, and the new
            ' Exception keeps only that text. A failure in InsertinBook therefore reaches the
            ' caller as "CLS_TrabajadoresCalculoDAL.Insert: " followed by its message.
            Dim Mensaje As String
            Mensaje = String.Format("CLS_TrabajadoresCalculoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites an existing record. It builds the same field list as Insert and passes the entity's
    ''' Id separately to UpdateinBook along with BookName, returning the Integer that call reports.
    ''' An entity obtained from GetEntityObject already carries the row's num_doc in Id, which is
    ''' the value sent here.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_TrabajadoresCalculoInfo) As Integer
        Try
            ' The null check mirrors Insert. A Nothing argument raises the exception in the Else
            ' branch, which the Catch below rewraps.
            If Not EntityObject Is Nothing Then
                With EntityObject

                    Dim FieldList As New List(Of CLS_FieldValues)

                    With EntityObject

                        ' Clave is sent tagged as Key alongside the separate Id argument, so both
                        ' values reach UpdateinBook. This list should stay identical to the one in
                        ' Insert, field by field and tag by tag.
                        FieldList.Add(New CLS_FieldValues("Clave", .Clave, FieldType.Key))
                        FieldList.Add(New CLS_FieldValues("ClaveCompania", .ClaveCompania))
                        FieldList.Add(New CLS_FieldValues("ClaveSucursal", .ClaveSucursal))
                        FieldList.Add(New CLS_FieldValues("FechaUltimoMov", .FechaUltimoMov, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("ClaveTipoNomina", .ClaveTipoNomina))
                        FieldList.Add(New CLS_FieldValues("DiasTrabajados", .DiasTrabajados, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("TipoTrabajador", .TipoTrabajador))
                        FieldList.Add(New CLS_FieldValues("SueldoIntegrado", .SueldoIntegrado, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("SueldoDiario", .SueldoDiario, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("CategoriaFactor", .CategoriaFactor))
                        FieldList.Add(New CLS_FieldValues("DiasMovimiento", .DiasMovimiento, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("SalarioAnterior", .SalarioAnterior, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("ClaveDepartamento", .ClaveDepartamento))
                        FieldList.Add(New CLS_FieldValues("ClavePuesto", .ClavePuesto))
                        FieldList.Add(New CLS_FieldValues("Descanso1", .Descanso1))
                        FieldList.Add(New CLS_FieldValues("f_pvaca", .f_pvaca, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("FechaIngreso", .FechaIngreso, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("FechaAlta", .FechaAlta, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("f_vaca", .f_vaca, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Aplica_Uma", .Aplica_Uma))
                        FieldList.Add(New CLS_FieldValues("FechaIniciaCredito", .FechaIniciaCredito, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("FechaOtorgamiento", .FechaOtorgamiento, FieldType.Date))
                        FieldList.Add(New CLS_FieldValues("ValorCredito", .ValorCredito, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("TipoFactor", .TipoFactor))
                        FieldList.Add(New CLS_FieldValues("MovimientoEnPeriodoActual", .MovimientoEnPeriodoActual, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASF", .DIASF, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DPXP", .DPXP, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DINCAP", .DINCAP, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASM", .DIASM, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIAST", .DIAST, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASO", .DIASO, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASP", .DIASP, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASR", .DIASR, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASS", .DIASS, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASC", .DIASC, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DDESC", .DDESC, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DIASX", .DIASX, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("DVAC", .DVAC, FieldType.Numeric))

                    End With

                    'Actualización del documento.
                    Return Functions.UpdateinBook(BookName, FieldList, Nothing, .Id, CONFIG.SystemConnectionString)

                End With
            Else
                ' Rewrapped by the Catch below, so the caller receives
                ' "CLS_TrabajadoresCalculoDAL.Update: No recibí el parámetro de .".
                Throw New Exception("No recibí el parámetro de .")
            End If


        Catch ex As Exception
            Dim Mensaje As String
            ' Failures from UpdateinBook or from reading the entity's properties end up here. The
            ' caller receives a plain Exception with this prefix and no inner exception attached.
            Mensaje = String.Format("CLS_TrabajadoresCalculoDAL.Update: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

End Class
End Namespace
