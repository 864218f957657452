Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Namespace Global.LORVAVEX.ESPIRIT.CALCULO

''' <summary>
''' This is an untyped list over an ArrayList. Items are Object, and callers cast them on read.
''' </summary>
Public Class CLS_COLLECTION_TRABAJADORES
    Implements ICollection, IList



    Private _ITEMS As New ArrayList


    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Count = _ITEMS.Count
        End Get
    End Property

    ''' <summary>
    ''' This list has no locking of its own. SyncRoot hands out the instance for callers that lock
    ''' externally.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            IsSynchronized = False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            SyncRoot = Me
        End Get
    End Property

    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            IsFixedSize = _ITEMS.IsFixedSize
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            IsReadOnly = _ITEMS.IsReadOnly
        End Get
    End Property

    Public Property Item(ByVal index As Integer) As Object Implements IList.Item
        Get

            Item = _ITEMS(index)

        End Get
        Set(ByVal Value As Object)
            _ITEMS(index) = Value
        End Set
    End Property


    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo

        _ITEMS.CopyTo(array, index)


    End Sub

    Public Sub Clear() Implements IList.Clear
        _ITEMS.Clear()

    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert

        _ITEMS.Insert(index, value)


    End Sub

    Public Sub Remove(ByVal value As Object) Implements IList.Remove
        _ITEMS.Remove(value)

    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt

        _ITEMS.RemoveAt(index)


    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return _ITEMS.GetEnumerator()
    End Function

    Public Function Add(ByVal value As Object) As Integer Implements IList.Add

        Add = _ITEMS.Add(value)

    End Function

    Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains

        Contains = _ITEMS.Contains(value)

    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf

        IndexOf = _ITEMS.IndexOf(value)

    End Function

End Class

