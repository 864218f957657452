' Runs SQL Server stored procedures, opening a fresh connection from gCONFIG.CONN_STRING_SIST on
' each call and never sharing it between methods. The instance Importa* methods send one record
' taken from the class's fields, so the caller must fill those fields, and _linea, which appears
' only in error text, before each call. They return False on success and True once an exception
' has been shown in a message box. The Shared methods take their inputs as arguments and return
' the filled DataTable, or Nothing after an error message; GetCalculoPendienteByPeriodo instead
' reduces its result to a Boolean.
Imports LORVAVEX.ESPIRIT_V5_2_3
Imports LORVAVEX.PROCNASA_V5_2_3
Imports System.Data.SqlClient
Namespace ESPIRIT.REPRH
Partial Public Class CLS_CATALOGOS

    ''' <summary>
    ''' Sends the course held in this instance's fields to sp_IMP_CatalogoCursos_. The _Operacion
    ''' value travels with the record, so the caller picks what the procedure does with it. Each
    ''' call commits on its own, so a batch that fails partway leaves the earlier records written.
    ''' </summary>
    Public Function ImportaCatalogoCursos() As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        ' The table is created before Try so that Finally can dispose it without a Nothing check,
        ' even when the connection never opens.
        Dim dt As New DataTable

        Try
            ' If the constructor or Open throws, cn or cmd is still Nothing when Finally runs,
            ' which is why every cleanup line is guarded.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            ' CommandTimeout is in seconds, so 30000 allows the procedure about 8 hours 20 minutes
            ' before SqlClient raises a timeout.
            cmd.CommandTimeout = 30000
            cmd.CommandText = "sp_IMP_CatalogoCursos_"
            ' This Add(name, value) overload infers the SqlDbType from the .NET type of the value.
            ' Calling Trim on a string field that is Nothing throws NullReferenceException, which
            ' lands in Catch, so every string field used here must be assigned first.
            cmd.Parameters.Add("@OPERACION", Me._Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_CURSO", Me._CveCurso.Trim)
            cmd.Parameters.Add("@nombre_curso", Me._NomCurso.Trim)
            cmd.Parameters.Add("@tipo_curso", Me._TipoCurso.Trim)
            cmd.Parameters.Add("@obligatorio", Me._Obligatorio.Trim)
            cmd.Parameters.Add("@requisitos", Me._Requisitos.Trim)
            ' The numeric and cost fields go through without Trim, so their SQL types follow the
            ' field types and not a string.
            cmd.Parameters.Add("@valor_curricular", Me._ValorCurricular)
            cmd.Parameters.Add("@cupo_minimo", Me._CupoMin)
            cmd.Parameters.Add("@cupo_maximo", Me._CupoMax)
            cmd.Parameters.Add("@observaciones", Me._Observaciones.Trim)
            cmd.Parameters.Add("@dirigido", Me._Dirigido.Trim)
            cmd.Parameters.Add("@costo_instructor", Me._CostoInstructor)
            cmd.Parameters.Add("@costo_recursos", Me._CostoRecursos)
            cmd.Parameters.Add("@costo_xpersona", Me._CostoXPersona)
            cmd.Parameters.Add("@temario", Me._Temario.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Me._CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESTPSTEMATICA", Me._CveSTPSTematica.Trim)
            cmd.Parameters.Add("@CVESTPSMODALIDAD", Me._CveSTPSModalidad.Trim)
            cmd.Parameters.Add("@CVESTPSOBJETIVO", Me._CveSTPSObjetivo.Trim)
            cmd.Parameters.Add("@NUMHORAS", Me._NumHoras)

            da = New SqlDataAdapter(cmd)
            ' Fill is what executes the procedure. The method's result depends only on whether
            ' this throws, not on any rows that come back.
            da.Fill(dt)

            ' False means no error, which is the reverse of a success flag: callers test for True
            ' to detect a failed record.
            Return False
        Catch ex As Exception
            ' Format uses the current culture's grouping, so under comma grouping a _linea of
            ' 12345 is shown as 12,345. This lets the user find the failing record in the source
            ' being imported.
            MessageBox.Show("ImportaCatalogoCursos : Registro -> " & Format(Me._linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            ' Close comes before Dispose, and the connection is released here whether the
            ' procedure succeeded, failed or never ran.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Imports one instructor through sp_IMP_CatalogoInstructores_. The address, phone and rate are
    ''' taken from the general-purpose fields _Calle, _Telefono1 and _ImporteTotal, so the caller
    ''' must load the instructor's data into those fields. Return values and failure handling match
    ''' ImportaCatalogoCursos.
    ''' </summary>
    Public Function ImportaCatalogoInstructores() As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = 30000
            cmd.CommandText = "sp_IMP_CatalogoInstructores_"
            cmd.Parameters.Add("@OPERACION", Me._Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_INSTRUCTOR", Me._clave_instructor.Trim)
            cmd.Parameters.Add("@TIPO_INSTRUCTOR", Me._tipo_instructor.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
            cmd.Parameters.Add("@NOMBRE_INSTRUCTOR", Me._nombre.Trim)
            cmd.Parameters.Add("@DIRECCION", Me._Calle.Trim)
            cmd.Parameters.Add("@TELEFONO", Me._Telefono1.Trim)
            cmd.Parameters.Add("@CLAVE_ESCOLARIDAD", Me._escolaridad.Trim)
            ' _ImporteTotal is sent untrimmed as @TARIFA, and its type decides the inferred SQL
            ' type.
            cmd.Parameters.Add("@TARIFA", Me._ImporteTotal)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Me._CveEmpresa.Trim)
            cmd.Parameters.Add("@RFC", Me._Rfc.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaCatalogoInstructores : Registro -> " & Format(Me._linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Links an instructor to a course within a company through sp_IMP_RelacionInstCurso_. The key
    ''' is the combination of company, instructor and course.
    ''' </summary>
    Public Function ImportaRelacionInstCurso() As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = 30000
            cmd.CommandText = "sp_IMP_RelacionInstCurso_"
            cmd.Parameters.Add("@OPERACION", Me._Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Me._CveEmpresa.Trim)
            ' The instructor key is read through Clave_Instructor here, not the _clave_instructor
            ' field used by the instructor and schedule imports.
            cmd.Parameters.Add("@CLAVE_INSTRUCTOR", Me.Clave_Instructor.Trim)
            cmd.Parameters.Add("@CLAVE_CURSO", Me._CveCurso.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaRelacionInstCurso : Registro -> " & Format(Me._linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Imports one scheduled session of a course with an instructor through
    ''' sp_IMP_ProgramacionCurso_, carrying place, state, capacity, days, hours, date range and
    ''' costs.
    ''' </summary>
    Public Function ImportaProgramacionCursos() As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = 30000
            cmd.CommandText = "sp_IMP_ProgramacionCurso_"
            cmd.Parameters.Add("@OPERACION", Me._Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_CURSO", Me._CveCurso.Trim)
            cmd.Parameters.Add("@CLAVE_INSTRUCTOR", Me._clave_instructor.Trim)
            cmd.Parameters.Add("@lugar", Me._lugar.Trim)
            cmd.Parameters.Add("@estado", Me._Estado.Trim)
            cmd.Parameters.Add("@cupo_minimo", Me._CupoMin)
            cmd.Parameters.Add("@cupo_maximo", Me._CupoMax)
            cmd.Parameters.Add("@dias", Me._dias.Trim)
            ' _NumHoras is trimmed here, while ImportaCatalogoCursos passes the same field without
            ' Trim.
            cmd.Parameters.Add("@horas", Me._NumHoras.Trim)
            ' .Date drops the time of day, so a value holding 14:30 reaches the procedure as
            ' midnight of the same day. Start and end are both sent this way.
            cmd.Parameters.Add("@fecha_inicial", Me._fechai.Date)
            cmd.Parameters.Add("@fecha_final", Me._fechaf.Date)
            cmd.Parameters.Add("@costo_instructor", Me._CostoInstructor)
            cmd.Parameters.Add("@costo_recursos", Me._CostoRecursos)
            cmd.Parameters.Add("@costo_xpersona", Me._CostoXPersona)
            cmd.Parameters.Add("@costo_gastos", Me._costo_gastos)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Me._CveEmpresa.Trim)


            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaProgramacionCursos : Registro -> " & Format(Me._linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    Public Function ImportaRelacionProgTrabajadores() As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = 30000
            cmd.CommandText = "sp_IMP_RelacionProgTrabajadores_"
            cmd.Parameters.Add("@OPERACION", Me._Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Me._CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_INSTRUCTOR", Me.Clave_Instructor.Trim)
            cmd.Parameters.Add("@CLAVE_CURSO", Me._CveCurso.Trim)
            ' _fechai is sent with its time part, unlike ImportaProgramacionCursos, which sends
            ' _fechai.Date. A stored time other than midnight therefore reaches @FECHA as it is.
            cmd.Parameters.Add("@FECHA", Me._fechai)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaRelacionProgTrabajadores : Registro -> " & Format(Me._linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the company rows that sp_CAT_GetEmpresas_ yields for the given key.
    ''' </summary>
    Public Shared Function GetCatEmpresas(ByVal Clave As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_GetEmpresas_"
            ' Clave is passed without Trim, so any surrounding spaces reach the procedure
            ' unchanged.
            cmd.Parameters.Add("@CLAVE_COMPANIA", Clave)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            ' The same table is disposed in Finally after this Return has captured it, so the
            ' caller receives the object that Finally disposed.
            Return dt

        Catch ex As Exception
            ' After the message the function ends without a Return, so it yields Nothing. Callers
            ' must test for Nothing before using the result.
            MessageBox.Show("GetCatEmpresas : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns cost-centre rows for a company and a cost-centre key, both sent untrimmed.
    ''' </summary>
    Public Shared Function GetCatCentroCosto(ByVal ClaveEmp As String, ByVal ClaveCCosto As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_GetCentroCosto_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            cmd.Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatCentroCosto : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no input and returns whatever sp_CLS_DECLARACION_GetEjerciciosAcumulados_ produces.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumulados() As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumulados_"

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumulados : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows from the company-filtered form of the procedure above. A CveEmpresa of
    ''' Nothing makes Trim throw, so the call ends in the message box and returns Nothing.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no input and returns the rows from sp_rpt_GetRecibos_.
    ''' </summary>
    Public Shared Function GetRecibos() As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetRecibos_"

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetRecibos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes two receipt identifiers, both trimmed, to sp_rpt_ActualizaRecibos_ and returns
    ''' whatever rows that procedure selects. An empty table is a normal outcome and does not signal
    ''' an error.
    ''' </summary>
    Public Shared Function ActualizaRecibos(ByVal Original As String, ByVal Copia As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ActualizaRecibos_"
            cmd.Parameters.Add("@RECIBO_ORIGINAL", Original.Trim)
            cmd.Parameters.Add("@RECIBO_COPIA", Copia.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaRecibos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns payroll-type catalogue rows filtered by the trimmed Tipo argument.
    ''' </summary>
    Public Shared Function GetCatalogoTiposNomina2(ByVal Tipo As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNomina2_"
            cmd.Parameters.Add("@TIPO", Tipo.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNomina2 : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no input and returns the payment-type catalogue rows.
    ''' </summary>
    Public Shared Function GetCatalogoTiposPago2() As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposPago2_"

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposPago2 : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks sp_GRL_GetCalculoPendienteByPeriodo_ whether a calculation may go ahead for a payroll
    ''' type, period and company. Only the first result row is read.
    ''' </summary>
    Public Shared Function GetCalculoPendienteByPeriodo(ByVal TipoNomina As String, ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetCalculoPendienteByPeriodo_"
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@PERIODO", Periodo.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            ' CBool turns the PROCEDE value into the answer; for example, a bit of 1 gives True
            ' and 0 gives False. No rows, a missing PROCEDE column or a DBNull value all throw
            ' here instead.
            Dim Resp As Boolean = CBool(dt.Rows(0).Item("PROCEDE"))
            Return Resp

        Catch ex As Exception
            ' Every failure, including an empty result, ends here and returns the default False. A
            ' caller therefore cannot tell "not allowed" apart from an error.
            MessageBox.Show("GetCalculoPendienteByPeriodo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the period rows for the trimmed payroll type.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNomina(ByVal TipoNomina As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows sp_rpt_GetPeriodoActualSiNo_ gives for a payroll type and period key. The
    ''' result is left for the caller to interpret.
    ''' </summary>
    Public Shared Function GetPeriodoActualSiNo(ByVal TipoNomina As String, ByVal Periodo As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetPeriodoActualSiNo_"
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVE_PERIODO", Periodo.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodoActualSiNo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no input and returns the state catalogue from sp_GRL_CatalogoEstados_, or Nothing
    ''' after an error message.
    ''' </summary>
    Public Shared Function GetCatalogoEstados() As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_CatalogoEstados_"

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoEstados : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
End Class
End Namespace
