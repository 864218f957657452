' Loads a worker's kardex data from SQL Server stored procedures into the private fields of this
' partial CLS_TRABAJADOR, and builds fully populated worker objects. Each loader opens its own
' connection, runs a procedure keyed by _CLAVE_TRABAJADOR, and copies the first returned row into
' fields, substituting defaults for DBNull. It then copies company, branch, department, position
' and salaries into the _old_ fields. The date-based loader reuses its command for a second
' procedure that looks up a category for the loaded position. The shared builders set the key,
' call LoadKardexBasico, then run further loaders in a fixed order.
Imports System.Data.SqlClient

Imports LORVAVEX.DATOS
Imports LORVAVEX.TRABAJADOR

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR
#Region " Propiedades Privadas "

#End Region

#Region "Kardex Empieza aqui............."

#Region " Obtener Properties de las Tablas del Kardex"

    ''' <summary>
    ''' _CLAVE_TRABAJADOR must be set before calling. If the procedure returns no row, every field
    ''' keeps its previous value, yet the _old_ fields are still overwritten from those values.
    ''' Errors are only shown in a message box and swallowed, so the caller cannot tell a failed
    ''' load from a successful one.
    ''' </summary>
    Public Sub LoadKardexBasicoRema()
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            ' CommandTimeout is in seconds, so 30000 allows the procedure to run for over eight
            ' hours before timing out.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorDatosGeneralRema_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            If (Not dt Is Nothing) Then
                If (dt.Rows.Count > 0) Then
                    With dt.Rows(0)
                        ' IIf reads the column in both branches, which returns DBNull without
                        ' throwing. Text columns default to "", amounts to 0 and dates to Nothing.
                        _nombre = IIf(Not IsDBNull(.Item("nombre")), .Item("nombre"), "")
                        _paterno = IIf(Not IsDBNull(.Item("paterno")), .Item("paterno"), "")
                        _materno = IIf(Not IsDBNull(.Item("materno")), .Item("materno"), "")
                        _CLAVE_COMPANIA = IIf(Not IsDBNull(.Item("CLAVE_COMPANIA")), .Item("CLAVE_COMPANIA"), "")
                        _CLAVE_SUCURSAL = IIf(Not IsDBNull(.Item("CLAVE_SUCURSAL")), .Item("CLAVE_SUCURSAL"), "")
                        _CLAVE_DEPTO = IIf(Not IsDBNull(.Item("CLAVE_DEPTO")), .Item("CLAVE_DEPTO"), "")
                        _CLAVE_PUESTO = IIf(Not IsDBNull(.Item("CLAVE_PUESTO")), .Item("CLAVE_PUESTO"), "")
                        _CLAVE_CENTRO = IIf(Not IsDBNull(.Item("CLAVE_CENTRO")), .Item("CLAVE_CENTRO"), "")
                        _sueldo_diario = IIf(Not IsDBNull(.Item("sueldo_diario")), .Item("sueldo_diario"), 0)
                        _sueldo_integrado = IIf(Not IsDBNull(.Item("sueldo_integrado")), .Item("sueldo_integrado"), 0)
                        _sueldo_variable = IIf(Not IsDBNull(.Item("sueldo_variable")), .Item("sueldo_variable"), 0)
                        _sueldo_infonavit = IIf(Not IsDBNull(.Item("sueldo_infonavit")), .Item("sueldo_infonavit"), 0)
                        _sueldo_mensual = IIf(Not IsDBNull(.Item("sueldo_mensual")), .Item("sueldo_mensual"), 0)
                        _fecha_alta = IIf(Not IsDBNull(.Item("fecha_alta")), .Item("fecha_alta"), Nothing)
                        _fecha_ingreso = IIf(Not IsDBNull(.Item("fecha_ingreso")), .Item("fecha_ingreso"), Nothing)
                        _fecha_baja = IIf(Not IsDBNull(.Item("fecha_baja")), .Item("fecha_baja"), Nothing)
                        _tipo_factor = IIf(Not IsDBNull(.Item("tipo_factor")), .Item("tipo_factor"), "")
                        _factor_integracion = IIf(Not IsDBNull(.Item("factor")), .Item("factor"), 0)
                        _antfactor = IIf(Not IsDBNull(.Item("antiguedad")), .Item("antiguedad"), 0)
                        ' A missing requisition value becomes "NO" rather than an empty string.
                        _req_personal = IIf(Not IsDBNull(.Item("REQUISICION")), .Item("REQUISICION"), "NO")
                        ' When vigente is null, _activo is left untouched. Otherwise it is true
                        ' only for "SI" after trimming and upper-casing, so " si " gives True and
                        ' "NO" gives False.
                        If Not IsDBNull(.Item("vigente")) Then
                            _activo = IIf(UCase(Trim(.Item("vigente"))) = "SI", True, False)
                        End If
                    End With
                End If
            End If
            ' Copies the values just loaded into the _old_ fields, so they remain available after
            ' the current fields are edited.
            _old_compania = _CLAVE_COMPANIA
            _old_sucursal = _CLAVE_SUCURSAL
            _old_depto = _CLAVE_DEPTO
            _old_puesto = _CLAVE_PUESTO
            _old_salario_diario = _sueldo_diario
            _old_salario_integrado = _sueldo_integrado
        Catch ex As Exception
            ' The exception is not rethrown. The Finally block still releases the connection.
            MessageBox.Show("LoadKardexBasico : " + ex.Message)
        Finally
            ' Each IsNot Nothing check covers an exception raised before that object was created,
            ' for example when cnn.Open fails.
            If cnn IsNot Nothing Then cnn.Close()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the worker as of Fecha. Unlike LoadKardexBasicoRema, it reads APLICA_DEV_ISR and
    ''' Fecha_Antiguedad instead of antiguedad and REQUISICION, and it then fetches the position
    ''' category. Any error is shown and then rethrown.
    ''' </summary>
    Public Sub LoadKardexBasicoByFecha(ByVal Fecha As Date)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorDatosGeneralByFecha_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@fecha", Fecha)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            If (Not dt Is Nothing) Then
                If (dt.Rows.Count > 0) Then
                    With dt.Rows(0)
                        _nombre = IIf(Not IsDBNull(.Item("nombre")), .Item("nombre"), "")
                        _paterno = IIf(Not IsDBNull(.Item("paterno")), .Item("paterno"), "")
                        _materno = IIf(Not IsDBNull(.Item("materno")), .Item("materno"), "")
                        _CLAVE_COMPANIA = IIf(Not IsDBNull(.Item("CLAVE_COMPANIA")), .Item("CLAVE_COMPANIA"), "")
                        _CLAVE_SUCURSAL = IIf(Not IsDBNull(.Item("CLAVE_SUCURSAL")), .Item("CLAVE_SUCURSAL"), "")
                        _CLAVE_DEPTO = IIf(Not IsDBNull(.Item("CLAVE_DEPTO")), .Item("CLAVE_DEPTO"), "")
                        _CLAVE_PUESTO = IIf(Not IsDBNull(.Item("CLAVE_PUESTO")), .Item("CLAVE_PUESTO"), "")
                        _CLAVE_CENTRO = IIf(Not IsDBNull(.Item("CLAVE_CENTRO")), .Item("CLAVE_CENTRO"), "")
                        _sueldo_diario = IIf(Not IsDBNull(.Item("sueldo_diario")), .Item("sueldo_diario"), 0)
                        _sueldo_integrado = IIf(Not IsDBNull(.Item("sueldo_integrado")), .Item("sueldo_integrado"), 0)
                        _sueldo_variable = IIf(Not IsDBNull(.Item("sueldo_variable")), .Item("sueldo_variable"), 0)
                        _sueldo_infonavit = IIf(Not IsDBNull(.Item("sueldo_infonavit")), .Item("sueldo_infonavit"), 0)
                        _sueldo_mensual = IIf(Not IsDBNull(.Item("sueldo_mensual")), .Item("sueldo_mensual"), 0)
                        _fecha_alta = IIf(Not IsDBNull(.Item("fecha_alta")), .Item("fecha_alta"), Nothing)
                        _fecha_ingreso = IIf(Not IsDBNull(.Item("fecha_ingreso")), .Item("fecha_ingreso"), Nothing)
                        _fecha_baja = IIf(Not IsDBNull(.Item("fecha_baja")), .Item("fecha_baja"), Nothing)
                        _tipo_factor = IIf(Not IsDBNull(.Item("tipo_factor")), .Item("tipo_factor"), "")
                        _factor_integracion = IIf(Not IsDBNull(.Item("factor")), .Item("factor"), 0)
                        ' AndAlso compares with "SI" only when the column is not null. The match
                        ' is exact, with no trimming or case folding, so "si" gives False.
                        _Aplica_Dev_ISR = IIf(Not IsDBNull(.Item("APLICA_DEV_ISR")) AndAlso .Item("APLICA_DEV_ISR") = "SI", True, False)
                        _fecha_antiguedad = IIf(Not IsDBNull(.Item("Fecha_Antiguedad")), .Item("Fecha_Antiguedad"), Nothing)
                        If Not IsDBNull(.Item("vigente")) Then
                            _activo = IIf(UCase(Trim(.Item("vigente"))) = "SI", True, False)
                        End If
                    End With
                End If
            End If
            _old_compania = _CLAVE_COMPANIA
            _old_sucursal = _CLAVE_SUCURSAL
            _old_depto = _CLAVE_DEPTO
            _old_puesto = _CLAVE_PUESTO
            _old_salario_diario = _sueldo_diario
            _old_salario_integrado = _sueldo_integrado

            ' "C" is the default category. It stays when the lookup returns no row or a null
            ' categoria.
            _categoria_factor = "C"
            ' The same open connection and command are reused. Clearing the parameters keeps
            ' @CLAVE_TRABAJADOR and @fecha from being sent to the category procedure.
            da.Dispose()
            cmd.Parameters.Clear()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorPuestoCategoria_"
            ' The keys come from the first query. If that query returned no row, they hold
            ' whatever the fields contained before the call.
            cmd.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            cmd.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO.Trim)
            da = New SqlDataAdapter(cmd)
            ' A fresh table keeps the worker row from the first query from mixing with the
            ' category result.
            dt.Dispose()
            dt = New DataTable
            da.Fill(dt)
            If (Not dt Is Nothing) Then
                If (dt.Rows.Count > 0) Then
                    With dt.Rows(0)
                        _categoria_factor = IIf(Not IsDBNull(.Item("categoria")), .Item("categoria"), "C")
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("LoadKardexBasicoByFecha : " + ex.Message)
            ' Rethrowing after the message lets callers see the failure, unlike
            ' LoadKardexBasicoRema.
            Throw
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

#End Region

#Region " Cargar Trabajador en Kardex "

    ''' <summary>
    ''' Creates a new worker, trims the key before storing it, and delegates the actual loading to
    ''' LoadKardexBasico.
    ''' </summary>
    Public Overloads Shared Function GetTrabajadorKardexBasico(ByVal ClaveTrabajador As String) As CLS_TRABAJADOR
        Dim objTrabajador As New CLS_TRABAJADOR
        objTrabajador.Clave = ClaveTrabajador.Trim
        objTrabajador.LoadKardexBasico()
        Return objTrabajador
    End Function

    ''' <summary>
    ''' Order matters: the basic load must run first because it fills the key fields the later
    ''' loaders depend on, such as ClaveCompania.
    ''' </summary>
    Public Shared Function GetTrabajadorKardexTotal(ByVal ClaveTrabajador As String) As CLS_TRABAJADOR
        Try
            Dim objTrabajador As CLS_TRABAJADOR
            objTrabajador = CLS_TRABAJADOR.GetTrabajadorKardexBasico(ClaveTrabajador)
            objTrabajador.GetTrabajadorDatosRh()
            objTrabajador.GetTrabajadorDatosNomina()
            objTrabajador.GetTrabajadorDatosInfonavit()
            objTrabajador.GetTrabajadorDatosExtras()
            objTrabajador.GetTrabajadorDatosPension()
            ' Passes the company key set by the basic load, trimmed. A basic load that found no
            ' row leaves it at the object's initial value.
            objTrabajador.GetTrabajadorRequisitosContratacion(objTrabajador.ClaveCompania.Trim)
            objTrabajador.GetTrabajadorTieneNotas()
            Return objTrabajador
        Catch ex As Exception
            ' After the message, execution reaches End Function without a Return, so the function
            ' returns Nothing and callers must check for it.
            MessageBox.Show("GetTrabajadorKardexTotal : " + ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
End Namespace