Public Module MOD_FUNCIONES


    ''' <summary>
    ''' Returns the number of matching rows. Any error is shown in a message box and 0 is returned.
    ''' </summary>
    Public Function fnGetFaltasPremioPuntualidadAsistencia(ClaveTrabajador As String, FechaInicial As Date, FechaFinal As Date) As Integer


        '            tipo = F,S  SON FALTAS
        '            tipo = Y,I  SON RETARDOS MENOR A 30 MINUTOS
        '            tipo = P  SON PERMISOS
        '            tipo = X  SON PERMISOS SIN GOCE DE SUELDO
        '            tipo = O  SON OLVIDOS
        '            tipo = A,D  SON INCAPACIDADES
        '            tipo = C  SON CONSECUENCIAS DE FALTAS O RETARDOS MAYOR A 30 MINUTOS
        '            tipo = M  SON INFORMACION ADICIONAL

        fnGetFaltasPremioPuntualidadAsistencia = 0

        Dim cnt As Integer

        cnt = 0

        Dim rows() As DataRow
        Dim filtro As String

        Try

            ' Both dates are inclusive. Only types F and S are counted. Matching is against the
            ' in-memory gdtFALTAS table, so it sees only what was loaded there.
            filtro = "(cve146='" + ClaveTrabajador.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (tipo='F' or tipo='S')"

            rows = gdtFALTAS.Select(filtro)

            cnt = rows.Length

            fnGetFaltasPremioPuntualidadAsistencia = cnt

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

    End Function


    Public Function fnGetFaltasPremioPuntualidadAsistencia40(ClaveTrabajador As String, FechaInicial As Date, FechaFinal As Date) As Integer


        '            tipo = F,S  SON FALTAS
        '            tipo = Y,I  SON RETARDOS MENOR A 30 MINUTOS
        '            tipo = P  SON PERMISOS
        '            tipo = X  SON PERMISOS SIN GOCE DE SUELDO
        '            tipo = O  SON OLVIDOS
        '            tipo = A,D  SON INCAPACIDADES
        '            tipo = C  SON CONSECUENCIAS DE FALTAS O RETARDOS MAYOR A 30 MINUTOS
        '            tipo = M  SON INFORMACION ADICIONAL

        fnGetFaltasPremioPuntualidadAsistencia40 = 0

        Dim cnt As Integer

        cnt = 0

        Dim rows() As DataRow
        Dim filtro As String

        Try

            ' This counts every row in range except type O, so it includes late arrivals,
            ' permissions, disabilities, type C and type M.
            filtro = "(cve146='" + ClaveTrabajador.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (tipo <> 'O')"

            rows = gdtFALTAS.Select(filtro)

            cnt = rows.Length

            fnGetFaltasPremioPuntualidadAsistencia40 = cnt

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

    End Function

    Public Function fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(ClaveTrabajador As String, FechaInicial As Date, FechaFinal As Date) As Integer


        '            tipo = F,S  SON FALTAS
        '            tipo = Y,I  SON RETARDOS MENOR A 30 MINUTOS
        '            tipo = P  SON PERMISOS
        '            tipo = X  SON PERMISOS SIN GOCE DE SUELDO
        '            tipo = O  SON OLVIDOS
        '            tipo = A,D  SON INCAPACIDADES
        '            tipo = C  SON CONSECUENCIAS DE FALTAS O RETARDOS MAYOR A 30 MINUTOS
        '            tipo = M  SON INFORMACION ADICIONAL

        fnGetFaltasPremioPuntualidadAsistencia_WELDETEC = 0

        Dim cnt As Integer

        cnt = 0

        Dim rows() As DataRow
        Dim filtro As String

        Try

            ' This counts types F, P, S and X.
            filtro = "(cve146='" + ClaveTrabajador.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (tipo='F' or tipo='P' or tipo='S' or tipo='X')"

            rows = gdtFALTAS.Select(filtro)

            cnt = rows.Length

            fnGetFaltasPremioPuntualidadAsistencia_WELDETEC = cnt

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

    End Function

    Public Function fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(ClaveTrabajador As String, FechaInicial As Date, FechaFinal As Date) As Integer


        '            tipo = F,S  SON FALTAS
        '            tipo = Y,I  SON RETARDOS MENOR A 30 MINUTOS
        '            tipo = P  SON PERMISOS
        '            tipo = X  SON PERMISOS SIN GOCE DE SUELDO
        '            tipo = O  SON OLVIDOS
        '            tipo = A,D  SON INCAPACIDADES
        '            tipo = C  SON CONSECUENCIAS DE FALTAS O RETARDOS MAYOR A 30 MINUTOS
        '            tipo = M  SON INFORMACION ADICIONAL

        fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2 = 0

        Dim cnt As Integer

        cnt = 0

        Dim rows() As DataRow
        Dim filtro As String

        Try

            ' This counts only type F.
            filtro = "(cve146='" + ClaveTrabajador.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (tipo='F')"

            rows = gdtFALTAS.Select(filtro)

            cnt = rows.Length

            fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2 = cnt

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

    End Function

    Public Function fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(ClaveTrabajador As String, FechaInicial As Date, FechaFinal As Date) As Integer


        '            tipo = F,S  SON FALTAS
        '            tipo = Y,I  SON RETARDOS MENOR A 30 MINUTOS
        '            tipo = P  SON PERMISOS
        '            tipo = X  SON PERMISOS SIN GOCE DE SUELDO
        '            tipo = O  SON OLVIDOS
        '            tipo = A,D  SON INCAPACIDADES
        '            tipo = C  SON CONSECUENCIAS DE FALTAS O RETARDOS MAYOR A 30 MINUTOS
        '            tipo = M  SON INFORMACION ADICIONAL

        fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21 = 0

        Dim cnt As Integer

        cnt = 0

        Dim rows() As DataRow
        Dim filtro As String

        Try

            ' This counts types P, S and X, leaving out F.
            filtro = "(cve146='" + ClaveTrabajador.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (tipo='P' or tipo='S' or tipo='X')"

            rows = gdtFALTAS.Select(filtro)

            cnt = rows.Length

            fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21 = cnt

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

    End Function

    Public Function fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(ClaveTrabajador As String, FechaInicial As Date, FechaFinal As Date) As Integer


        '            tipo = F,S  SON FALTAS
        '            tipo = Y,I  SON RETARDOS MENOR A 30 MINUTOS
        '            tipo = P  SON PERMISOS
        '            tipo = X  SON PERMISOS SIN GOCE DE SUELDO
        '            tipo = O  SON OLVIDOS
        '            tipo = A,D  SON INCAPACIDADES
        '            tipo = C  SON CONSECUENCIAS DE FALTAS O RETARDOS MAYOR A 30 MINUTOS
        '            tipo = M  SON INFORMACION ADICIONAL

        fnGetFaltasPremioPuntualidadAsistencia_LORVEZA = 0

        Dim cnt As Integer

        cnt = 0

        Dim rows() As DataRow
        Dim filtro As String

        Try

            ' This counts only type C.
            filtro = "(cve146='" + ClaveTrabajador.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (tipo='C')"

            rows = gdtFALTAS.Select(filtro)

            cnt = rows.Length

            fnGetFaltasPremioPuntualidadAsistencia_LORVEZA = cnt

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

    End Function

    Public Function TiposDeIncapacidades_(ClaveTrabajador As String) As String

        Try

            ' If the table is Nothing or an error occurs, Nothing is returned rather than "". Only
            ' the first matching row's TIPO is used.
            If Not IsNothing(dbINCAPACIDADESxTIPO) Then

                Dim rows() As DataRow = dbINCAPACIDADESxTIPO.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador & "'")

                If rows.Length > 0 Then

                    If Not IsDBNull(rows(0).Item("TIPO")) Then
                        Return rows(0).Item("TIPO").Trim
                    Else
                        Return ""
                    End If

                Else

                    Return ""

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("TiposDeIncapacidades_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Completed years between two dates. DateDiff by year counts calendar-year boundaries crossed,
    ''' so one is taken off while the anniversary in the last year is not yet reached.
    ''' </summary>
    Public Function AniosCumplidos(ByVal mDesde As Date, ByVal mHasta As Date) As Integer
        Dim mAnios As Integer = DateDiff(DateInterval.Year, mDesde, mHasta)
        If DateAdd(DateInterval.Year, mAnios, mDesde) > mHasta Then mAnios -= 1
        Return mAnios
    End Function

    Public Function GetSalarioMinimo_(ByVal T As CLS_TRABAJADORc, ByVal P As CLS_PERIODO) As Object

        Dim sMINIMO As String = ""
        Dim nMINIMO As Double

        Try

            Dim rows() As DataRow

            ' Only the first row found for the branch is used. With no row, sMINIMO stays empty
            ' and the result is 0.
            rows = dbTRAHISSUjoindbSUCURSALjoindbREGIPATR.Select("CLAVE_SUCURSAL='" & T.ClaveSucursal.Trim & "'")

            If rows.Length > 0 Then
                sMINIMO = rows(0).Item("minimo")
            End If


            ' The rates come from the first row of dbMINIMOS. If that table is Nothing, the result
            ' is 0. If an error occurs, the message is shown and Nothing is returned.
            If dbMINIMOS IsNot Nothing Then

                Dim sm As String = sMINIMO.ToUpper.Trim

                ' The branch's letter is upper-cased and trimmed before the comparison. A letter
                ' other than A, B or C leaves the result at 0.
                If sm = "A" Then
                    nMINIMO = dbMINIMOS.Rows(0).Item("minimo_a")

                ElseIf sm = "B" Then
                    nMINIMO = dbMINIMOS.Rows(0).Item("minimo_b")

                ElseIf sm = "C" Then
                    nMINIMO = dbMINIMOS.Rows(0).Item("minimo_c")

                End If

            Else

                nMINIMO = 0

            End If

            GetSalarioMinimo_ = nMINIMO

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.GetSalarioMinimo_  Sucursal : " & T.ClaveSucursal.Trim & "  : " & ex.Message)
        End Try

    End Function

    Public Sub SetProcesoEnCalculo_(ByVal Estado As Boolean)

        Dim sqlCN As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim sqlCmd As New SqlClient.SqlCommand("spSetProcesoEnCierre_", sqlCN)

        Try

            sqlCN.Open()

            sqlCmd.CommandTimeout = 30000
            sqlCmd.CommandType = CommandType.StoredProcedure

            ' Errors are shown but not raised, so a caller cannot tell whether the flag was
            ' stored.
            sqlCmd.Parameters.Add("@ESTADO", Estado)

            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("SetProcesoEnCalculo_ : " & ex.Message)
        Finally
            sqlCmd.Dispose()
            sqlCN.Dispose()
        End Try

    End Sub

    Public Function GetProcesoEnCalculo_() As Boolean

        Dim sqlCN As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim sqlCmd As New SqlClient.SqlCommand("spGetProcesoEnCierre_", sqlCN)

        Try

            sqlCN.Open()

            sqlCmd.CommandTimeout = 30000
            sqlCmd.CommandType = CommandType.StoredProcedure

            ' On error the message is shown and False is returned, so a failed read looks the same
            ' as "not in progress".
            Dim R As Boolean = CBool(sqlCmd.ExecuteScalar)

            Return R

        Catch ex As Exception
            MessageBox.Show("GetProcesoEnCalculo_ : " & ex.Message)
        Finally
            sqlCmd.Dispose()
            sqlCN.Dispose()
        End Try

    End Function

    Function EsPeriodoCerrado_(ByVal Perido As String) As Boolean

        Try

            Dim CONECTARBOOK As String = gCONFIG.CONN_STRING_BOOK

            Dim sSQL As String = "SELECT txt388 FROM dbDET46 WHERE cve64 = @cve64"

            Dim dtb As New DataTable

            Using sqlCN As New SqlClient.SqlConnection(CONECTARBOOK)
                Using sqlCmd As New SqlClient.SqlCommand(sSQL, sqlCN)
                    ' A Nothing period is sent as "" so that the parameter always has a value.
                    sqlCmd.Parameters.AddWithValue("@cve64", If(Perido, ""))
                    Using sqlDA As New SqlClient.SqlDataAdapter(sqlCmd)
                        sqlDA.Fill(dtb)
                    End Using
                End Using
            End Using

            ' With no row for the period, or any error, the result is False. Only the text
            ' CERRADO, ignoring case and surrounding spaces, counts as closed.
            If Not dtb Is Nothing Then
                If dtb.Rows.Count > 0 Then
                    If Not IsDBNull(dtb.Rows(0)("txt388")) AndAlso dtb.Rows(0)("txt388").Trim.ToUpper = "CERRADO" Then
                        EsPeriodoCerrado_ = True
                    Else
                        EsPeriodoCerrado_ = False
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("EsPeriodoCerrado_ : " & ex.Message)
        End Try

    End Function

    Public Function DiasBimestre_(ByVal Fecha As DateTime) As Integer


        ' Gives the days of the two-month period that holds Fecha, pairing months 1-2, 3-4, 5-6,
        ' 7-8, 9-10 and 11-12. For example, 7-8 is 31 + 31 = 62 and 9-10 is 30 + 31 = 61.
        Select Case Month(Fecha)

            Case 1, 2
                ' January plus February is 31 + 28 = 59 days, or 31 + 29 = 60 in a leap year,
                ' taken from the year of Fecha itself.
                DiasBimestre_ = IIf(DateTime.IsLeapYear(Fecha.Year), 60, 59)

            Case 3, 4
                DiasBimestre_ = 61

            Case 5, 6
                DiasBimestre_ = 61

            Case 7, 8
                DiasBimestre_ = 62

            Case 9, 10
                DiasBimestre_ = 61

            Case 11, 12
                DiasBimestre_ = 61

        End Select

    End Function

    Public Function CalculaSaldoConcepto(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal Incrementa As Boolean) As Boolean

        Dim mSALDO As Double = 0

        Try

            mCONCEPTO.Total = 0
            mCONCEPTO.Saldo = 0

            ' Returns True only when mSALDOS is not Nothing. A Nothing collection or an error
            ' gives False, with Total and Saldo left at 0.
            If Not mSALDOS Is Nothing Then

                ' Every row whose key matches is added in, so several balances for the same
                ' concept sum into one Total and Saldo. Both were zeroed above so a repeat call
                ' does not double them.
                For Each SALDO As CLS_SALDOS In mSALDOS

                    If SALDO.ClaveConcepto.Trim = mCONCEPTO.Clave.Trim Then

                        If Not Incrementa Then

                            ' The deduction is capped at what is left. With Saldo 100 and
                            ' Descuento 30, Total gains 30 and Saldo gains 70. With Saldo 20 and
                            ' Descuento 30, mSALDO is -10, so Total gains only 20 and Saldo gains
                            ' 0.
                            mSALDO = SALDO.Saldo - SALDO.Descuento

                            mCONCEPTO.Total += IIf(mSALDO > 0, SALDO.Descuento, SALDO.Saldo)
                            mCONCEPTO.Saldo += IIf(mSALDO > 0, mSALDO, 0)

                        Else

                            ' When Incrementa is set, the balance grows by the deduction. Saldo
                            ' 100 with Descuento 30 gives Total +30 and Saldo +130.
                            mSALDO = SALDO.Saldo + SALDO.Descuento

                            mCONCEPTO.Total += SALDO.Descuento
                            mCONCEPTO.Saldo += mSALDO

                        End If

                    End If

                Next

                Return True

            End If

        Catch ex As Exception
            MessageBox.Show("CalculaSaldoConcepto : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Picks the single balance that matches both the concept key (case and spaces ignored) and
    ''' id_prestamo. Fields are assigned, not added, so if several rows match, the last one wins.
    ''' "N" is the normal period and "F" uses AplicaFiniquito. Any other Operacion only zeroes Total
    ''' and still returns True.
    ''' </summary>
    Public Function fnCALCULaSALDoCONCEPTo(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal Operacion As String) As Boolean

        Dim mSALDO As Double = 0

        Try

            ' Only Total is reset here. Saldo, Cap1 and Cap2 keep their earlier values when no
            ' balance matches.
            mCONCEPTO.Total = 0


            If Not mSALDOS Is Nothing Then


                If Operacion = "N" Then

                    For Each SALDO As CLS_SALDOS In mSALDOS

                        If SALDO.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And SALDO.Id = mCONCEPTO.id_prestamo Then

                            If mCONCEPTO.IsRestaSaldo Then

                                mSALDO = SALDO.Saldo - SALDO.Descuento

                                ' This uses the same cap as CalculaSaldoConcepto: Saldo 20 with
                                ' Descuento 30 gives Total 20 and Saldo 0.
                                mCONCEPTO.Total = IIf(mSALDO > 0, SALDO.Descuento, SALDO.Saldo)
                                mCONCEPTO.Saldo = IIf(mSALDO > 0, mSALDO, 0)

                                ' Here Cap1 includes Interes. fnCALCULaSALDoCONCEPTo2 sets Cap1 to
                                ' MontoTotal alone.
                                mCONCEPTO.Cap1 = SALDO.MontoTotal + SALDO.Interes
                                ' Cap2 takes the uncapped difference, so it can be negative even
                                ' when Saldo was clamped to 0.
                                mCONCEPTO.Cap2 = mSALDO
                            Else
                                ' In the "N" branch a non-subtracting concept keeps the balance
                                ' unchanged. The "F" branch with AplicaFiniquito = 1 adds
                                ' Descuento instead.
                                mSALDO = SALDO.Saldo

                                mCONCEPTO.Total = SALDO.Descuento
                                mCONCEPTO.Saldo = mSALDO
                            End If

                        End If
                    Next
                End If

                If Operacion = "F" Then

                    For Each SALDO As CLS_SALDOS In mSALDOS

                        ' With AplicaFiniquito = 0 the whole remaining balance is settled at once.
                        ' Descuento is ignored and the balance drops to 0.
                        If SALDO.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And SALDO.Id = mCONCEPTO.id_prestamo And mCONCEPTO.AplicaFiniquito = 0 Then

                            If mCONCEPTO.IsRestaSaldo Then

                                mCONCEPTO.Total = SALDO.Saldo
                                mCONCEPTO.Saldo = 0
                                mCONCEPTO.Cap1 = 0
                                mCONCEPTO.Cap2 = 0
                            Else
                                ' A non-subtracting concept yields the negated balance, so Saldo
                                ' 500 gives Total -500.
                                mSALDO = SALDO.Saldo * -1
                                mCONCEPTO.Total = mSALDO
                                mCONCEPTO.Saldo = 0
                            End If

                        End If

                        ' With AplicaFiniquito = 1 the concept is treated as in a normal period.
                        ' Values other than 0 and 1 leave only Total reset.
                        If SALDO.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And SALDO.Id = mCONCEPTO.id_prestamo And mCONCEPTO.AplicaFiniquito = 1 Then

                            If mCONCEPTO.IsRestaSaldo Then

                                mSALDO = SALDO.Saldo - SALDO.Descuento

                                mCONCEPTO.Total = IIf(mSALDO > 0, SALDO.Descuento, SALDO.Saldo)
                                mCONCEPTO.Saldo = IIf(mSALDO > 0, mSALDO, 0)

                                mCONCEPTO.Cap1 = SALDO.MontoTotal + SALDO.Interes
                                mCONCEPTO.Cap2 = mSALDO

                            Else

                                mSALDO = SALDO.Saldo + SALDO.Descuento

                                mCONCEPTO.Total = SALDO.Descuento
                                mCONCEPTO.Saldo = mSALDO

                            End If

                        End If

                    Next


                End If

                Return True

            End If

        Catch ex As Exception
            MessageBox.Show("fnCALCULaSALDoCONCEPTo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This matches balances the same way as the "N"/"F" logic. The non-subtracting case adds
    ''' Descuento to the balance, and Cap1 leaves out Interes.
    ''' </summary>
    Public Function fnCALCULaSALDoCONCEPTo2(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Boolean

        Dim mSALDO As Double = 0

        Try

            mCONCEPTO.Total = 0


            If Not mSALDOS Is Nothing Then

                For Each SALDO As CLS_SALDOS In mSALDOS

                    If SALDO.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And SALDO.Id = mCONCEPTO.id_prestamo Then

                        If mCONCEPTO.IsRestaSaldo Then

                            mSALDO = SALDO.Saldo - SALDO.Descuento

                            mCONCEPTO.Total = IIf(mSALDO > 0, SALDO.Descuento, SALDO.Saldo)
                            mCONCEPTO.Saldo = IIf(mSALDO > 0, mSALDO, 0)

                            mCONCEPTO.Cap1 = SALDO.MontoTotal
                            mCONCEPTO.Cap2 = mSALDO
                        Else
                            mSALDO = SALDO.Saldo + SALDO.Descuento

                            mCONCEPTO.Total = SALDO.Descuento
                            mCONCEPTO.Saldo = mSALDO
                        End If

                    End If

                Next

                Return True

            End If

        Catch ex As Exception
            MessageBox.Show("fnCALCULaSALDoCONCEPTo : " & ex.Message)
        End Try

    End Function

    ' ---------------------------------------------------------------------------------------------
    ' Reglas comunes que las fórmulas más recientes llaman aquí (MOD_FUNCIONES.X o X) en lugar de
    ' llevarlas dentro de la clase; son las mismas que las demás fórmulas escriben en su propio
    ' c_PGR1_PERCEPCION_GRAVADA_, d_51_ISPT_SegunTabla y c_EXENTOS_INDEMNIZACION_.
    ' ---------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Redondea un importe a centavos.
    ''' </summary>
    Public Function Redondea(ByVal Importe As Double) As Double
        Return Math.Round(Importe, 2)
    End Function

    ''' <summary>
    ''' Suma lo gravado de los conceptos por reglamento: 80 en PGR1, 86 en PGR2 y 79 en PGR3 (los
    ''' tres totales se sobrescriben). Los conceptos de otro reglamento no suman.
    ''' </summary>
    Public Sub GENERA_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mGR1 As Double = 0, mGR2 As Double = 0, mGR3 As Double = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        mGR1 += mCONCEPTO.Gravado
                    Case 86
                        mGR2 += mCONCEPTO.Gravado
                    Case 79
                        mGR3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = mGR1
            mCONCEPTOS("PGR2").Total = mGR2
            mCONCEPTOS("PGR3").Total = mGR3
        Catch ex As Exception
            MessageBox.Show("GENERA_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ISR de la nómina según la tabla del periodo (Tabla_Ispt) sobre lo gravado en PGR1: impuesto en
    ''' IMP1, subsidio en CRED, la diferencia positiva en 51 y la negativa en 51A. Un 51 o 51A capturado
    ''' manda sobre lo calculado (Cap1, si no Cap2, si no Cap3).
    ''' </summary>
    Public Sub CalculaISRNominaSegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mBASE As Double = .Item("PGR1").Total
                Dim mImpuesto As Double = 0
                Dim mSubsidio As Double = 0
                If mBASE > 0 Then
                    mImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                    mSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                End If

                .Item("IMP1").Total = mImpuesto
                .Item("CRED").Total = mSubsidio

                Dim mIspt As Double = .Item("IMP1").Total - .Item("CRED").Total
                If mIspt > 0 Then
                    .Item("51").Total = mIspt
                    .Item("51A").Total = 0
                ElseIf mIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mIspt
                End If

                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CalculaISRNominaSegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exento de las indemnizaciones (32, 32A, 33): hasta 90 salarios mínimos por año de antigüedad,
    ''' repartido en ese orden. Deja el exento en EX32, EX32A, EX32B y en el Exento de cada concepto, y
    ''' el resto como gravado.
    ''' </summary>
    Public Sub EXENTOS_INDEMNIZACION_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Antig As Integer = Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dim LimExen As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 90 * Antig

            Dim CT32 As Double = mCONCEPTOS.Item("32").Total
            Dim CT32A As Double = mCONCEPTOS.Item("32A").Total
            Dim CT33 As Double = mCONCEPTOS.Item("33").Total
            Dim TotalIndemnizaciones As Double = CT32 + CT32A + CT33
            Dim Exen32 As Double = 0, Exen32A As Double = 0, Exen33 As Double = 0

            If TotalIndemnizaciones > 0 Then
                If TotalIndemnizaciones <= LimExen Then
                    Exen32 = CT32
                    Exen32A = CT32A
                    Exen33 = CT33
                Else
                    Exen32 = Math.Min(CT32, LimExen)
                    Exen32A = Math.Min(CT32A, LimExen - Exen32)
                    Exen33 = Math.Min(CT33, LimExen - Exen32 - Exen32A)
                End If
            End If

            mCONCEPTOS.Item("EX32").Total = Exen32
            mCONCEPTOS.Item("EX32A").Total = Exen32A
            mCONCEPTOS.Item("EX32B").Total = Exen33
            mCONCEPTOS.Item("32").Exento = Exen32
            mCONCEPTOS.Item("32A").Exento = Exen32A
            mCONCEPTOS.Item("33").Exento = Exen33
            mCONCEPTOS.Item("32").Gravado = CT32 - Exen32
            mCONCEPTOS.Item("32A").Gravado = CT32A - Exen32A
            mCONCEPTOS.Item("33").Gravado = CT33 - Exen33
        Catch ex As Exception
            MessageBox.Show("EXENTOS_INDEMNIZACION_G_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ISR del finiquito acumulado en el mes (la regla que las demás fórmulas _fin escriben en su
    ''' d_51_ISPT_ProyectaSUBSMen_FIN): lo gravado del finiquito (PGR1, o su Cap1 si está capturado) más lo
    ''' gravado ya pagado en el mes se busca en la tabla 113 (impuesto) y en la 115 (subsidio); a cada uno se
    ''' le resta lo ya retenido o acreditado en el mes. La diferencia positiva va a 51; la negativa (subsidio a
    ''' pagar) va a 51A proporcional a los días (DVIG + DVAC + SEPD + DPEND) de 30, y sólo si el finiquito
    ''' aplica el pago del subsidio (AplicaPagoSubs). IMP1, CRED, 51 y 51A capturados mandan.
    ''' </summary>
    Public Sub CalculaISRFiniquitoIncisoC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Dim Dias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
            Dim Diferencia As Double = ISRMensualAcumulado(mCONCEPTOS, mANUALES)

            If Diferencia > 0 Then
                mCONCEPTOS.Item("51").Total = Diferencia
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = IIf(AplicaPagoSubs, Diferencia / 30 * Dias, 0)
            End If

            AplicaCapturasISR(mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CalculaISRFiniquitoIncisoC (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ISR de la nómina acumulado en el mes, con el subsidio restado del impuesto (la regla de
    ''' d_51_ISPT_ProyectaSUBSMen de las demás fórmulas): misma base y tablas que CalculaISRFiniquitoIncisoC.
    ''' Operacion "F" (finiquito) paga el subsidio negativo en 51A proporcional a los días, como el finiquito.
    ''' En nómina el subsidio que excede al impuesto sólo se paga en 51A en el último periodo del mes
    ''' (IsMesFin), proporcional a los días pagados en el mes; antes, el subsidio sólo cubre el impuesto
    ''' (CRED = IMP1, 51 y 51A en 0). 51 y 51A capturados mandan.
    ''' </summary>
    Public Sub CalculaISRNominaIncisoCMixto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Dim Dias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
            Dim Diferencia As Double = ISRMensualAcumulado(mCONCEPTOS, mANUALES)

            If Diferencia > 0 Then
                mCONCEPTOS.Item("51").Total = Diferencia
                mCONCEPTOS.Item("51A").Total = 0
            ElseIf Diferencia < 0 Then
                mCONCEPTOS.Item("51").Total = 0
                If Operacion = "F" Then
                    mCONCEPTOS.Item("51A").Total = Diferencia / 30 * Dias
                ElseIf mPERIODO.IsMesFin Then
                    Dim DiasMes As Double = Dias + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual
                    mCONCEPTOS.Item("51A").Total = Diferencia / 30 * Math.Min(DiasMes, 30)
                Else
                    mCONCEPTOS.Item("51A").Total = 0
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("IMP1").Total
                End If
            End If

            AplicaCapturasISR(mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CalculaISRNominaIncisoCMixto (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub

    ' IMP1 y CRED del mes (tablas 113 y 115 sobre lo gravado del periodo más lo gravado ya pagado en el mes,
    ' menos lo ya retenido o acreditado en el mes); devuelve IMP1 - CRED.
    Private Function ISRMensualAcumulado(ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Double
        Dim Base As Double
        If mCONCEPTOS.Item("PGR1").Capturado Then
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
            Base = mCONCEPTOS.Item("PGR1").Total
        Else
            Base = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
        End If

        If mCONCEPTOS.Item("IMP1").Capturado Then
            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
        Else
            Dim TablaISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
            Dim Impuesto As Double = (Base - TablaISR.LimiteInferior) * (TablaISR.Excedente / 100) + TablaISR.CuotaFija
            mCONCEPTOS.Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
        End If

        If mCONCEPTOS.Item("CRED").Capturado Then
            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
        Else
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)
            mCONCEPTOS.Item("CRED").Total = TablaSubsidio.CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
        End If

        Return mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
    End Function

    ' Un 51 o 51A capturado (Cap1) reemplaza lo calculado y deja al otro en 0.
    Private Sub AplicaCapturasISR(ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        If mCONCEPTOS.Item("51").Capturado Then
            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
            mCONCEPTOS.Item("51A").Total = 0
        End If
        If mCONCEPTOS.Item("51A").Capturado Then
            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
            mCONCEPTOS.Item("51").Total = 0
        End If
    End Sub

End Module

End Namespace
