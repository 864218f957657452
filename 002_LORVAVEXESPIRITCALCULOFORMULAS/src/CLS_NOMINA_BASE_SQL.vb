' Runs several kinds of payroll calculation, each driven by a list of calculation concepts that
' come from the business layer for one calculation type. Each public entry point fetches its
' concept list and passes it to ProcesarCalculo. ProcesarCalculo first saves a worker calculation
' record, filled from the worker object and, depending on a global parameter, from counts of
' absence rows in global DataTables. It then runs one stored procedure per concept and writes the
' results back into both the in-memory concept collection and the saved concept rows. Every method
' catches its exceptions and shows them in a message box without rethrowing, so callers get no
' failure signal.
Imports System.Windows.Forms

''' <summary>
''' The five entry points have the same shape and differ only in the eTipoCalculo value they
''' request. The Nomina entry point is the only one that also calls ResetCalculo.
''' </summary>
Public Class CLS_NOMINA_BASE_SQL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for the regular payroll run. It loads the Nomina concepts and hands them to
    ''' ProcesarCalculo together with the caller's worker, period and collections.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            Dim ConceptosCalculoDAL As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL
            Dim mConceptosCalculo As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            ' Only this entry point calls ResetCalculo before fetching concepts. The Aguinaldo,
            ' FondoDeAhorro, PeriodoEspecial and PTU paths load their concepts without it.
            ConceptosCalculoDAL.ResetCalculo()
            ' The empty list created above is replaced by the returned one. The order of this list
            ' is the order in which ProcesarCalculo runs the stored procedures.
            mConceptosCalculo = ConceptosCalculoDAL.GetConceptosCalculo(EntityObjects.CLS_TipoCalculoInfo.eTipoCalculo.Nomina)

            ' ProcesarCalculo traps its own exceptions, so this handler only sees failures from
            ' creating the business object or loading the concepts.
            ProcesarCalculo(mConceptosCalculo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoNomina : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the payroll entry point, but it requests the Aguinaldo concepts and skips the
    ''' reset.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            Dim ConceptosCalculoDAL As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL
            Dim mConceptosCalculo As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            mConceptosCalculo = ConceptosCalculoDAL.GetConceptosCalculo(EntityObjects.CLS_TipoCalculoInfo.eTipoCalculo.Aguinaldo)

            ProcesarCalculo(mConceptosCalculo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow, requesting the FondoDeAhorro concepts, with no reset.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            Dim ConceptosCalculoDAL As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL
            Dim mConceptosCalculo As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            mConceptosCalculo = ConceptosCalculoDAL.GetConceptosCalculo(EntityObjects.CLS_TipoCalculoInfo.eTipoCalculo.FondoDeAhorro)

            ProcesarCalculo(mConceptosCalculo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow, requesting the PeriodoEspecial concepts, with no reset.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            Dim ConceptosCalculoDAL As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL
            Dim mConceptosCalculo As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            mConceptosCalculo = ConceptosCalculoDAL.GetConceptosCalculo(EntityObjects.CLS_TipoCalculoInfo.eTipoCalculo.PeriodoEspecial)

            ProcesarCalculo(mConceptosCalculo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow, requesting the PTU concepts, with no reset.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            Dim ConceptosCalculoDAL As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL
            Dim mConceptosCalculo As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            mConceptosCalculo = ConceptosCalculoDAL.GetConceptosCalculo(EntityObjects.CLS_TipoCalculoInfo.eTipoCalculo.PTU)

            ProcesarCalculo(mConceptosCalculo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared worker for every entry point. The worker record is saved first, and then each
    ''' concept's stored procedure runs in list order. Results are stored on mCONCEPTOS, which the
    ''' caller passed in, so the caller sees the computed amounts after this returns.
    ''' </summary>
    Public Sub ProcesarCalculo(ByVal ConceptosCalculoInfo As List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo), ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the error message can name the procedure that was running
        ' when the failure happened.
        Dim nameProcedure As String = ""
        Try
            Dim TrabajadoresDAL As New GarreVel.BusinessLayer.CLS_TrabajadoresCalculoBAL
            Dim TrabajadorInfo As New GarreVel.EntityObjects.CLS_TrabajadoresCalculoInfo
            ' Loads the existing calculation record by trimmed worker key. Most fields are then
            ' overwritten from mTRABAJADOR, so the loaded values matter only for fields not
            ' assigned below.
            TrabajadorInfo = TrabajadoresDAL.GetEntityObject(mTRABAJADOR.Clave.Trim)

            TrabajadorInfo.Clave = mTRABAJADOR.Clave.Trim
            TrabajadorInfo.ClaveCompania = mTRABAJADOR.ClaveCompania.Trim
            TrabajadorInfo.ClaveSucursal = mTRABAJADOR.ClaveSucursal.Trim
            ' Dates whose year is 1900 or earlier, including an unset Date with year 1, are stored
            ' as 1900-01-01. For example, a FechaUltimoMov of 1900-06-15 is also replaced, because
            ' the test is strictly greater than 1900.
            TrabajadorInfo.FechaUltimoMov = If(mTRABAJADOR.FechaUltimoMov.Year > 1900, mTRABAJADOR.FechaUltimoMov, "1900-01-01")
            TrabajadorInfo.ClaveTipoNomina = mTRABAJADOR.ClaveTipoNomina.Trim
            TrabajadorInfo.DiasTrabajados = mTRABAJADOR.DiasTrabajados
            TrabajadorInfo.TipoTrabajador = mTRABAJADOR.TipoTrabajador.Trim
            TrabajadorInfo.SueldoIntegrado = mTRABAJADOR.SueldoIntegrado
            TrabajadorInfo.SueldoDiario = mTRABAJADOR.SueldoDiario
            TrabajadorInfo.CategoriaFactor = mTRABAJADOR.CategoriaFactor.Trim
            TrabajadorInfo.DiasMovimiento = mTRABAJADOR.DiasMovimiento
            TrabajadorInfo.SalarioAnterior = mTRABAJADOR.SalarioAnterior
            TrabajadorInfo.ClaveDepartamento = mTRABAJADOR.ClaveDepartamento.Trim
            TrabajadorInfo.ClavePuesto = mTRABAJADOR.ClavePuesto.Trim
            TrabajadorInfo.Descanso1 = mTRABAJADOR.Descanso1.Trim
            TrabajadorInfo.f_pvaca = mTRABAJADOR.f_pvaca
            TrabajadorInfo.FechaIngreso = If(mTRABAJADOR.FechaIngreso.Year > 1900, mTRABAJADOR.FechaIngreso, "1900-01-01")
            TrabajadorInfo.FechaAlta = If(mTRABAJADOR.FechaAlta.Year > 1900, mTRABAJADOR.FechaAlta, "1900-01-01")
            TrabajadorInfo.f_vaca = mTRABAJADOR.f_vaca
            TrabajadorInfo.Aplica_Uma = mTRABAJADOR.Aplica_Uma.Trim
            TrabajadorInfo.FechaIniciaCredito = If(mTRABAJADOR.FechaIniciaCredito.Year > 1900, mTRABAJADOR.FechaIniciaCredito, "1900-01-01")
            TrabajadorInfo.FechaOtorgamiento = If(mTRABAJADOR.FechaOtorgamiento.Year > 1900, mTRABAJADOR.FechaOtorgamiento, "1900-01-01")
            TrabajadorInfo.ValorCredito = mTRABAJADOR.ValorCredito
            TrabajadorInfo.TipoFactor = mTRABAJADOR.TipoFactor.Trim
            ' Stored as 1 or 0 rather than a Boolean. The check uses the period's FechaInicial and
            ' FechaFinal, not the cut-off dates.
            TrabajadorInfo.MovimientoEnPeriodoActual = If(mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal), 1, 0)

            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objPeriodo As CLS_PERIODO = mPERIODO

            'primero Actualizar el registro de trabajador con los datosde incidencias
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial, FechaFinal As Date
                ' TipoCorteAusentismo "A" counts absences over the period's cut-off window. Any
                ' other value uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = objPeriodo.FechaCorteInicial
                    FechaFinal = objPeriodo.FechaCorteFinal
                Else
                    FechaInicial = objPeriodo.FechaInicial
                    FechaFinal = objPeriodo.FechaFinal
                End If
                ' A last movement inside the window moves the start forward. For example, with a
                ' window of 01/03–15/03 and a last movement on 08/03, only rows from 08/03 to
                ' 15/03 are counted.
                If objTRABAJADOR.FechaUltimoMov >= FechaInicial And objTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = objTRABAJADOR.FechaUltimoMov

                Dim strFiltro As String
                ' Each count is the number of DataTable rows that match the worker key, the date
                ' range and the type, so one row counts as one day. The date bounds are written
                ' into the filter as dd/MM/yyyy text.
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                ' gdtFALTAS supplies types F, O, P, R and S. gdtAUSENTISMOSc supplies PP, C, D and
                ' X.
                TrabajadorInfo.DIASF = gdtFALTAS.Select(strFiltro).Length

                'Buscar Permisos con goce de sueldo
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                TrabajadorInfo.DPXP = gdtAUSENTISMOSc.Select(strFiltro).Length
                'Buscar Incapacidades con goce de sueldo
                strFiltro = "(CLAVE_TRABAJADOR='" & objTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                TrabajadorInfo.DINCAP = gdtINCAPACIDADES.Select(strFiltro).Length

                'Buscar Incapacidades con goce de sueldo
                strFiltro = "(CLAVE_TRABAJADOR='" & objTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                TrabajadorInfo.DIASM = gdtINCAPACIDADES.Select(strFiltro).Length

                'Buscar Incapacidades con goce de sueldo
                strFiltro = "(CLAVE_TRABAJADOR='" & objTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                TrabajadorInfo.DIAST = gdtINCAPACIDADES.Select(strFiltro).Length

                'Buscar Otros Permisos sin goce de sueldo
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                TrabajadorInfo.DIASO = gdtFALTAS.Select(strFiltro).Length
                'Buscar permisos por paternidad
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                TrabajadorInfo.DIASP = gdtFALTAS.Select(strFiltro).Length
                'Buscar otros permisos
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                TrabajadorInfo.DIASR = gdtFALTAS.Select(strFiltro).Length
                'Buscar suspensiones
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                TrabajadorInfo.DIASS = gdtFALTAS.Select(strFiltro).Length
                'Buscar comision del periodo
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                TrabajadorInfo.DIASC = gdtAUSENTISMOSc.Select(strFiltro).Length
                'Buscar dia descanso periodo
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                TrabajadorInfo.DDESC = gdtAUSENTISMOSc.Select(strFiltro).Length
                'Buscar dia domingo periodo
                strFiltro = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                TrabajadorInfo.DIASX = gdtAUSENTISMOSc.Select(strFiltro).Length

                'Buscar Vacaciones del periodo
                strFiltro = "(CLAVE_TRABAJADOR='" & objTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                ' Vacations come from gdtVACACIONES and are matched on CLAVE_AUSENTISMO instead of
                ' tipo.
                TrabajadorInfo.DVAC = gdtVACACIONES.Select(strFiltro).Length

            End If
            ' The record is saved whatever the PagoVigencia setting, and it is saved before any
            ' stored procedure in the loop runs.
            TrabajadoresDAL.Save(TrabajadorInfo)

            Dim ConceptosCalculoDAL As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL

            ' Each concept runs its own stored procedure. Because the Catch sits outside the loop,
            ' one failure stops all remaining concepts, while concepts already processed stay
            ' saved.
            For Each ConceptoCalculoInfo As GarreVel.EntityObjects.CLS_ConceptosCalculoInfo In ConceptosCalculoInfo

                Dim SP As New CONSOFT.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ProceduresDbInfo
                Dim ProceduresDAL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
                Dim oProgramParametersBAL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL

                ' The procedure metadata is looked up by the concept's IdProcedimiento. Only its
                ' Name is used, to build the procedure name.
                SP = ProceduresDAL.GetEntityObjects(ConceptoCalculoInfo.IdProcedimiento)

                Dim arguments_in As New Hashtable
                Dim arguments_out As New Hashtable

                arguments_in.Add("@E", ConceptoCalculoInfo.Clave)
                arguments_in.Add("@T", mTRABAJADOR.Clave.ToString.Trim)
                arguments_in.Add("@P", mPERIODO.Clave.ToString.Trim)
                ' @ISCAP is "1" when the matching concept in mCONCEPTOS is flagged Capturado, and
                ' "0" otherwise. The collection is indexed by the concept's Clave.
                arguments_in.Add("@ISCAP", If(mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Capturado = True, "1", "0"))

                ' These six keys name the output parameters that are read back after the call,
                ' each seeded with 0.
                arguments_out.Add("@CAP1", 0)
                arguments_out.Add("@CAP2", 0)
                arguments_out.Add("@CAP3", 0)
                arguments_out.Add("@TOTAL", 0)
                arguments_out.Add("@EXENTO", 0)
                arguments_out.Add("@GRAVADO", 0)

                ' Lets the window process pending messages between procedure calls, so the
                ' interface keeps responding during a long run.
                System.Windows.Forms.Application.DoEvents()
                ' Set before execution so that the error message names the failing procedure. For
                ' example, a Name of ISR gives usp_ISR.
                nameProcedure = String.Format("usp_{0}", SP.Name)

                ' Runs against the system connection string with the concept, worker and period
                ' keys as inputs.
                PROCNASA.DataAccess.SqlHelper.ExecuteStoredProcedure(nameProcedure, arguments_in, arguments_out, PROCNASA.[GLOBAL].CONFIG.SystemConnectionString, 0)

                ' A DBNull output is stored as "0", so a procedure that leaves an output unset
                ' yields zero rather than an error here.
                mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Cap1 = If(IsDBNull(arguments_out("@CAP1")), "0", arguments_out("@CAP1"))
                mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Cap2 = If(IsDBNull(arguments_out("@CAP2")), "0", arguments_out("@CAP2"))
                mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Cap3 = If(IsDBNull(arguments_out("@CAP3")), "0", arguments_out("@CAP3"))
                mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Total = If(IsDBNull(arguments_out("@TOTAL")), "0", arguments_out("@TOTAL"))
                mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Exento = If(IsDBNull(arguments_out("@EXENTO")), "0", arguments_out("@EXENTO"))
                mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Gravado = If(IsDBNull(arguments_out("@GRAVADO")), "0", arguments_out("@GRAVADO"))

                ' Only Cap1–Cap3 and Total are copied onto the concept row before saving. Exento
                ' and Gravado stay only on mCONCEPTOS.
                ConceptoCalculoInfo.Cap1 = mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Cap1
                ConceptoCalculoInfo.Cap2 = mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Cap2
                ConceptoCalculoInfo.Cap3 = mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Cap3
                ConceptoCalculoInfo.Total = mCONCEPTOS.Item(ConceptoCalculoInfo.Clave).Total

                ' Each concept is saved as soon as it is computed, not in one batch at the end.
                ConceptosCalculoDAL.Save(ConceptoCalculoInfo)

            Next

        Catch ex As Exception
            ' Shows the procedure name and the exception text. The caller is not told of the
            ' failure.
            MessageBox.Show(String.Format("Favor de revisar el calculo del StoreProcedure : {0} ", nameProcedure) & ex.Message)
        End Try

    End Sub
End Class
