' Holds the settings of one calendar period, reads them from and writes them to SQL Server through
' stored procedures, and returns query results as DataTables. A caller fills the properties and
' then calls an instance method such as UpdateCalendariosNomina or the parameterless
' GenerarCalendariosNomina; these read the backing fields and send them as command parameters.
' Each database method opens its own connection from gCONFIG.CONN_STRING_SIST, runs one stored
' procedure and closes and disposes the connection in Finally, so no connection outlives a call.
' Errors are caught inside each method and shown in a message box instead of being thrown, so a
' query that fails hands Nothing back to its caller. The Shared methods take all their input as
' arguments and read no instance field.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS


''' <summary>
''' Setting a property does no checking. Any string field that a method later trims must be assigned
''' before that method runs, or the Trim call throws and the call ends in the error message box.
''' </summary>
Public Class CLS_CALENDARIOS
    Dim _dias As Integer
    Dim _fecha_inicial As Date
    Dim _fecha_final As Date
    Dim _tipo_nomina As Integer
    Dim _NAPP As String
    Dim _Periodo_Actual As Integer
    Dim _Periodos_Mes As Integer
    Dim _Fin_Periodo As String
    Dim _Impuesto As Double
    Dim _CERRADO As String
    ''' <summary>
    ''' GenerarCalendariosNomina reads this through the ejercicio property even in its explicit
    ''' overload, so it must be set on the instance before either overload is called.
    ''' </summary>
    Dim _ejercicio As Integer
    Dim _CveEmpresa As String

    Dim _MES_INCIA As String
    Dim _MES_FINAL As String
    Dim _AÑO_INICIO As String
    Dim _AÑO_FINAL As String
    Dim _BIMESTRE_INICIAL As String
    Dim _BIMESTRE_FINAL As String
    Dim _ESPECIAL_1 As String
    Dim _ESPECIAL_2 As String
    Dim _MES_ACUMULACION As String
    ''' <summary>
    ''' An unassigned Date field holds 1/1/0001, which lies below the SQL datetime range, so the
    ''' cut-off and payment dates should be assigned before UpdateCalendariosNomina sends them.
    ''' </summary>
    Dim _corte_inicial As Date
    Dim _corte_final As Date
    Dim _Categoria As String
    Dim _MES_CONTABLE As String
    Dim _incluye_bajas As String
    Dim _IsBisiesto As String
    ''' <summary>
    ''' Stored as an Integer but exposed through a String property. Values are converted on each get
    ''' and set.
    ''' </summary>
    Dim _dias_bim As Integer
    Dim _usuario As String
    Dim _incluye_ingresos As String
    Dim _cerrar_omitir As String
