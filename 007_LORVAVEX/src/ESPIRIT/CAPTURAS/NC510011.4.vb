' Loads one payroll concept from the concept catalog and fills this edit form with its data.
' TomaDatos fetches the concept's rows through CLS_CONCEPTO using the key in cve_concepto, copies
' each column into a text box, combo or check box, and stores several raw column values in form
' fields. It then calls FiltraReferenciasSAT and StatusCombos and assembles an audit description.
' CreaBitacora runs last, once that description is complete.
Imports LORVAVEX.ESPIRIT.DATOS
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form
#Region "PROCEDIMIENTOS"
    ''' <summary>
    ''' Expects cve_concepto to be set before the call. Null columns fall back to defaults, such as
    ''' "" for text, "0" for amounts and "SI" or "NO" for flags. Tipo_pdc, Vigente, Frecuencia,
    ''' Reglamento, Finiquitos, Variabilidad, Saldos, Resta, Impresion, Totaliza and desglozar keep
    ''' the raw column codes, and the audit text reuses them.
    ''' </summary>
    Private Sub TomaDatos()
        Dim row As DataRow
        ' The key box is locked once a concept has been loaded, so the key shown always matches
        ' the row being edited.
        txtClave.Enabled = False
        ' The key is upper-cased and trimmed the same way for both the lookup and the filter
        ' below. The table is kept in the dtCONCEPTOS field rather than a local variable.
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosByConcepto(cve_concepto.ToUpper().Trim())
        Dim rows() As DataRow = dtCONCEPTOS.Select("CLAVE_CONCEPTO = '" & cve_concepto.ToUpper().Trim() & "'")

        ' At least one row must match the filter; if none does, rows(0) raises an exception before
        ' any control is filled.
        row = rows(0)

        txtClave.Text = If(Not IsDBNull(row("CLAVE_CONCEPTO")), Trim(row("CLAVE_CONCEPTO")), "")
            txtDescripcion.Text = If(Not IsDBNull(row("DESCRIPCION")), Trim(row("DESCRIPCION")), "")
            ' A null orden shows as 0. The value is not trimmed, unlike most text columns.
            txtOrden.Text = IIf(Not IsDBNull(row("orden")), row("orden"), 0)
            Tipo_pdc = If(Not IsDBNull(row("concepto_pdc")), Trim(row("concepto_pdc")), "P")
            ' Only deductions ("D") keep the negative-reference combo and GroupBox15 enabled.
            ' Nothing in this method turns them back on.
            If Tipo_pdc <> "D" Then
                cmbRefNeg.Enabled = False
                GroupBox15.Enabled = False
            End If
            Vigente = If(Not IsDBNull(row("estado")), Trim(row("estado")), "V")
            ' For the SI/NO style combos, index 1 means the affirmative value and index 0 the
            ' negative one. For example, estado "V" selects index 1 and any other code selects 0.
            cmbVigente.SelectedIndex = IIf(Vigente = "V", 1, 0)
            Frecuencia = If(Not IsDBNull(row("frecuencia")), Trim(row("frecuencia")), "A")
            ' A null reglamento becomes the number 0; the audit line later turns it into text with
            ' CStr.
            Reglamento = IIf(Not IsDBNull(row("reglamento")), Trim(row("reglamento").ToString()), 0)
            Finiquitos = If(Not IsDBNull(row("finiquito")), Trim(row("finiquito")), "SI")
            cmbFiniquitos.SelectedIndex = IIf(Finiquitos = "SI", 1, 0)
            Variabilidad = If(Not IsDBNull(row("variabilidad")), Trim(row("variabilidad")), "SI")
            cmbVariabilidad.SelectedIndex = IIf(Variabilidad = "SI", 1, 0)
            txtCap1.Text = If(Not IsDBNull(row("texto_cap1")), Trim(row("texto_cap1")), "")
            txtCap2.Text = If(Not IsDBNull(row("texto_cap2")), Trim(row("texto_cap2")), "")
            txtCap3.Text = If(Not IsDBNull(row("texto_cap3")), Trim(row("texto_cap3")), "")
            txtTopeCap1.Text = If(Not IsDBNull(row("TopeCap1")), Trim(row("TopeCap1")), "0")
            txtTopeCap2.Text = If(Not IsDBNull(row("TopeCap2")), Trim(row("TopeCap2")), "0")
            txtTopeCap3.Text = If(Not IsDBNull(row("TopeCap3")), Trim(row("TopeCap3")), "0")
            Saldos = If(Not IsDBNull(row("saldos")), Trim(row("saldos")), "NO")
            cmbAplicaSaldos.SelectedIndex = IIf(Saldos = "SI", 1, 0)
            Resta = If(Not IsDBNull(row("resta")), Trim(row("resta")), "NO")
            ' This mapping is the reverse of the others: resta "SI" selects index 0 and anything
            ' else selects index 1.
            cmbOperacion.SelectedIndex = IIf(Resta = "SI", 0, 1)
            txtCargo.Text = If(Not IsDBNull(row("cta_cargo")), Trim(row("cta_cargo")), "")
            txtCredito.Text = If(Not IsDBNull(row("cta_abono")), Trim(row("cta_abono")), "")
            txtEXpesos.Text = IIf(Not IsDBNull(row("ex_pesos")), row("ex_pesos"), "0")
            txtEXsm.Text = IIf(Not IsDBNull(row("ex_sm")), row("ex_sm"), "0")
            Impresion = If(Not IsDBNull(row("impresion")), Trim(row("impresion")), "SI")
            cmbImpresion.SelectedIndex = IIf(Impresion = "SI", 1, 0)
            Totaliza = If(Not IsDBNull(row("totaliza")), Trim(row("totaliza")), "SI")
            cmbTotaliza.SelectedIndex = IIf(Totaliza = "SI", 1, 0)
            ' aplica_finiquito and EGPGrupo hold combo positions, not text. A null
            ' aplica_finiquito selects index 3.
            cmbAplicaFiniquito.SelectedIndex = IIf(Not IsDBNull(row("aplica_finiquito")), row("aplica_finiquito"), 3)
            cmbEGPGrupo.SelectedIndex = IIf(Not IsDBNull(row("EGPGrupo")), row("EGPGrupo"), 0)
            ' FindStringExact returns -1 when no item matches, so an unknown value leaves the
            ' combo with no selection instead of keeping an old one.
            cmbAplicaPSN.SelectedIndex = cmbAplicaPSN.FindStringExact(row("APLICA_PSN").Trim.ToUpper)
            cmbAplicaIETU.SelectedIndex = cmbAplicaIETU.FindStringExact(row("APLICA_IETU").Trim.ToUpper)
            txtRefCruzada.Text = IIf(Not IsDBNull(row("REF_CRUZADA")), row("REF_CRUZADA"), "")
            cmbMostrarCapturas.SelectedIndex = cmbMostrarCapturas.FindStringExact(row("CAPTURAS_CEROS").Trim.ToUpper)
            Dim ApPoliza As String = IIf(Not IsDBNull(row("APLICA_POLIZA")), row("APLICA_POLIZA"), "NO")
            chkAplicaPoliza.Checked = IIf(ApPoliza = "SI", True, False)
            Dim AplicaDepto As String = IIf(Not IsDBNull(row("APLICA_DEPTO")), row("APLICA_DEPTO"), "NO")
            chkAplicaDepto.Checked = IIf(AplicaDepto = "SI", True, False)
            txtAuxiliar1.Text = IIf(Not IsDBNull(row("AUXILIAR1")), row("AUXILIAR1"), "")
            txtAuxiliar2.Text = IIf(Not IsDBNull(row("AUXILIAR2")), row("AUXILIAR2"), "")
            cmbRefNeg.SelectedValue = row("REF_NEG").Trim.ToUpper()

            ' Maps the type code to a position: "P" selects 0, "D" selects 1, and any other code
            ' selects 2.
            If Tipo_pdc.Trim = "P" Then
                cmbTipo.SelectedIndex = 0
            Else
                If Tipo_pdc.Trim = "D" Then
                    cmbTipo.SelectedIndex = 1
                Else
                    cmbTipo.SelectedIndex = 2
                End If
            End If

            ' Runs after cmbTipo has been set and before the SAT reference is assigned, so the
            ' stored reference is applied to whatever list this call leaves.
            FiltraReferenciasSAT()
        cmbReferenciaSAT.SelectedValue = row("REFERENCIA_SAT").Trim.ToUpper()

            ' Codes "A" through "E" select positions 0 through 4. Any other code leaves
            ' cmbFrecuencia's current selection unchanged.
            If Frecuencia.Trim = "A" Then
                cmbFrecuencia.SelectedIndex = 0
            Else
                If Frecuencia.Trim = "B" Then
                    cmbFrecuencia.SelectedIndex = 1
                Else
                    If Frecuencia.Trim = "C" Then
                        cmbFrecuencia.SelectedIndex = 2
                    Else
                        If Frecuencia.Trim = "D" Then
                            cmbFrecuencia.SelectedIndex = 3
                        Else
                            If Frecuencia.Trim = "E" Then
                                cmbFrecuencia.SelectedIndex = 4
                            End If
                        End If
                    End If
                End If
            End If

            ' The section combo is matched by SelectedValue, not by position, and a null value
            ' falls back to 0.
            cmbSeccionMELRETIX.SelectedValue = IIf(Not IsDBNull(row("RENGLONDEM")), row("RENGLONDEM"), 0)
            ' RUBRODEM "G" selects index 0 and any other code selects 1. GTOAUSE "NO" selects
            ' index 0 and anything else selects 1.
            cmbRubro.SelectedIndex = IIf(row("RUBRODEM") = "G", 0, 1)
            cmbGastosAuse.SelectedIndex = IIf(row("GTOAUSE") = "NO", 0, 1)
            cmbAplicaNomina.SelectedIndex = cmbAplicaNomina.FindStringExact(row("APLICAR_NOMINA").Trim.ToUpper)
            cmbAplicaPtu.SelectedIndex = cmbAplicaPtu.FindStringExact(row("APLICAR_PTU").Trim.ToUpper)
            cmbAplicaAguinaldo.SelectedIndex = cmbAplicaAguinaldo.FindStringExact(row("APLICAR_AGUINALDO").Trim.ToUpper)
            cmbAplicaFondoAhorro.SelectedIndex = cmbAplicaFondoAhorro.FindStringExact(row("APLICAR_FONDOAHORRO").Trim.ToUpper)
            cmbAplicaEspecial.SelectedIndex = cmbAplicaEspecial.FindStringExact(row("APLICAR_ESPECIAL").Trim.ToUpper)
            cmbExentoUma.SelectedIndex = cmbExentoUma.FindStringExact(row("EXENTO_UMA").Trim.ToUpper)
        cmbAplicaCont.SelectedIndex = cmbAplicaCont.FindStringExact(row("APLICA_CONTINGENCIA").Trim.ToUpper)
        cmbAplicaEspecial2.SelectedIndex = cmbAplicaEspecial2.FindStringExact(row("APLICA_ESPECIAL2").Trim.ToUpper)
            cmbRecNom.SelectedIndex = cmbRecNom.FindStringExact(row("REC_NOM").Trim.ToUpper)
            cmbRecPA.SelectedIndex = cmbRecPA.FindStringExact(row("REC_PA").Trim.ToUpper)
            cmbRecSIN.SelectedIndex = cmbRecSIN.FindStringExact(row("REC_SIN").Trim.ToUpper)
            cmbCategoria.SelectedIndex = cmbCategoria.FindStringExact(row("CATEGORIA").Trim.ToUpper)
            desglozar = If(Not IsDBNull(row("DESGLOZAR")), Trim(row("DESGLOZAR")), "NO")
            ' The 1 or 0 from IIf is converted to Boolean, so "SI" checks the box and any other
            ' value clears it.
            chkDesglozar.Checked = IIf(desglozar = "SI", 1, 0)
        txtCriterio.Text = If(Not IsDBNull(row("CRITERIO_CALCULO")), Trim(row("CRITERIO_CALCULO")), "")
        cmbClase.SelectedIndex = cmbClase.FindStringExact(row("CLASE").Trim.ToUpper)
            cmbPSFiscal.SelectedIndex = cmbPSFiscal.FindStringExact(row("PS_FISCAL").Trim.ToUpper)
            cmbAplicaUMA.SelectedIndex = cmbAplicaUMA.FindStringExact(row("APLICA_UMA").Trim.ToUpper)
        ' SEGMENTO_FINIQUITO is used directly as a combo position.
        cmbSegmento.SelectedIndex = row("SEGMENTO_FINIQUITO")
        ' AT_NOM and AT_FIN are also reversed: "SI" selects index 0.
        cmbAtnom.SelectedIndex = IIf(row("AT_NOM") = "SI", 0, 1)
        cmbAtfin.SelectedIndex = IIf(row("AT_FIN") = "SI", 0, 1)
        ' Runs after every combo has been loaded, so it works from the final selections.
        StatusCombos()

        ' Operacion "A" is logged as ALTA; every other code is logged as EDITAR.
        _descripcionBITA = "CATALOGO CONCEPTOS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Concepto: " + txtClave.Text.Trim + "-" + txtDescripcion.Text.Trim
            _descripcionBITA += ", Orden: " + txtOrden.Text.Trim

            ' Some entries use the stored raw codes, such as Tipo "D". Others use the combo's
            ' display text, so the log mixes codes and captions.
            _descripcionBITA += ", Tipo: " + Tipo_pdc.Trim
            _descripcionBITA += ", Vigente: " + Vigente.Trim
            _descripcionBITA += ", Frecuencia: " + Frecuencia.Trim

            _descripcionBITA += ", Reglamento: " + CStr(Reglamento)

            _descripcionBITA += ", Finiquitos: " + Finiquitos.Trim
            _descripcionBITA += ", Variabilidad: " + Variabilidad.Trim

            _descripcionBITA += ", CAP1: " + txtCap1.Text.Trim
            _descripcionBITA += ", CAP2: " + txtCap2.Text.Trim
            _descripcionBITA += ", CAP3: " + txtCap3.Text.Trim

            _descripcionBITA += ", Saldos: " + Saldos.Trim
            _descripcionBITA += ", Resta: " + Resta.Trim
            _descripcionBITA += ", CTA de Cargo: " + txtCargo.Text.Trim
            _descripcionBITA += ", CTA de Credito: " + txtCredito.Text.Trim
            _descripcionBITA += ", Exento Pesos: " + txtEXpesos.Text.Trim
            _descripcionBITA += ", Exento SM: " + txtEXsm.Text.Trim

            _descripcionBITA += ", Impresion: " + Impresion.Trim
            _descripcionBITA += ", Totaliza: " + Totaliza.Trim

            _descripcionBITA += ", Aplica Finiquito: " + cmbAplicaFiniquito.Text.Trim
            _descripcionBITA += ", EGPGrupo: " + cmbEGPGrupo.Text.Trim
            _descripcionBITA += ", MELRETIX Rubro: " + cmbRubro.Text.Trim
            _descripcionBITA += ", Gastos Ause: " + cmbGastosAuse.Text.Trim
            _descripcionBITA += ", Aplica PSN: " + cmbAplicaPSN.Text.Trim
            _descripcionBITA += ", Aplica IETU: " + cmbAplicaIETU.Text.Trim
            _descripcionBITA += ", Ref Cruzada: " + txtRefCruzada.Text.Trim
            _descripcionBITA += ", Mostrar Capturas Ceros: " + cmbMostrarCapturas.Text.Trim
        _descripcionBITA += ", Referencia SAT: " + cmbReferenciaSAT.Text.Trim
            ' ApPoliza and AplicaDepto are the raw column values ("NO" when null), not the check
            ' box states.
            _descripcionBITA += ", AplicaPoliza: " + ApPoliza.Trim
            _descripcionBITA += ", Aplica Nomina: " + cmbAplicaNomina.Text.Trim
            _descripcionBITA += ", Aplica Ptu: " + cmbAplicaPtu.Text.Trim
            _descripcionBITA += ", Aplica Aguinaldo: " + cmbAplicaAguinaldo.Text.Trim
            _descripcionBITA += ", Aplica FondoAhorro: " + cmbAplicaFondoAhorro.Text.Trim
            _descripcionBITA += ", Aplica Especial: " + cmbAplicaEspecial.Text.Trim
            _descripcionBITA += ", Aplica Depto.: " + AplicaDepto

        _descripcionBITA += ", desglozar : " + desglozar.Trim
        _descripcionBITA += ", Clase : " + cmbClase.Text.Trim
        _descripcionBITA += ", PS Fiscal : " + cmbPSFiscal.Text.Trim
        _descripcionBITA += ", Aplica UMA: " + cmbAplicaUMA.Text.Trim
        _descripcionBITA += ", Exento UMA: " + cmbExentoUma.Text.Trim
        _descripcionBITA += ", Tope Cap1: " + txtTopeCap1.Text.Trim
        _descripcionBITA += ", Tope Cap2: " + txtTopeCap2.Text.Trim
        _descripcionBITA += ", Tope Cap3: " + txtTopeCap3.Text.Trim
        _descripcionBITA += ", Segmento: " + cmbSegmento.Text.Trim
        _descripcionBITA += ", At nom : " + cmbAtnom.Text.Trim
        _descripcionBITA += ", At fin : " + cmbAtfin.Text.Trim

        ' Called only after _descripcionBITA has been fully assembled, so the audit entry
        ' describes the concept exactly as loaded.
        CreaBitacora()

    End Sub
#End Region
End Class
End Namespace
