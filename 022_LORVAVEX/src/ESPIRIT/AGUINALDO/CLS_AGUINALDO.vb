' Wraps a set of SQL Server stored procedures for annual bonus and annual adjustment processing,
' returning their result sets as DataTables or running them for their side effects. Properties
' hold the inputs for the parameterless CalculoDeAguinaldo, AjusteAnual and
' UpdateTrabajadorAjusteEstatus_ overloads, which forward those fields to the parameterized
' versions. Every database method opens its own connection from gCONFIG.CONN_STRING_SIST, calls
' one procedure with named parameters, and releases the command, adapter and connection in
' Finally. On any exception a method shows a message box with the method name and message, and the
' value-returning ones then return Nothing. No connection or transaction is shared between calls,
' so a sequence such as calculate then apply to payroll runs as separate, independent database
' operations.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT.AGUINALDO

    ''' <summary>
    ''' An instance carries state only between a caller setting properties and the next
    ''' parameterless call. The shared methods, GetEjerciciosAcumuladosEmpresa and
    ''' UpdateTrabajadorAjuste, use none of it.
    ''' </summary>
    Public Class CLS_AGUINALDO

#Region "PROPIEDADES"

        Private _sp_ausentismos As String
        Private _sp_ramasimss As String
        Private _sp_tipotrabajador_kardex As String
        Private _sp_tipotrabajador_aguinaldo As String
        Private _sp_tiponomina As String
        Private _sp_sucursales As String
        ''' <summary>
        ''' Company key for the parameterless overloads only; every other method takes the company
        ''' key as an argument.
        ''' </summary>
        Private _CveEmpresa As String
        ''' <summary>
        ''' This field and the six after it feed only the parameterless AjusteAnual.
        ''' </summary>
        Private _anio As Int32
        Private _fecha_ingreso_mayor As Date
        Private _dias_mayor As Int32
        Private _ingreso_mayor As Double
        Private _previcion_social As Boolean
        Private _proyeccion_dias As Int32
        Private _aguinaldo As Boolean
        ''' <summary>
        ''' This field and _ajuste are consumed only by the parameterless
        ''' UpdateTrabajadorAjusteEstatus_.
        ''' </summary>
        Private _id_trabajador As Integer
        Private _ajuste As String
        Private _AplicaCred As String
        ''' <summary>
        ''' Trimmed by the parameterless CalculoDeAguinaldo before its Try block, so it must be set
        ''' before that call.
        ''' </summary>
        Private _Ejercicio As String
        ''' <summary>
        ''' Same precondition as _Ejercicio: trimmed outside any Try, so Nothing throws straight to
        ''' the caller.
        ''' </summary>
        Private _AplicaCorte As String

        Public Property AplicaCorte() As String
            Get
                Return _AplicaCorte
            End Get
            Set(ByVal value As String)
                _AplicaCorte = value
            End Set
        End Property

        Public Property Ejercicio() As String
            Get
                Return _Ejercicio
            End Get
            Set(ByVal value As String)
                _Ejercicio = value
            End Set
        End Property

        Public Property AplicaCred() As String
            Get
                Return _AplicaCred
            End Get
            Set(ByVal value As String)
                _AplicaCred = value
            End Set
        End Property

        Public Property CveEmpresa() As String
            Get
                Return _CveEmpresa
            End Get
            Set(ByVal value As String)
                _CveEmpresa = value
            End Set
        End Property


        Public Property SP_Ausentismos() As String
            Get
                Return _sp_ausentismos
            End Get
            Set(ByVal value As String)
                _sp_ausentismos = value
            End Set
        End Property

        Public Property SP_RamasIMSS() As String
            Get
                Return _sp_ramasimss
            End Get
            Set(ByVal value As String)
                _sp_ramasimss = value
            End Set
        End Property

        Public Property SP_TipoTrabajador_kardex() As String
            Get
                Return _sp_tipotrabajador_kardex
            End Get
            Set(ByVal value As String)
                _sp_tipotrabajador_kardex = value
            End Set
        End Property

        Public Property SP_TipoTrabajador_aguinaldo() As String
            Get
                Return _sp_tipotrabajador_aguinaldo
            End Get
            Set(ByVal value As String)
                _sp_tipotrabajador_aguinaldo = value
            End Set
        End Property

        ''' <summary>
        ''' Backs _sp_tiponomina, which the ajuste anual and both Afecta methods also read, not only
        ''' the bonus calculation.
        ''' </summary>
        Public Property SP_TipoNomina_aguinaldo() As String
            Get
                Return _sp_tiponomina
            End Get
            Set(ByVal value As String)
                _sp_tiponomina = value
            End Set
        End Property

        Public Property SP_Sucursales_aguinaldo() As String
            Get
                Return _sp_sucursales
            End Get
            Set(ByVal value As String)
                _sp_sucursales = value
            End Set
        End Property



        Public Property Anio() As Int32
            Get
                Return _anio
            End Get
            Set(ByVal value As Int32)
                _anio = value
            End Set
        End Property


        Public Property FechaIngresoMayor() As Date
            Get
                Return _fecha_ingreso_mayor
            End Get
            Set(ByVal value As Date)
                _fecha_ingreso_mayor = value
            End Set
        End Property


        Public Property DiasMayor() As Int32
            Get
                Return _dias_mayor
            End Get
            Set(ByVal value As Int32)
                _dias_mayor = value
            End Set
        End Property

        Public Property IngresoMayor() As Double
            Get
                Return _ingreso_mayor
            End Get
            Set(ByVal value As Double)
                _ingreso_mayor = value
            End Set
        End Property

        Public Property PrevicionSocial() As Boolean
            Get
                Return _previcion_social
            End Get
            Set(ByVal value As Boolean)
                _previcion_social = value
            End Set
        End Property

        Public Property ProyeccionDias() As Int32
            Get
                Return _proyeccion_dias
            End Get
            Set(ByVal value As Int32)
                _proyeccion_dias = value
            End Set
        End Property

        Public Property Aguinaldo() As Boolean
            Get
                Return _aguinaldo
            End Get
            Set(ByVal value As Boolean)
                _aguinaldo = value
            End Set
        End Property

        Public Property IDTrabajador() As Integer
            Get
                Return _id_trabajador
            End Get
            Set(ByVal value As Integer)
                _id_trabajador = value
            End Set
        End Property

        Public Property Ajuste() As String
            Get
                Return _ajuste
            End Get
            Set(ByVal value As String)
                _ajuste = value
            End Set
        End Property


