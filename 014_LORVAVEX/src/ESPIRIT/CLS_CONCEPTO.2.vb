' Holds the per-worker state of a payroll concept and the database calls that load, save and
' compute it. Each database method opens its own connection from gCONFIG.CONN_STRING_SIST and runs
' one stored procedure. The shared loaders build a CLS_COLLECTION_CONCEPTOS from the concept
' catalog with every amount zeroed. GetTrabajadorConceptosToCalculo or
' GetTrabajadorAnualesToCalculo then overlays one worker's rows from the global tables
' gdtPERcDEDUC or gdtACUMULADOS, matched by concept key. AcumuladoAnual, Aguinaldo and Finiquito
' store into _cap1, _cap2 and _cap3, the same fields UpdateIncidencia sends as @cap1 to @cap3.
' Every database method reports a failure with a MessageBox instead of throwing, then returns 0 or
' Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_CONCEPTO
#Region "Propiedades Privadas"
    Protected _id_prestamo As Integer = 0
    ''' <summary>
    ''' Exposed by CveEmpresa, but every database method here takes the company key as an argument
    ''' and none of them reads this field.
    ''' </summary>
    Protected _cveempresa As String
    Private _is_finiquito As Boolean
    ' Nothing mientras ningún cargador del cálculo lo asigne (así Total guarda lo que se le da fuera del cálculo).
    Private _is_vigente As Boolean?
    Private _aplica_nomina As Boolean
    Private _aplica_ptu As Boolean
    Private _aplica_aguinaldo As Boolean
    Private _aplica_fondoahorro As Boolean
    Private _aplica_especial As Boolean

    ''' <summary>
    ''' Both start at 0, so a concept with no row in gdtACUMULADOS still reports 0 after
    ''' GetTrabajadorAnualesToCalculo.
    ''' </summary>
    Private _acumulado_mensual As Double = 0
    Private _acumulado_bimestral As Double = 0
