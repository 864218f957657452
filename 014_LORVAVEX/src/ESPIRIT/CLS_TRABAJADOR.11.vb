Imports System.Data.SqlClient
Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR
#Region " Creacion de Campos Privados"
    '-- vars miembro de la clase
    'Nuevos Campos INFONAVIT
    'Nuevos Campos IMSS

#End Region

#Region " Creacion de Funciones y Procedimientos"

    ''' <summary>
    ''' ClaveTrabajador is sent untrimmed while RFC and Empresa are trimmed. RFC or Empresa set to
    ''' Nothing makes Trim throw, which is reported and returns False.
    ''' </summary>
    Public Shared Function ValidaRFCTrabajador(ByVal ClaveTrabajador As String, ByVal RFC As String, ByVal Empresa As String) As Boolean
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours (30000 / 3600)
                ' before the call times out.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_ValidaRFCTrabajador_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@rfc", RFC.Trim())
                .Parameters.Add("@empresa", Empresa.Trim())

                ''-- ejecutamos los parametros
                Dim n As Boolean
                ' A scalar of Nothing (no row) converts to False. A DBNull scalar fails the
                ' conversion, the error is shown, and the function returns the Boolean default
                ' False. A failed call and a False result therefore look the same to the caller.
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("ValidaRFCTrabajador : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    Public Shared Function ValidaAfiliacionTrabajador(ByVal ClaveTrabajador As String, ByVal Afiliacion As String, ByVal Empresa As String) As Boolean
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_ValidaAfiliacionTrabajador_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@afiliacion", Afiliacion.Trim())
                .Parameters.Add("@empresa", Empresa.Trim())

                ''-- ejecutamos los parametros
                Dim n As Boolean
                ' The conversion rules from ValidaRFCTrabajador apply: no row or a shown error
                ' gives False.
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("ValidaAfiliacionTrabajador : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the procedure's scalar as a String instead of a Boolean, and trims all three inputs.
    ''' Parameters bind by name for a stored procedure, so their different order here does not
    ''' matter.
    ''' </summary>
    Public Shared Function ValidaAfiliacionTrabajadorRef(ByVal ClaveTrabajador As String, ByVal Afiliacion As String, ByVal Empresa As String) As String
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_ValidaAfiliacionTrabajadorRef_"
                .Parameters.Add("@empresa", Empresa.Trim())
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim())
                .Parameters.Add("@afiliacion", Afiliacion.Trim())

                ''-- ejecutamos los parametros
                Dim n As String
                ' Nothing (no row) gives Nothing. DBNull cannot convert to String, so the error is
                ' shown and Nothing is returned.
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("ValidaAfiliacionTrabajadorRef : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    Public Shared Function ValidaCURPTrabajador(ByVal ClaveTrabajador As String, ByVal CURP As String, ByVal Empresa As String) As Boolean
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_ValidaCURPTrabajador_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@CURP", CURP.Trim())
                .Parameters.Add("@empresa", Empresa.Trim())


                ''-- ejecutamos los parametros
                Dim n As Boolean
                ' The conversion rules from ValidaRFCTrabajador apply: no row or a shown error
                ' gives False.
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("ValidaCURPTrabajador : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' ClaveTrabajador has no declared type, so it is an Object and is sent as-is, with no Trim.
    ''' </summary>
    Public Shared Function ExisteTrabajador(ByVal ClaveTrabajador) As Boolean
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetExisteClaveTrabajador_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

                ''-- ejecutamos los parametros
                Dim n As Boolean
                ' The conversion rules from ValidaRFCTrabajador apply: no row or a shown error
                ' gives False.
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("ExisteTrabajador : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the procedure yields no row or the call fails, so callers must check
    ''' the result before using it as a key.
    ''' </summary>
    Public Shared Function GetNextClaveTrabajador() As String
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_TRABAJADOR_GetTrabajadorNextClave_"

                ''-- ejecutamos los parametros
                Dim n As String
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.GetNextClaveTrabajador : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' CveEmpresa must not be Nothing, since Trim is called on it before the query runs.
    ''' </summary>
    Public Shared Function GetNextClaveTrabajadorByEmpresa(ByVal CveEmpresa As String) As String
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_TRABAJADOR_GetTrabajadorNextClaveByEmpresa_"
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())

                ''-- ejecutamos los parametros
                Dim n As String
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.GetNextClaveTrabajadorByEmpresa : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    Public Function Alta() As Integer
        ' Each step runs in order and, at least in InsertDatosGenerales and InsertDatosRH, opens
        ' its own connection and catches its own errors. A failing step shows a message and the
        ' next step still runs, except InsertDatosGenerales, whose failure ends the process.
        ' Rows written earlier stay written. All "A" movements are dated with _fecha_alta.
        Try
            ''-- Proceso de Alta para los Trabajadores
            Me._fecha_ingreso = Nothing
            ''-- Insert Datos Generales
            InsertDatosGenerales()

            ''-- Insert Datos RH 
            InsertDatosRH()

            ''-- Insert Datos Nomina
            InsertDatosNomina()

            ''-- Insert Datos Imss
            InsertDatosImssInfonavit()

            ''-- Insert Datos Extras
            InsertDatosExtras()

            ''-- Insert Datos Pension
            InsertDatosPension()

            ''-- Insert Movimiento Afiliatorio --> En los ingresos se utiliza el concepto de Alta
            InsertMovimientoAfiliatorio(Me._CLAVE_COMPANIA.Trim(), Me._fecha_alta, Me._fecha_alta, "A", Me._sueldo_diario, Me._sueldo_variable, Me._sueldo_integrado, Me._sueldo_infonavit, Me._cve_cambio_puesto, "", "")

            ''-- Insert Requisitos Contratacion
            InsertRequisitosContratacion()

            ''-- Insert Movimiento Historial Sucursal
            InsertMovimientoHistorialSucursal(Me._fecha_alta, Me._CLAVE_SUCURSAL, "A", Me._CLAVE_COMPANIA, Me._ReemplazaSUC, "")

            ''-- Insert Movimiento Historial Depto
            InsertMovimientoHistorialDepartamento(Me._fecha_alta, Me._CLAVE_DEPTO, "A", Me._CLAVE_COMPANIA, Me._ReemplazaDEP, "")

            ''-- Insert Movimiento Historial Puesto
            InsertMovimientoHistorialPuesto(Me._fecha_alta, Me._CLAVE_PUESTO, "A", Me._cambio_puesto, Me._CLAVE_COMPANIA, Me._ReemplazaPUE, "")

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.Alta : " & ex.Message)
        End Try
    End Function

    Public Function Baja() As Integer
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand
        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertTrabajadorBaja_"
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
                .Parameters.Add("@fecha_baja", Me._fecha_baja)
                .Parameters.Add("@fecha_imss", Me._fecha_imss)
                .Parameters.Add("@motivo_baja", Me._motivo_baja)
                .Parameters.Add("@clasificacion", Me._clasificacion_baja)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
                .Parameters.Add("@CLAVE_EMPRESA", Me._CLAVE_COMPANIA.Trim())

                ''-- ejecutamos los parametros
                Dim n As Integer
                n = .ExecuteNonQuery()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("Baja : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the same company, worker and termination date as Baja, under different parameter
    ''' names. Nothing in this method calls Baja, so the caller decides the order of the two.
    ''' </summary>
    Public Function FiniquitoBaja() As Integer
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand
        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FIN_InsertaFiniquitoBaja_"
                .Parameters.Add("@CVEEMP", Me._CLAVE_COMPANIA.Trim())
                .Parameters.Add("@CVETRA", Me._CLAVE_TRABAJADOR)
                .Parameters.Add("@fbaja", Me._fecha_baja)

                ''-- ejecutamos la consulta
                Dim n As Integer
                n = .ExecuteNonQuery()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("FiniquitoBaja : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Alta but updates the existing rows instead of inserting them. All "R" movements are
    ''' dated with _fecha_ingreso, so that field must be set before calling.
    ''' </summary>
    Public Function Reingreso() As Integer
        ' "RCA" is passed as the last argument of the "R" affiliation movement only when seniority
        ' is respected. Otherwise an empty string is sent.
        Dim gSuT As String = IIf(Me._RespetaAntiguedad = True, "RCA", "")

        Try
            ''-- Proceso de Alta para los Trabajadores

            ''-- Update Datos Generales
            UpdateDatosGenerales()

            ''-- Update Datos RH 
            UpdateDatosRH()

            ''-- Update Datos Nomina
            UpdateDatosNomina()

            ''-- Update Datos Imss
            UpdateDatosImssInfonavit()

            ''-- Update Datos Extras
            UpdateDatosExtras()

            ''-- Update Datos Pension
            UpdateDatosPension()

            ' Runs only when balances are not kept, and before the contract requirements and the
            ' "R" affiliation movement. Both codes are cleared with separate calls, and their
            ' order follows the calls as written.
            If Not Me._ConservaSaldo Then
                NoConservaSaldos("54")
                NoConservaSaldos("54A")
            End If

            ''-- Update Requisitos Contratacion
            UpdateRequisitosContratacion()

            ''-- Insert Movimiento Afiliatorio
            InsertMovimientoAfiliatorio(Me._CLAVE_COMPANIA.Trim(), Me._fecha_ingreso, Me._fecha_ingreso, "R", Me._sueldo_diario, Me._sueldo_variable, Me._sueldo_integrado, Me._sueldo_infonavit, Me._cve_cambio_puesto, "", gSuT.Trim)

            ''-- Insert Movimiento Historial Sucursal
            InsertMovimientoHistorialSucursal(Me._fecha_ingreso, Me._CLAVE_SUCURSAL, "R", Me._CLAVE_COMPANIA.Trim(), Me._ReemplazaSUC, "")

            ''-- Insert Movimiento Historial Depto
            InsertMovimientoHistorialDepartamento(Me._fecha_ingreso, Me._CLAVE_DEPTO, "R", Me._CLAVE_COMPANIA.Trim(), Me._ReemplazaDEP, "")

            ''-- insert movimiento historial puesto
            Me._cambio_puesto = IIf(Me._CLAVE_PUESTO.Trim() <> Me._old_puesto.Trim(), Me._cambio_puesto, "")
            ' The previous line blanks _cambio_puesto unless the position differs from
            ' _old_puesto, so a rehire into the same position records no position-change reason.
            ' _old_puesto must not be Nothing here, or Trim throws and this history row is
            ' skipped.
            InsertMovimientoHistorialPuesto(Me._fecha_ingreso, Me._CLAVE_PUESTO, "R", Me._cambio_puesto, Me._CLAVE_COMPANIA.Trim(), Me._ReemplazaPUE, "")

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.Reingreso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Updates are written first, then history rows only for values that differ from the _old_*
    ''' fields. _old_sucursal, _old_depto and _old_puesto must be non-Nothing, because Trim on
    ''' Nothing throws and stops the remaining history inserts.
    ''' </summary>
    Public Function Modificacion() As Integer
        ''-- Rutina para la Modificacion de los trabajadores
        Try
            ''-- Update Datos Generales
            UpdateDatosGenerales()

            ''-- Update Datos RH 
            UpdateDatosRH()

            ''-- Update Datos Nomina
            UpdateDatosNomina()

            ''-- Update Datos Imss
            UpdateDatosImssInfonavit()

            ''-- Update Datos Extras
            UpdateDatosExtras()

            ''-- Update Datos Pension
            UpdateDatosPension()

            ''-- Update Requisitos Contratacion
            UpdateRequisitosContratacion()

            ''-- Si la fecha imss viene vacia, es que no hay movimantes afil
            If Me._fecha_imss = Nothing Then
                ' An unset _fecha_imss is Nothing (DateTime.MinValue). It is replaced with today's
                ' date so every "M" movement below gets a real date. Set it before calling to
                ' backdate the changes.
                Me._fecha_imss = Date.Now.Date
            End If

            ''-- Insertamos los cambios afiliatorio
            If Me._sueldo_diario <> Me._old_salario_diario Or _
               Me._sueldo_integrado <> Me._old_salario_integrado Then

                ''-- Insertamos el cambio de los salarios trabajadores
                If IsDate(Me._fecha_imss) Then InsertMovimientoAfiliatorio(Me._CLAVE_COMPANIA, Me._fecha_imss, Me._fecha_imss, "M", Me._sueldo_diario, Me._sueldo_variable, Me._sueldo_integrado, Me._sueldo_infonavit, Me._cve_cambio_puesto, "", "")
            End If

            ''-- Si cambio la sucursal Insertamos el movimiento
            If Me._CLAVE_SUCURSAL.Trim() <> Me._old_sucursal.Trim() Then
                ' The branch movement uses the same _fecha_imss date as the salary movement.
                InsertMovimientoHistorialSucursal(Me._fecha_imss, Me._CLAVE_SUCURSAL, "M", Me._CLAVE_COMPANIA.Trim(), Me._ReemplazaSUC, "")
            End If

            ''-- Si cambio el depto Insertamos el movimiento
            If Me._CLAVE_DEPTO.Trim() <> Me._old_depto.Trim() Then
                InsertMovimientoHistorialDepartamento(Me._fecha_imss, Me._CLAVE_DEPTO, "M", Me._CLAVE_COMPANIA.Trim(), Me._ReemplazaDEP, "")
            End If

            ''-- Si cambio el puesto Insertamos el movimiento
            If Me._CLAVE_PUESTO.Trim() <> Me._old_puesto.Trim() Then
                InsertMovimientoHistorialPuesto(Me._fecha_imss, Me._CLAVE_PUESTO, "M", Me._cambio_puesto, Me._CLAVE_COMPANIA.Trim(), Me._ReemplazaPUE, "")
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.Modificacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns APLICO from the first returned row. No rows, a NULL value or a shown error all give
    ''' False.
    ''' </summary>
    Public Function AplicaAfiliatorioCRP(ByVal CveEmp As String, ByVal CveTrab As String, ByVal SucOri As String, ByVal SucDes As String, ByVal Fecha As Date) As Boolean
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlConnection
        Dim gComando As SqlCommand
        Dim gRegistro As SqlDataAdapter

        ''-- creamos el objeto dataset
        Dim dtConceptos As New DataTable()
        Dim dr As DataRow

        Dim _aplico As Boolean = False

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand
            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_TRABAJADOR_AplicaAfiliatorioCRP_"
                .Parameters.Add("@CVEEMP", CveEmp.Trim())
                .Parameters.Add("@CVETRA", CveTrab.Trim())
                .Parameters.Add("@SUCORI", SucOri.Trim())
                .Parameters.Add("@SUCDES", SucDes.Trim())
                .Parameters.Add("@FECHA", Fecha)
                ''-- obtenemos los datos en el data set
                gRegistro = New SqlClient.SqlDataAdapter(gComando)
                ' The connection is already open, so Fill leaves it open, and Finally closes it.
                gRegistro.Fill(dtConceptos)
                ''-- si regreso al menos 1 registro
                If dtConceptos IsNot Nothing Then
                    If dtConceptos.Rows.Count > 0 Then
                        ''-- obtenemos el primer registro
                        dr = dtConceptos.Rows(0)
                        ''-- obtenemos los datos del primer registro
                        _aplico = IIf(Not IsDBNull(dr.Item("APLICO")), dr.Item("APLICO"), False)
                    End If
                End If
            End With
            Return _aplico
        Catch ex As Exception
            MessageBox.Show("AplicaAfiliatorioCRP : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The scalar is converted to Integer, so Nothing gives 0. Unidad is sent untrimmed while the
    ''' codes are trimmed.
    ''' </summary>
    Public Function ActualizaMovimientoMateriales(ByVal Operacion As String, ByVal id As Integer, ByVal CveMaterial As String, ByVal Fecha As Date, ByVal Unidad As String, ByVal CveEmpresa As String) As Integer
        ''-- objetos de ADO para realizar la transaccion
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand

        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_ActualizaMovimientosMateriales_"
                .Parameters.Add("@OPERACION", Operacion.Trim())
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
                .Parameters.Add("@ID", id)
                .Parameters.Add("@CLAVE", CveMaterial.Trim())
                .Parameters.Add("@FECHA", Fecha)
                .Parameters.Add("@UNIDADES", Unidad)
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())

                ''-- ejecutamos los parametros
                Dim n As Integer
                n = .ExecuteScalar()

                ''-- retornamos la clave obtenida
                Return n
            End With
        Catch ex As Exception
            MessageBox.Show("ActualizaMovimientoMateriales : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Function

    Private Sub InsertDatosGenerales()
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand
        Dim intRes As Integer
        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertTrabajadorDatosGenerales_"
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
                .Parameters.Add("@nombre", Me._nombre)
                .Parameters.Add("@paterno", Me._paterno)
                .Parameters.Add("@materno", Me._materno)
                .Parameters.Add("@CLAVE_COMPANIA", Me._CLAVE_COMPANIA)
                .Parameters.Add("@CLAVE_SUCURSAL", Me._CLAVE_SUCURSAL)
                .Parameters.Add("@CLAVE_CENTRO", Me._CLAVE_CENTRO)
                .Parameters.Add("@CLAVE_DEPTO", Me._CLAVE_DEPTO)
                .Parameters.Add("@CLAVE_PUESTO", Me._CLAVE_PUESTO)
                .Parameters.Add("@CLAVE_FACTOR", Me._tipo_factor)
                .Parameters.Add("@factor", Me._factor_integracion)
                .Parameters.Add("@sueldo_diario", Me._sueldo_diario)
                .Parameters.Add("@sueldo_integrado", Me._sueldo_integrado)
                .Parameters.Add("@sueldo_variable", Me._sueldo_variable)
                .Parameters.Add("@sueldo_infonavit", Me._sueldo_infonavit)
                .Parameters.Add("@tipo_trabajador", Me._tipo_trabajador)
                ' IIf yields an Object, so the parameter carries either DBNull or the Date.
                ' DateTime.MinValue never reaches the database.
                .Parameters.Add("@fecha_ingreso", IIf(Me._fecha_ingreso = Nothing, DBNull.Value, Me._fecha_ingreso))
                .Parameters.Add("@fecha_alta", Me._fecha_alta)
                .Parameters.Add("@vigente", Me._activo)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
                .Parameters.Add("@sueldo_mensual", Me._sueldo_mensual)
                .Parameters.Add("@CVE_CAMBIO_PUESTO", Me._cve_cambio_puesto.Trim())
                ' The same rule as @fecha_ingreso applies: an unset seniority date is sent as
                ' DBNull.
                .Parameters.Add("@fecha_antiguedad", IIf(Me._fecha_antiguedad = Nothing, DBNull.Value, Me._fecha_antiguedad))
                .Parameters.Add("@antiguedad", Me._antiguedad)
                .Parameters.Add("@req_personal", Me._req_personal.Trim())

                ''-- ejecutamos los parametros
                intRes = .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("InsertDatosGenerales : " & ex.Message)
            Throw
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Sub

    Private Sub InsertDatosRH()
        Dim gConexion As SqlClient.SqlConnection
        Dim gComando As SqlClient.SqlCommand
        Dim intRes As Integer
        Try
            ''-- creamos la conexion
            gConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConexion.Open()

            ''-- creamos el comando
            gComando = New SqlCommand

            ''-- declaramos las propiedades del comando
            With gComando
                .Connection = gConexion
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertTrabajadorDatosRH_"
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
                .Parameters.Add("@calle", Me._calle)
                .Parameters.Add("@numero", Me._numero)
                .Parameters.Add("@colonia", Me._colonia)
                .Parameters.Add("@cp", Me._cp)
                .Parameters.Add("@telefono1", Me._telefono1)
                .Parameters.Add("@telefono2", Me._telefono2)
                .Parameters.Add("@telefono3", Me._telefono3)
                .Parameters.Add("@poblacion", Me._poblacion)
                .Parameters.Add("@padre", Me._padre)
                .Parameters.Add("@madre", Me._madre)
                .Parameters.Add("@sexo", Me._sexo)
                .Parameters.Add("@estado_civil", Me._estado_civil)
                .Parameters.Add("@fecha_nacimiento", Me._fecha_nacimiento)
                .Parameters.Add("@nacionalidad", Me._nacionalidad)
                ' In VB a String compared with Nothing matches both Nothing and "", so either one
                ' is sent as "".
                .Parameters.Add("@escolaridad", IIf(Me._escolaridad = Nothing, "", Me._escolaridad))
                .Parameters.Add("@carrera", IIf(Me._carrera = Nothing, "", Me._carrera))
                .Parameters.Add("@estado", IIf(Me._estado = Nothing, "", Me._estado))
                .Parameters.Add("@lugar_nacimiento", IIf(Me._lugar_nacimiento = Nothing, "", Me._lugar_nacimiento))
                ' This uses the login, while InsertDatosGenerales and Baja send the initials.
                .Parameters.Add("@USUARIO", gUSUARIO.Login)
                .Parameters.Add("@localidad", Me._localidad.Trim())
                .Parameters.Add("@estadonivel", Me._EstadoNivel)
                .Parameters.Add("@cveinstituto", Me._cveinstituto.Trim())

                ''-- ejecutamos los parametros
                intRes = .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("InsertDatosRH : " & ex.Message)
        Finally
            ''-- liberamos los recursos usados
            gConexion.Close()
            If gComando IsNot Nothing Then gComando.Dispose()
            gConexion.Dispose()
        End Try
    End Sub

#End Region

End Class
End Namespace