#End Region
#Region "METODOS"

        ''' <summary>
        ''' Forwards all bonus inputs from the fields. Because _Ejercicio and _AplicaCorte are
        ''' trimmed here, before the overload's Try, a Nothing value raises a NullReferenceException
        ''' the message box never catches.
        ''' </summary>
        Public Function CalculoDeAguinaldo() As DataTable
            Return (CalculoDeAguinaldo(_sp_ausentismos, _sp_ramasimss, _sp_tipotrabajador_kardex, _sp_tipotrabajador_aguinaldo, _sp_tiponomina, _sp_sucursales, _CveEmpresa, _Ejercicio.Trim(), _AplicaCorte.Trim()))
        End Function

        ''' <summary>
        ''' Runs sp_CLS_AGUINALDO_CalculoAguinaldo_ and returns its first result set. Only
        ''' CveEmpresa, Ejercicio and AplicaCorte are trimmed; the other strings go exactly as
        ''' given.
        ''' </summary>
        Public Function CalculoDeAguinaldo(ByVal Ausentismos As String, ByVal RamasIMSS As String, ByVal TipoTrabajadorKardex As String, ByVal TipoTrabajadorAguinaldo As String, ByVal TipoNomina As String, ByVal Sucursales As String, ByVal CveEmpresa As String, ByVal Ejercicio As String, ByVal AplicaCorte As String) As DataTable

            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try

                ' A fresh connection per call, so nothing from a previous method call, such as an
                ' open transaction, carries over.
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                ' CommandTimeout is in seconds, so 30000 allows about 8 hours 20 minutes before
                ' the call is cancelled.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_CalculoAguinaldo_"
                ' This Add overload infers the SQL type from the value, so a Nothing string here
                ' yields a parameter with no type-bearing value rather than a trimmed empty
                ' string.
                cmd.Parameters.Add("@CLAVES_AUSENTISMO", Ausentismos)
                cmd.Parameters.Add("@CLAVE_INCAPACIDADES", RamasIMSS)
                cmd.Parameters.Add("@T_T_KARDEX", TipoTrabajadorKardex)
                cmd.Parameters.Add("@T_T_AGUINALDO", TipoTrabajadorAguinaldo)
                cmd.Parameters.Add("@TIPONOMINA", TipoNomina)
                cmd.Parameters.Add("@SUCURSALES", Sucursales)
                ' A Nothing CveEmpresa throws here, inside Try, so the caller sees the message box
                ' and then Nothing.
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                cmd.Parameters.Add("@EJERCICIO", Ejercicio.Trim())
                cmd.Parameters.Add("@APLICACORTE", AplicaCorte.Trim())
                da = New SqlDataAdapter(cmd)
                ' The connection is already open, so Fill leaves it open; closing is left to the
                ' Finally block.
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                ' No Return on this path, so after the message the function returns Nothing;
                ' callers must check for it.
                MessageBox.Show("CalculoDeAguinaldo : " + ex.Message)
            Finally
                ' Finally runs after the Return as well. The ?. guards cover a failure before cnn,
                ' cmd or da were assigned, such as a bad connection string.
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Forwards a different subset than CalculoDeAguinaldo: the seven adjustment fields plus
        ''' AplicaCred, with no worker-type fields and no Ejercicio or AplicaCorte.
        ''' </summary>
        Public Function AjusteAnual() As DataTable
            Return (AjusteAnual(_anio, _fecha_ingreso_mayor, _dias_mayor, _ingreso_mayor, _previcion_social, _proyeccion_dias, _aguinaldo, _sp_ausentismos, _sp_ramasimss, _sp_tiponomina, _sp_sucursales, _CveEmpresa, _AplicaCred))
        End Function

        ''' <summary>
        ''' Runs sp_CLS_AGUINALDO_CalculoAjusteAnual_ with the year, the threshold values and the
        ''' same absence, IMSS, payroll type and branch filters as the bonus calculation, returning
        ''' its first result set.
        ''' </summary>
        Public Function AjusteAnual(ByVal Anio As Int32, ByVal FechaIngresoMayor As Date, ByVal DiasMayor As Int32, ByVal IngresoMayor As Double, ByVal PrevisionSocial As Boolean, ByVal ProyeccionDias As Int32, ByVal Aguinaldo As Boolean, ByVal Ausentismos As String, ByVal RamasIMSS As String, ByVal TipoNomina As String, ByVal Sucursales As String, ByVal CveEmpresa As String, ByVal AplicaCred As String) As DataTable
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_CalculoAjusteAnual_"
                ' Numeric, date and Boolean arguments go typed by their VB types, e.g. Anio 2023
                ' as int and IngresoMayor as float.
                cmd.Parameters.Add("@anio", Anio)
                cmd.Parameters.Add("@fecha_ingreso_mayor", FechaIngresoMayor)
                cmd.Parameters.Add("@dias_mayor", DiasMayor)
                cmd.Parameters.Add("@ingreso_mayor", IngresoMayor)
                cmd.Parameters.Add("@prevision_social", PrevisionSocial)
                cmd.Parameters.Add("@proyeccion_dias", ProyeccionDias)
                cmd.Parameters.Add("@aguinaldo", Aguinaldo)
                cmd.Parameters.Add("@CLAVES_AUSENTISMO", Ausentismos)
                cmd.Parameters.Add("@CLAVE_INCAPACIDADES", RamasIMSS)
                cmd.Parameters.Add("@TIPONOMINA", TipoNomina)
                cmd.Parameters.Add("@SUCURSALES", Sucursales)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                ' AplicaCred is trimmed inside Try, so Nothing here is caught and yields Nothing
                ' as the result.
                cmd.Parameters.Add("@APLICACRED", AplicaCred.Trim())
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("AjusteAnual : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' No return type is declared, so the result comes back as Object. The payroll type is not
        ''' an argument: it comes from SP_TipoNomina_aguinaldo, which must be set first.
        ''' </summary>
        Public Function AfectaAguinaldoEnNomina(ByVal CveEmpresa As String)
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_AfectaAguinaldoNomina_"
                ' If _sp_tiponomina was never set, Trim throws here and the method ends in its
                ' Catch.
                cmd.Parameters.Add("@TIPONOMINA", _sp_tiponomina.Trim())
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("AfectaAguinaldoEnNomina : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        Public Function AfectaAjusteAnualEnNomina(ByVal IncluyeAguinaldo As Boolean, ByVal CveEmpresa As String)
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_AfectaAjusteAnualNomina_"
                cmd.Parameters.Add("@TIPONOMINA", _sp_tiponomina.Trim())
                cmd.Parameters.Add("@INCLUYEAGUINALDO", IncluyeAguinaldo)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("CLS_AGUINALDO.AfectaAjusteAnualEnNomina : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Shared, so it needs no instance. It calls a procedure with the CLS_DECLARACION prefix
        ''' and returns its rows for the trimmed company key.
        ''' </summary>
        Public Shared Function GetEjerciciosAcumuladosEmpresa(ByVal CveEmpresa As String) As DataTable
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Takes no parameters and reads no fields, so the rows depend only on what the procedure
        ''' finds in the database.
        ''' </summary>
        Public Function GetAjusteAnual() As DataTable
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_GetAjusteAnual_"
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("GetAjusteAnual : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Per-worker absence detail for the bonus. The worker key is sent untrimmed, unlike
        ''' company keys elsewhere, along with the hire or rehire date.
        ''' </summary>
        Public Function GetDetalleAusentismosAguinaldo(ByVal ClaveTrabajador As String, ByVal FechaAltaReingreso As Date) As DataTable
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_GetAusentismosAguinaldoByTrabajador_"
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                cmd.Parameters.Add("@fecha_alta_reingreso", FechaAltaReingreso)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("GetDetalleAusentismosAguinaldo : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        Public Function GetDetalleAusentismosAjuste(ByVal ClaveTrabajador As String, ByVal FechaAltaReingreso As Date, ByVal Anio As Integer) As DataTable
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_GetAusentismosAjusteByTrabajador_"
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                cmd.Parameters.Add("@fecha_alta_reingreso", FechaAltaReingreso)
                cmd.Parameters.Add("@anio", Anio)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("GetDetalleAusentismosAjuste : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' No inputs; the error message carries the class name prefix, unlike most methods here.
        ''' </summary>
        Public Function GetNominaActual() As DataTable
            Dim dt As New DataTable
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_GetNominaActual_"
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return (dt)
            Catch ex As Exception
                MessageBox.Show("CLS_AGUINALDO.GetNominaActual : " + ex.Message)
            Finally
                cnn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Forwards _id_trabajador and _ajuste to the private overload. Neither overload has a
        ''' Return, so the call always yields Nothing and its only effect is in the database.
        ''' </summary>
        Public Function UpdateTrabajadorAjusteEstatus_()
            UpdateTrabajadorAjusteEstatus_(_id_trabajador, _ajuste)
        End Function

        ''' <summary>
        ''' Calls the procedure through a data adapter. The rows Fill loads stay in a local table
        ''' that is never returned.
        ''' </summary>
        Private Function UpdateTrabajadorAjusteEstatus_(ByVal IDTrabajador As Integer, ByVal Ajuste As String)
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
                cmd.CommandText = "sp_CLS_AGUINALDO_UpdateTrabajadorAjusteEstatus_"
                ' IDTrabajador goes as an integer and Ajuste as a string, while
                ' UpdateTrabajadorAjuste sends a Double keyed by worker key instead.
                cmd.Parameters.Add("@ID_TRABAJADOR", IDTrabajador)
                cmd.Parameters.Add("@ajuste", Ajuste)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
            Catch ex As Exception
                MessageBox.Show("UpdateTrabajadorAjusteEstatus_ : " + ex.Message)
            Finally
                ' The adapter is released but the local table is not; it is simply dropped with
                ' the method.
                cnn?.Close()
                cmd?.Dispose()
                cnn?.Dispose()
                da?.Dispose()
                cnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Shared, so it needs no instance state. It writes one adjustment amount for a worker key
        ''' through ExecuteNonQuery, returning nothing and, on failure, only showing a message.
        ''' </summary>
        Public Shared Sub UpdateTrabajadorAjuste(ByVal ClaveTrabajador As String, ByVal Ajuste As Double)
            Dim cnn As SqlConnection
            Dim cmd As SqlCommand

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_AGUINALDO_UpdateTrabajadorAjuste_"
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                cmd.Parameters.Add("@ajuste", Ajuste)
                ' ExecuteNonQuery's affected-row count is ignored, so a worker key that matches
                ' nothing gives no signal to the caller.
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageBox.Show("CLS_AGUINALDO.UpdateTrabajadorAjuste : " + ex.Message)
            Finally
                ' Only the connection and command exist here; both are released whether or not the
                ' procedure succeeded.
                cnn?.Close()
                cmd?.Dispose()
                cnn?.Dispose()
                cnn?.Dispose()
            End Try
        End Sub

#End Region

    End Class

End Namespace