#End Region

    Public Property Aplica_Especial() As Boolean
        Get
            Return _aplica_especial
        End Get
        Set(ByVal value As Boolean)
            _aplica_especial = value
        End Set
    End Property
    Public Property Aplica_FondoAhorro() As Boolean
        Get
            Return _aplica_fondoahorro
        End Get
        Set(ByVal value As Boolean)
            _aplica_fondoahorro = value
        End Set
    End Property
    Public Property Aplica_Aguinaldo() As Boolean
        Get
            Return _aplica_aguinaldo
        End Get
        Set(ByVal value As Boolean)
            _aplica_aguinaldo = value
        End Set
    End Property
    Public Property Aplica_Ptu() As Boolean
        Get
            Return _aplica_ptu
        End Get
        Set(ByVal value As Boolean)
            _aplica_ptu = value
        End Set
    End Property
    Public Property Aplica_Nomina() As Boolean
        Get
            Return _aplica_nomina
        End Get
        Set(ByVal value As Boolean)
            _aplica_nomina = value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property
    Public Property IsFiniquito() As Boolean
        Get
            Return _is_finiquito
        End Get
        Set(ByVal value As Boolean)
            _is_finiquito = value
        End Set
    End Property
    ''' <summary>
    ''' Reads False while _is_vigente holds Nothing. Any assignment, False included, gives it a
    ''' value, and GetCatalogoConceptosToCalculo2 assigns it for every row it loads.
    ''' </summary>
    Public Property IsVigente() As Boolean
        Get
            Return _is_vigente.GetValueOrDefault
        End Get
        Set(ByVal value As Boolean)
            _is_vigente = value
        End Set
    End Property
    Public Property id_prestamo() As Integer
        Get
            Return _id_prestamo
        End Get
        Set(ByVal value As Integer)
            _id_prestamo = value
        End Set
    End Property
    '-- propiedades derivadas -----------------------------
    Public Property AcumuladoAnual() As Double
        Get
            ' Reads and writes _cap1 directly, so setting it changes what UpdateIncidencia later
            ' sends as @cap1; for example, an acum_anual of 1500 loaded by
            ' GetTrabajadorAnualesToCalculo would be saved as cap1 = 1500.
            Return _cap1
        End Get
        Set(value As Double)
            _cap1 = value
        End Set
    End Property
    Public Property AcumuladoMensual() As Double
        Get
            Return _acumulado_mensual
        End Get
        Set(value As Double)
            _acumulado_mensual = value
        End Set
    End Property
    Public Property AcumuladoBimestral() As Double
        Get
            Return _acumulado_bimestral
        End Get
        Set(value As Double)
            _acumulado_bimestral = value
        End Set
    End Property
    Public Property Aguinaldo() As Double
        Get
            ' Shares _cap2 with the @cap2 parameter of UpdateIncidencia, so an aguinaldo value
            ' loaded here is what that call would save as cap2.
            Return _cap2
        End Get
        Set(value As Double)
            _cap2 = value
        End Set
    End Property
    Public Property Finiquito() As Double
        Get
            ' Shares _cap3 with the @cap3 parameter of UpdateIncidencia, in the same way Aguinaldo
            ' shares _cap2.
            Return _cap3
        End Get
        Set(value As Double)
            _cap3 = value
        End Set
    End Property
    '-- metodos publicos ----------------------------------------------------------------------------
    Public Function UpdateIncidencia(ClaveTrabajador As String, CveEmpresa As String) As Integer
        ' Saves this instance's current amounts for one worker and concept. The period comes from
        ' the global g_PERIODO_ACTUAL rather than an argument, so that global must hold the
        ' intended period before the call. Returns the count ExecuteNonQuery reports, or 0 after
        ' an error message, because the Catch has no Return and the function falls through to its
        ' default.
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim intAffectedRows As Integer
        Try
            ' A new connection is made per call, and the Finally closes and disposes it whether
            ' the command succeeded or failed.
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                ' CommandTimeout is in seconds, so 30000 allows a little over eight hours before
                ' the command is abandoned; every method here uses the same value.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CONCEPTOS_UpdateIncidencia_"

                ' ClaveTrabajador is sent exactly as given, while CveEmpresa below and the worker
                ' keys in the other methods are trimmed first.
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                ' The concept key, amounts and loan id come from this instance's fields, not from
                ' arguments, so they must already be loaded, for example by
                ' GetTrabajadorConceptosToCalculo, before saving.
                .Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
                .Parameters.Add("@cap1", _cap1)
                .Parameters.Add("@cap2", _cap2)
                .Parameters.Add("@cap3", _cap3)
                .Parameters.Add("@total", _total)
                .Parameters.Add("@saldo", _saldo)
                .Parameters.Add("@exento", _exento)
                .Parameters.Add("@CLAVE_PERIODO", g_PERIODO_ACTUAL)
                .Parameters.Add("@ID_PRESTAMO", _id_prestamo)
                ' This is the CveEmpresa argument, which shadows the CveEmpresa property inside
                ' the method; the _cveempresa field is not sent.
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                intAffectedRows = .ExecuteNonQuery()
            End With

            Return intAffectedRows
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTOS.UpdateIncidencia : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Runs sp_CLS_CONCEPTOS_NetosCeros_ for one worker, period, company and payroll type, all
    ''' trimmed. A Nothing argument throws on Trim inside the Try, so the user sees a message and
    ''' the call returns 0.
    ''' </summary>
    Public Function NetosEnCeros(ClaveTrabajador As String, ClavePeriodo As String, CveEmpresa As String, TipoNomina As String) As Integer
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim intAffectedRows As Integer
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CONCEPTOS_NetosCeros_"

                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim())
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim())
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                .Parameters.Add("@TIPONOMINA", TipoNomina.Trim())

                intAffectedRows = .ExecuteNonQuery()
            End With

            Return intAffectedRows
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTOS.NetosEnCeros : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Passes the Operacion text to the procedure along with the worker, period and company, all
    ''' trimmed. Returns the affected-row count, or 0 after an error message.
    ''' </summary>
    Public Function ActualizaEstadoCalculado(ClaveTrabajador As String, ClavePeriodo As String, Operacion As String, CveEmpresa As String) As Integer
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim affectedrows As Integer
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_ActualizaEstadoCalculado_"

                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim())
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim())
                .Parameters.Add("@OPERACION", Operacion.Trim())
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
                affectedrows = .ExecuteNonQuery()
            End With

            Return affectedrows
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTOS.NetosEnCeros : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Deletes by incidence id alone and sends the current user's Iniciales with it. The Return
    ''' sits after the Try, so a failure still returns the 0 that intAffectedRows starts with.
    ''' </summary>
    Public Function DeleteIncidencia(IdIncidencia As Double) As Integer
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim intAffectedRows As Integer
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CONCEPTOS_DeleteIncidencia_"

                .Parameters.Add("@ID_INCIDENCIA", IdIncidencia)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)

                intAffectedRows = .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("DeleteIncidencia : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

        Return intAffectedRows
    End Function
#Region "Shared Methods"
    ''' <summary>
    ''' Reads the VALOR column of the first row the procedure returns for a company, worker, period
    ''' and concept key. With no rows the result is 0, and any rows after the first are ignored.
    ''' </summary>
    Public Shared Function GetConceptoOtroPeriodo(CveEmp As String, CveTra As String, CvePer As String, CveCon As String) As Double
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim intRows As Integer
        Dim da As SqlDataAdapter
        Dim dt As New DataTable()

        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAL_GetConceptoOtroPeriodo_"

                .Parameters.Add("@CVEEMPRESA", CveEmp.Trim())
                .Parameters.Add("@CVETRAB", CveTra.Trim())
                .Parameters.Add("@CVEPERIODO", CvePer.Trim())
                .Parameters.Add("@CVECON", CveCon.Trim())

                da = New SqlDataAdapter(Cmd)
                da.Fill(dt)

                If dt Is Nothing Then
                    intRows = 0
                Else
                    intRows = dt.Rows.Count()
                End If

                Dim dblValor As Double = 0
                If intRows > 0 Then
                    ' The implicit conversion to Double fails on a DBNull VALOR; the exception is
                    ' caught, a message is shown, and the function returns 0.
                    dblValor = dt.Rows(0).Item("VALOR")
                End If
                Return dblValor
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetConceptoOtroPeriodo : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Hands the computation to sp_CAL_CalculaPensionesAlimenticias_, passing the Perc value and
    ''' the concept amounts as parameters. The method only reads PENSION from the first result row,
    ''' and returns 0 when the procedure returns no rows.
    ''' </summary>
    Public Shared Function CalculaPensionAlimenticia(CveEmp As String, CveTra As String, CveNom As String, CvePer As String, Perc As Double, Con51 As Double, Con51A As Double, Con52 As Double,
                Con45 As Double, Con42 As Double, Con53A As Double, Con59 As Double, Con51B As Double) As Double
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim intRows As Integer
        Dim da As SqlDataAdapter
        Dim dt As New DataTable()

        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAL_CalculaPensionesAlimenticias_"

                .Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
                .Parameters.Add("@CLAVE_TRABAJADOR", CveTra.Trim())
                .Parameters.Add("@CLAVE_NOMINA", CveNom.Trim())
                .Parameters.Add("@CLAVE_PERIODO", CvePer.Trim())
                .Parameters.Add("@CON_PERC", Perc)
                .Parameters.Add("@CON_51", Con51)
                .Parameters.Add("@CON_51A", Con51A)
                .Parameters.Add("@CON_52", Con52)
                .Parameters.Add("@CON_45", Con45)
                .Parameters.Add("@CON_42", Con42)
                .Parameters.Add("@CON_53A", Con53A)
                .Parameters.Add("@CON_59", Con59)
                .Parameters.Add("@CON_51B", Con51B)

                da = New SqlDataAdapter(Cmd)
                da.Fill(dt)

                If dt Is Nothing Then
                    intRows = 0
                Else
                    intRows = dt.Rows.Count()
                End If

                Dim dblPension As Double = 0
                If intRows > 0 Then
                    dblPension = dt.Rows(0).Item("PENSION")
                End If
                Return dblPension
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.sp_CAL_CalculaPensionesAlimenticias_ : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends Importe for a worker, period and Secuencia, with both keys trimmed, and returns what
    ''' ExecuteScalar yields: the first column of the first row, converted to Integer.
    ''' </summary>
    Public Shared Function CreaSobreGiro(ClaveTrabajador As String, Secuencia As Integer, Importe As Double, Periodo As String) As Integer
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim ID As Integer
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_CreaSobreGiro_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim())
                .Parameters.Add("@CLAVE_PERIODO", Periodo.Trim())
                .Parameters.Add("@SECUENCIA", Secuencia)
                .Parameters.Add("@IMPORTE", Importe)
                ' ExecuteScalar gives Nothing when the procedure returns no rows, and Nothing
                ' converts to 0. A DBNull or non-numeric value throws instead, is caught, and ID
                ' stays 0.
                ID = .ExecuteScalar()
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.CreaSobreGiro : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

        Return ID
    End Function

    ''' <summary>
    ''' Reads back an Importe for the same worker, Secuencia and period triple that CreaSobreGiro
    ''' takes, but here the worker and period keys are sent as given, without Trim.
    ''' </summary>
    Public Shared Function GetSobreGiro(ClaveTrabajador As String, Secuencia As Integer, ClavePeriodo As String) As Double
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim Importe As Double
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_GetSobreGiro_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@SECUENCIA", Secuencia)
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                ' No row gives Nothing, which converts to 0.0. The function also returns 0 after
                ' any caught error, because Importe is never assigned.
                Importe = .ExecuteScalar()
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetSobreGiro : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            Conn.Dispose()
        End Try

        Return Importe
    End Function

    ''' <summary>
    ''' Builds one concept per catalog row with every amount zeroed and Capturado False, which
    ''' yields a blank template. An empty catalog returns Nothing rather than an empty collection.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosToCalculo() As CLS_COLLECTION_CONCEPTOS
        Dim dt As New DataTable()
        Dim Concepto As CLS_CONCEPTO
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim da As SqlDataAdapter
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptos_"

                da = New SqlDataAdapter(Cmd)
                da.Fill(dt)

                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Conceptos = New CLS_COLLECTION_CONCEPTOS()
                        For Each dr As DataRow In dt.Rows
                            Concepto = New CLS_CONCEPTO()
                            With Concepto
                                .Clave = dr("CLAVE_CONCEPTO")
                                .Descripcion = dr("descripcion")
                                .Cap1 = 0
                                .Cap2 = 0
                                .Cap3 = 0
                                .Cap4 = 0
                                .Total = 0
                                .Saldo = 0
                                .Exento = 0
                                .Gravado = 0
                                .Capturado = False
                                ' IIf evaluates both branches and returns Object, so each value is
                                ' converted on assignment. A DBNull column takes the fallback
                                ' shown; for example, a null totaliza makes Totaliza True and a
                                ' null maneja_saldo makes IsManejaSaldo False.
                                .TipoConcepto = IIf(Not IsDBNull(dr("concepto_pdc")), dr("concepto_pdc"), "")
                                .Orden = IIf(Not IsDBNull(dr("ordeninsert")), dr("ordeninsert"), 0)
                                .Totaliza = IIf(Not IsDBNull(dr("totaliza")), dr("totaliza"), True)
                                .Impresion = IIf(Not IsDBNull(dr("impresion")), dr("impresion"), True)
                                .Reglamento = IIf(Not IsDBNull(dr("reglamento")), dr("reglamento"), 0)
                                .IsManejaSaldo = IIf(Not IsDBNull(dr("maneja_saldo")), dr("maneja_saldo"), False)
                                .IsRestaSaldo = IIf(Not IsDBNull(dr("resta_saldo")), dr("resta_saldo"), True)
                            End With
                            Conceptos.Add(Concepto)
                        Next
                    End If
                End If

                Return Conceptos
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosToCalculo : " & ex.Message)
        Finally
            ' Runs after the Return inside the Try has chosen its value, so the table, adapter and
            ' connection are released before the caller receives the collection.
            Conn.Close()
            Cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds the same template as GetCatalogoConceptosToCalculo, but from a per-worker procedure.
    ''' It also fills the loan id, the finiquito and vigente flags, the Aplica_ flags, and ClaseCon,
    ''' PS_Fiscal and AplicaUma. Both GetTrabajador loaders start from this method.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosToCalculo2(ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Dim dt As New DataTable()
        Dim Concepto As CLS_CONCEPTO
        Dim Cmd As SqlCommand
        Dim Conn As SqlConnection
        Dim da As SqlDataAdapter
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Conn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                da = New SqlDataAdapter(Cmd)
                da.Fill(dt)

                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Conceptos = New CLS_COLLECTION_CONCEPTOS()
                        For Each dr As DataRow In dt.Rows
                            Concepto = New CLS_CONCEPTO()
                            With Concepto
                                .Clave = dr("CLAVE_CONCEPTO")
                                .Descripcion = dr("descripcion")
                                .Cap1 = 0
                                .Cap2 = 0
                                .Cap3 = 0
                                .Cap4 = 0
                                .Total = 0
                                .Saldo = 0
                                .Exento = 0
                                .Gravado = 0
                                .Capturado = False
                                .id_prestamo = IIf(Not IsDBNull(dr("id_prestamo")), dr("id_prestamo"), 0)
                                .TipoConcepto = IIf(Not IsDBNull(dr("concepto_pdc")), dr("concepto_pdc"), "")
                                .Orden = IIf(Not IsDBNull(dr("ordeninsert")), dr("ordeninsert"), 0)
                                .Totaliza = IIf(Not IsDBNull(dr("totaliza")), dr("totaliza"), True)
                                .Impresion = IIf(Not IsDBNull(dr("impresion")), dr("impresion"), True)
                                .Reglamento = IIf(Not IsDBNull(dr("reglamento")), dr("reglamento"), 0)
                                .IsManejaSaldo = IIf(Not IsDBNull(dr("maneja_saldo")), dr("maneja_saldo"), False)
                                .IsRestaSaldo = IIf(Not IsDBNull(dr("resta_saldo")), dr("resta_saldo"), True)
                                ' A DBNull Aplica_Finiquito falls back to 3, not to 0 or False
                                ' like the columns around it.
                                .AplicaFiniquito = IIf(Not IsDBNull(dr("Aplica_Finiquito")), dr("Aplica_Finiquito"), 3)
                                .IsFiniquito = IIf(Not IsDBNull(dr("Is_Finiquito")), dr("Is_Finiquito"), False)
                                ' Assigned for every row, so no concept loaded here keeps
                                ' _is_vigente at Nothing; a DBNull column becomes False.
                                .IsVigente = IIf(Not IsDBNull(dr("Is_Vigente")), dr("Is_Vigente"), False)

                                .Aplica_Nomina = IIf(Not IsDBNull(dr("APLICA_NOMINA")), dr("APLICA_NOMINA"), False)
                                .Aplica_Ptu = IIf(Not IsDBNull(dr("APLICA_PTU")), dr("APLICA_PTU"), False)
                                .Aplica_Aguinaldo = IIf(Not IsDBNull(dr("APLICA_AGUINALDO")), dr("APLICA_AGUINALDO"), False)
                                .Aplica_FondoAhorro = IIf(Not IsDBNull(dr("APLICA_FONDOAHORRO")), dr("APLICA_FONDOAHORRO"), False)
                                .Aplica_Especial = IIf(Not IsDBNull(dr("APLICA_ESPECIAL")), dr("APLICA_ESPECIAL"), False)

                                ' These three columns have no DBNull fallback. A null in any row
                                ' throws, the Catch shows a message, and the method returns
                                ' Nothing instead of a partial collection.
                                .ClaseCon = dr("CLASE")
                                .PS_Fiscal = dr("PS_FISCAL")
                                .AplicaUma = dr("APLICA_UMA")
                            End With
                            Conceptos.Add(Concepto)
                        Next
                    End If
                End If
                Return Conceptos
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosToCalculo2 : " & ex.Message)
        Finally
            Conn.Close()
            Cmd.Dispose()
            dt.Dispose()
            da.Dispose()
            Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Overlays one worker's captured amounts from the global gdtPERcDEDUC onto the template from
    ''' GetCatalogoConceptosToCalculo2, matching rows by trimmed CLAVE_CONCEPTO. Concepts with no
    ''' captured row keep their zeros and Capturado False.
    ''' </summary>
    Public Shared Function GetTrabajadorConceptosToCalculo(ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim clave As String
        Try
            Conceptos = GetCatalogoConceptosToCalculo2(ClaveTrabajador)
            ' If the catalog came back Nothing, this line throws, so the user gets a message and
            ' the caller gets Nothing.
            Conceptos.ClaveTrabajador = ClaveTrabajador
            ' Single quotes are doubled for the DataTable filter syntax, so a key AB'1 becomes the
            ' filter CLAVE_TRABAJADOR ='AB''1'. The key is trimmed for the filter but kept as
            ' given in ClaveTrabajador above.
            Dim rows() As DataRow = gdtPERcDEDUC.Select("CLAVE_TRABAJADOR ='" + ClaveTrabajador.Trim().Replace("'", "''") + "'")

            If rows.Length > 0 Then
                For Each dr As DataRow In rows

                    clave = Trim(dr("CLAVE_CONCEPTO"))
                    Concepto = Conceptos.Item(clave)
                    With Concepto
                        ' Cap1 to Cap3 take the captured values, with DBNull giving 0, and Total
                        ' and Saldo are reset for the calculation. When a worker has two rows for
                        ' one concept, the later row's values replace the earlier ones.
                        .Cap1 = IIf(Not IsDBNull(dr("cap1")), dr("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(dr("cap2")), dr("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(dr("cap3")), dr("cap3"), 0)
                        .Total = 0
                        .Saldo = 0
                        .Capturado = True
                    End With
                Next
            End If
            Return Conceptos
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetTrabajadorConceptosToCalculo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds a fresh template for the worker and overlays accumulated totals from the global
    ''' gdtACUMULADOS, using the same filter and key matching as GetTrabajadorConceptosToCalculo.
    ''' Capturado, Total and Saldo are left as the template set them.
    ''' </summary>
    Public Shared Function GetTrabajadorAnualesToCalculo(ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim clave As String
        Try
            Conceptos = GetCatalogoConceptosToCalculo2(ClaveTrabajador)
            Conceptos.ClaveTrabajador = ClaveTrabajador
            Dim rows() As DataRow = gdtACUMULADOS.Select("CLAVE_TRABAJADOR = '" + ClaveTrabajador.Trim().Replace("'", "''") + "'")


            If rows.Length > 0 Then
                For Each dr As DataRow In rows
                    clave = Trim(dr("CLAVE_CONCEPTO"))
                    Concepto = Conceptos.Item(clave)
                    With Concepto
                        ' AcumuladoAnual, Aguinaldo and Finiquito write _cap1, _cap2 and _cap3, so
                        ' in this collection those fields hold accumulated totals rather than
                        ' captured amounts. Each DBNull column becomes 0.
                        .AcumuladoAnual = IIf(Not IsDBNull(dr("acum_anual")), dr("acum_anual"), 0)
                        .AcumuladoBimestral = IIf(Not IsDBNull(dr("acum_bimestral")), dr("acum_bimestral"), 0)
                        .AcumuladoMensual = IIf(Not IsDBNull(dr("acum_mensual")), dr("acum_mensual"), 0)
                        .Aguinaldo = IIf(Not IsDBNull(dr("aguinaldo")), dr("aguinaldo"), 0)
                        .Finiquito = IIf(Not IsDBNull(dr("finiquito")), dr("finiquito"), 0)

                    End With
                Next
            End If
            Return Conceptos
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetTrabajadorAnualesToCalculo : " & ex.Message)
        End Try

    End Function
#End Region

End Class
End Namespace