Dim _fecha_pago As Date
    Dim _RefPeriodo As String
    Dim _RefNorberia As String
    ''' <summary>
    ''' Kept as a Boolean here. The parameterless GenerarCalendariosNomina turns it into the text
    ''' "SI" or "NO" before sending it.
    ''' </summary>
    Dim _AplicaSepD As Boolean
    Dim _AplicaMesN As Boolean

    ''' <summary>
    ''' Read only by the parameterless GenerarCalendariosNomina. UpdateCalendariosNomina does not
    ''' send this flag or AplicaSepD.
    ''' </summary>
    Public Property AplicaMesN() As Boolean
        Get
            Return _AplicaMesN
        End Get
        Set(ByVal value As Boolean)
            _AplicaMesN = value
        End Set
    End Property
    Public Property AplicaSepD() As Boolean
        Get
            Return _AplicaSepD
        End Get
        Set(ByVal value As Boolean)
            _AplicaSepD = value
        End Set
    End Property

    Public Property RefNorberia() As String
        Get
            Return _RefNorberia
        End Get
        Set(ByVal value As String)
            _RefNorberia = value
        End Set
    End Property

    Public Property RefPeriodo() As String
        Get
            Return _RefPeriodo
        End Get
        Set(ByVal value As String)
            _RefPeriodo = value
        End Set
    End Property

    Public Property Fecha_Pago() As Date
        Get
            Return _fecha_pago
        End Get
        Set(ByVal value As Date)
            _fecha_pago = value
        End Set
    End Property

    Public Property Cerrar_Omitir() As String
        Get
            Return _cerrar_omitir
        End Get
        Set(ByVal value As String)
            _cerrar_omitir = value
        End Set
    End Property

    Public Property Incluye_Ingresos() As String
        Get
            Return _incluye_ingresos
        End Get
        Set(ByVal value As String)
            _incluye_ingresos = value
        End Set
    End Property

    ''' <summary>
    ''' VB converts implicitly between String and Integer here. Setting "15" stores 15, while a
    ''' non-numeric string such as "" throws InvalidCastException at the point of assignment.
    ''' </summary>
    Public Property Dias_Bim() As String
        Get
            Return _dias_bim
        End Get
        Set(ByVal value As String)
            _dias_bim = value
        End Set
    End Property

    Public Property IsBisiesto() As String
        Get
            Return _IsBisiesto
        End Get
        Set(ByVal value As String)
            _IsBisiesto = value
        End Set
    End Property

    Public Property Incluye_Bajas() As String
        Get
            Return _incluye_bajas
        End Get
        Set(ByVal value As String)
            _incluye_bajas = value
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
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property
    Public Property Categoria() As String
        Get
            Return _Categoria
        End Get
        Set(ByVal value As String)
            _Categoria = value
        End Set
    End Property
    ''' <summary>
    ''' The period start date. It is used by the parameterless GenerarCalendariosNomina and by
    ''' UpdateCalendariosNomina.
    ''' </summary>
    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicial
        End Get
        Set(ByVal value As Date)
            _fecha_inicial = value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return _fecha_final
        End Get
        Set(ByVal value As Date)
            _fecha_final = value
        End Set
    End Property

    Public Property Dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal value As Integer)
            _dias = value
        End Set
    End Property

    Public Property ejercicio() As Integer
        Get
            Return _ejercicio
        End Get
        Set(ByVal value As Integer)
            _ejercicio = value
        End Set
    End Property
    Public Property tipo_nomina() As Integer
        Get
            Return _tipo_nomina
        End Get
        Set(ByVal value As Integer)
            _tipo_nomina = value
        End Set
    End Property

    Public Property NAPP() As String
        Get
            Return _NAPP
        End Get
        Set(ByVal value As String)
            _NAPP = value
        End Set
    End Property

    Public Property PeriodoActual() As Integer
        Get
            Return _Periodo_Actual
        End Get
        Set(ByVal value As Integer)
            _Periodo_Actual = value
        End Set
    End Property

    Public Property PeriodosMes() As Integer
        Get
            Return _Periodos_Mes
        End Get
        Set(ByVal value As Integer)
            _Periodos_Mes = value
        End Set
    End Property

    Public Property FinPeriodo() As String
        Get
            Return _Fin_Periodo
        End Get
        Set(ByVal value As String)
            _Fin_Periodo = value
        End Set
    End Property

    Public Property Impuesto() As Double
        Get
            Return _Impuesto
        End Get
        Set(ByVal value As Double)
            _Impuesto = value
        End Set
    End Property

    Public Property CERRADO() As String
        Get
            Return _CERRADO
        End Get
        Set(ByVal value As String)
            _CERRADO = value
        End Set
    End Property

    Public Property MES_INICIA() As String
        Get
            Return _MES_INCIA
        End Get
        Set(ByVal value As String)
            _MES_INCIA = value
        End Set
    End Property
    Public Property MES_FINAL() As String
        Get
            Return _MES_FINAL
        End Get
        Set(ByVal value As String)
            _MES_FINAL = value
        End Set
    End Property

    Public Property AÑO_INICIO() As String
        Get
            Return _AÑO_INICIO
        End Get
        Set(ByVal value As String)
            _AÑO_INICIO = value
        End Set
    End Property
    Public Property AÑO_FINAL() As String
        Get
            Return _AÑO_FINAL
        End Get
        Set(ByVal value As String)
            _AÑO_FINAL = value
        End Set
    End Property

    Public Property BIMESTRE_INICIAL() As String
        Get
            Return _BIMESTRE_INICIAL
        End Get
        Set(ByVal value As String)
            _BIMESTRE_INICIAL = value
        End Set
    End Property
    Public Property BIMESTRE_FINAL() As String
        Get
            Return _BIMESTRE_FINAL
        End Get
        Set(ByVal value As String)
            _BIMESTRE_FINAL = value
        End Set
    End Property
    Public Property ESPECIAL_1() As String
        Get
            Return _ESPECIAL_1
        End Get
        Set(ByVal value As String)
            _ESPECIAL_1 = value
        End Set
    End Property
    Public Property ESPECIAL_2() As String
        Get
            Return _ESPECIAL_2
        End Get
        Set(ByVal value As String)
            _ESPECIAL_2 = value
        End Set
    End Property

    Public Property MES_ACUMULACION() As String
        Get
            Return _MES_ACUMULACION
        End Get
        Set(ByVal value As String)
            _MES_ACUMULACION = value
        End Set
    End Property

    Public Property CorteInicial() As Date
        Get
            Return _corte_inicial
        End Get
        Set(ByVal value As Date)
            _corte_inicial = value
        End Set
    End Property
    Public Property CorteFinal() As Date
        Get
            Return _corte_final
        End Get
        Set(ByVal value As Date)
            _corte_final = value
        End Set
    End Property

    Public Property MES_CONTABLE() As String
        Get
            Return _MES_CONTABLE
        End Get
        Set(ByVal value As String)
            _MES_CONTABLE = value
        End Set
    End Property

    ''' <summary>
    ''' Convenience overload that forwards the instance fields to the explicit overload, so the
    ''' caller sets properties rather than passing eleven arguments.
    ''' </summary>
    Function GenerarCalendariosNomina() As DataTable
        ' IIf turns each Boolean flag into text. For example, AplicaSepD = True and AplicaMesN =
        ' False send "SI" and "NO". Usuario, IsBisiesto and both ESPECIAL fields must be
        ' non-Nothing, because the overload trims them.
        Return GenerarCalendariosNomina(_tipo_nomina, _fecha_inicial, _fecha_final, _dias, _Categoria, _usuario, _IsBisiesto, _ESPECIAL_1, _ESPECIAL_2, IIf(_AplicaSepD = True, "SI", "NO"), IIf(_AplicaMesN = True, "SI", "NO"))
    End Function

    ''' <summary>
    ''' Calls the calendar-generation procedure and returns the rows it produces. Every argument is
    ''' a parameter except the fiscal year, which comes from the instance's ejercicio property.
    ''' Categoria is the only string argument passed without trimming.
    ''' </summary>
    Function GenerarCalendariosNomina(ByVal TipoNomina As Integer, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal DiasPeriodo As Integer, ByVal Categoria As String, ByVal Usuario As String, ByVal EsBisiesto As String, ByVal Especial1 As String, ByVal Especial2 As String, ByVal AplicaSepD As String, ByVal AplicaMesN As String) As DataTable

        Dim i As Integer
        ' Starting these at Nothing lets the Finally block tell which objects were actually
        ' created before an exception.
        Dim cn As SqlConnection = Nothing
        Dim cm As SqlCommand = Nothing
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable()

        Try

            ' Shows the WinForms wait cursor while the procedure runs. It is set back to the
            ' default after the fill.
            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            ' SqlCommand.CommandTimeout is measured in seconds, so 30000 allows the procedure more
            ' than eight hours before the client gives up.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_GenerarCalendariosNomina_"
            cm.Parameters.Add("@TipoNomina", TipoNomina)
            cm.Parameters.Add("@FechaInicial", FechaInicial)
            cm.Parameters.Add("@FechaFinal", FechaFinal)
            cm.Parameters.Add("@DiasporPeriodo", DiasPeriodo)
            ' Uses the ejercicio property instead of a parameter, so two calls with the same
            ' arguments can send different years if the property changed between them.
            cm.Parameters.Add("@EJER", ejercicio)
            cm.Parameters.Add("@CATEGORIA", Categoria)
            ' Trim on a Nothing argument raises NullReferenceException. The Catch below handles
            ' it, shows the message, and the method returns Nothing.
            cm.Parameters.Add("@USUARIO", Usuario.Trim())
            cm.Parameters.Add("@BISIESTO", EsBisiesto.Trim())
            cm.Parameters.Add("@ESPECIAL1", Especial1.Trim())
            cm.Parameters.Add("@ESPECIAL2", Especial2.Trim())
            cm.Parameters.Add("@APLICASEPD", AplicaSepD.Trim())
            cm.Parameters.Add("@APLICAMESN", AplicaMesN.Trim())

            da = New SqlDataAdapter(cm)
            ' Fill takes its columns and rows from the procedure's first result set. The row count
            ' it returns goes into i, and the table is what the caller receives.
            i = da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            ' The message names the method so the user can tell which call failed. Control then
            ' leaves the function without a Return, so the result is Nothing.
            MessageBox.Show("GenerarCalendariosNomina : " & ex.Message)
        Finally
            ' Closes before disposing. If cn.Open threw, cm is still Nothing at this point and its
            ' Dispose is skipped.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Shared, so it can be called without an instance, and it touches no instance field. Here the
    ''' payroll type and the period arrive as strings, while the year stays an Integer and is sent
    ''' untrimmed.
    ''' </summary>
    Shared Function PeriodosCerradosMes(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Periodo As String, ByVal Ejercicio As Integer) As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_PeriodosCerradosMes_"

            ' All three string arguments are trimmed, so passing Nothing for any of them ends in
            ' the error message box and a Nothing result.
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            cm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim())
            cm.Parameters.Add("@PERIODO", Periodo.Trim())
            cm.Parameters.Add("@EJERCICIO", Ejercicio)

            i = cm.ExecuteNonQuery()
            ' The adapter wraps the same command object, so the parameters added above are the
            ' ones used when the table is filled.
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("PeriodosCerradosMes : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared, with the same shape as PeriodosCerradosMes but without a year. It returns whatever
    ''' result set the procedure produces. If the procedure produces none, the caller gets an empty
    ''' table with no columns rather than Nothing.
    ''' </summary>
    Shared Function BorraCalculoPeriodo(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Periodo As String) As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_BorrarCalculoPeriodo_"

            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            cm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim())
            cm.Parameters.Add("@PERIODO", Periodo.Trim())

            i = cm.ExecuteNonQuery()
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("BorraCalculoPeriodo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared, with the same arguments as BorraCalculoPeriodo. The returned DataTable is the only
    ''' way the caller sees the procedure's outcome.
    ''' </summary>
    Shared Function ValidaCalculoPeriodo(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Periodo As String) As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_ValidaCalculoPeriodo_"

            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            cm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim())
            cm.Parameters.Add("@PERIODO", Periodo.Trim())

            i = cm.ExecuteNonQuery()
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("ValidaCalculoPeriodo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' An instance method that takes no arguments and reads no field, so any instance gives the
    ''' same result for the same database state.
    ''' </summary>
    Function GetAniosFrecuenciasPago() As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn
       
        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_GetAniosFrecuenciasPago_"

            i = cm.ExecuteNonQuery()
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAniosFrecuenciasPago : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function

    Function GetAniosFrecuenciasPagoByEmpresa(ByVal CveEmp As String, ByVal TipNom As String) As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_CATALOGOS_GetAniosFrecuenciasPagoByEmpresa_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cm.Parameters.Add("@TIPO_NOMINA", TipNom.Trim())
            i = cm.ExecuteNonQuery()
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAniosFrecuenciasPagoByEmpresa : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function

    Function GetCalendariosNomina(ByVal TipoNomina As String, ByVal Ejercicio As String, ByVal CveEmpresa As String) As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_GetCalendariosNomina_"
            cm.Parameters.Add("@tiponomina", TipoNomina.Trim())
            cm.Parameters.Add("@ejercicio", Ejercicio.Trim())
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())

            i = cm.ExecuteNonQuery()

            da = New SqlDataAdapter(cm)

            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalendariosNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Takes no arguments and reads no instance state. Its error message uses the label
    ''' "GetEntidades" instead of the method's own name.
    ''' </summary>
    Function GetEntidad() As DataTable
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_GetEntidades_"

            i = cm.ExecuteNonQuery()

            da = New SqlDataAdapter(cm)

            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEntidades : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Declared without an As clause, so it returns Object, and no value is assigned, so callers
    ''' always get Nothing. Success or failure shows only through the message box. Unlike the query
    ''' methods, it does not change the cursor.
    ''' </summary>
    Function InsertCalendariosNomina() 'Inserta'

        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_InsertCalendariosNomina_"
            ' CveEmpresa is trimmed and must be set. The payroll type and user are sent as stored,
            ' without trimming.
            cm.Parameters.Add("@CLAVE_EMPRESA", _CveEmpresa.Trim())
            cm.Parameters.Add("@TipoNomina", _tipo_nomina)
            cm.Parameters.Add("@USUARIO", _usuario)

            i = cm.ExecuteNonQuery()


        Catch ex As Exception
            MessageBox.Show("InsertCalendariosNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    Function InsertEntidad() 'Inserta'

        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_InsertEntidades_"
            cm.Parameters.Add("@Clave", _tipo_nomina)
            cm.Parameters.Add("@Abr", _NAPP)
            cm.Parameters.Add("@Nom", _Fin_Periodo)
            cm.Parameters.Add("@Imp", _Impuesto)
            i = cm.ExecuteNonQuery()
        Catch ex As Exception
            ' This error label reads "InsertCalendariosNomina", so a failure here shows the same
            ' prefix as the calendar insert.
            MessageBox.Show("InsertCalendariosNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends the whole calendar state in one procedure call. Each field travels as it is stored,
    ''' and only the string fields trimmed below are cleaned of surrounding spaces first.
    ''' </summary>
    Function UpdateCalendariosNomina() 'Actualiza'
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateCalendariosNomina_"
            cm.Parameters.Add("@TipoNomina", _tipo_nomina)
            cm.Parameters.Add("@NAPP", _NAPP)
            cm.Parameters.Add("@FechaInicial", _fecha_inicial)
            cm.Parameters.Add("@FechaFinal", _fecha_final)
            cm.Parameters.Add("@PeriodoActual", _Periodo_Actual)
            cm.Parameters.Add("@Periodosmes", _Periodos_Mes)
            cm.Parameters.Add("@DiasporPeriodo", _dias)
            cm.Parameters.Add("@CERRADO", _CERRADO)

            ' The month, year, two-month and special fields are sent without trimming, so any
            ' padding stored in them reaches the procedure unchanged.
            cm.Parameters.Add("@MES_INICIA", _MES_INCIA)
            cm.Parameters.Add("@MES_FINAL", _MES_FINAL)
            cm.Parameters.Add("@AÑO_INICIO", _AÑO_INICIO)
            cm.Parameters.Add("@AÑO_FINAL", _AÑO_FINAL)
            cm.Parameters.Add("@BIMESTRE_INICIAL", _BIMESTRE_INICIAL)
            cm.Parameters.Add("@BIMESTRE_FINAL", _BIMESTRE_FINAL)
            cm.Parameters.Add("@ESPECIAL_1", _ESPECIAL_1)
            cm.Parameters.Add("@ESPECIAL_2", _ESPECIAL_2)
            cm.Parameters.Add("@MES_ACUMULACION", _MES_ACUMULACION)
            cm.Parameters.Add("@CORTE_INICIAL", _corte_inicial)
            cm.Parameters.Add("@CORTE_FINAL", _corte_final)
            cm.Parameters.Add("@USUARIO", _usuario)
            ' From here on, CveEmpresa, MES_CONTABLE, Incluye_Bajas, IsBisiesto, Incluye_Ingresos,
            ' Cerrar_Omitir, RefPeriodo and RefNorberia are trimmed, so each must be non-Nothing
            ' or the update stops at the message box.
            cm.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim())
            cm.Parameters.Add("@MES_CONTABLE", _MES_CONTABLE.Trim())
            cm.Parameters.Add("@INCLUYE_BAJAS", _incluye_bajas.Trim())
            cm.Parameters.Add("@BISIESTO", _IsBisiesto.Trim())
            ' Sends the Integer backing field directly, so the String property's conversion
            ' happens only when the value is set.
            cm.Parameters.Add("@DIAS_BIM", _dias_bim)
            cm.Parameters.Add("@INCLUYE_INGRESOS", _incluye_ingresos.Trim())
            cm.Parameters.Add("@CERRADO_OMITIR", _cerrar_omitir.Trim())
            ' The payment date is sent as a Date. It needs a value inside the SQL datetime range,
            ' just like the cut-off dates above.
            cm.Parameters.Add("@FECHA_PAGO", _fecha_pago)
            cm.Parameters.Add("@REFPERIODO", _RefPeriodo.Trim())
            cm.Parameters.Add("@REFINVERT", _RefNorberia.Trim())

            i = cm.ExecuteNonQuery()


        Catch ex As Exception
            MessageBox.Show("UpdateCalendariosNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends only the key and the tax value, so changing any other entity field requires a
    ''' different procedure. It has no As clause and no assigned result, so it always returns
    ''' Nothing.
    ''' </summary>
    Function UpdateEntidad() 'Actualiza'
        Dim i As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateEntidades_"
            ' Uses tipo_nomina as the entity key, matching what InsertEntidad sends as @Clave.
            cm.Parameters.Add("@Clave", _tipo_nomina)
            cm.Parameters.Add("@Imp", _Impuesto)

            i = cm.ExecuteNonQuery()


        Catch ex As Exception
            MessageBox.Show("UpdateEntidades : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function


End Class
End Namespace
