' Loads one company record from the company catalog into this edit form and then writes an audit
' entry describing what was loaded. TomaDatos locks the company key box and fetches the catalog
' through CLS_GENERAL.GetCatEmpresas. It picks the row whose cve153 equals the current key and
' copies each column into a textbox, combo, checkbox, time picker or numeric box, using a default
' wherever the column is null. It then builds _descripcionBITA from the controls' resulting state,
' not from the raw row, and passes it on through CreaBitacora.
Imports Espiritu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports System.Deployment.Application
Imports System.Security
Imports System.Security.Cryptography
Imports Nomina.Descrypt
Imports Nomina.AutoCompleteCombo
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits Form
#Region "FUNCIONES Y PROCEDIMIENTOS"

    ''' <summary>
    ''' Needs _cveempresa set before the call. The combos need their item lists loaded beforehand,
    ''' or the SelectedValue assignments below have nothing to select.
    ''' </summary>
    Private Sub TomaDatos()
        ' The key identifies the record being shown and logged, so it stays read-only while the
        ' rest of the form is filled.
        txtCveEmpresa.Enabled = False
        ' The key is upper-cased and trimmed here and in the filter on the next statement, so both
        ' the fetch and the row lookup use the same form of it.
        dtEMPRESAS = CLS_GENERAL.GetCatEmpresas(_cveempresa.ToUpper.Trim)

        ' If no row matches, the array is empty and the indexing on the next statement throws
        ' IndexOutOfRangeException before any control is touched.
        Dim drEmpresas() As DataRow = dtEMPRESAS.Select("cve153 = '" & _cveempresa.ToUpper.Trim & "'")
        ' If several rows share the key, only the first one returned by Select is used.
        Dim dr As DataRow = drEmpresas(0)
        With dr
            ' Every text field follows this pattern: a null column becomes an empty string, and
            ' anything else is passed through VB Trim, which turns the object into a string
            ' without outer spaces.
            txtCveEmpresa.Text = If(Not IsDBNull(.Item("cve153")), Trim(.Item("cve153")), "") 'Numero Empresa
            txtDescripcion.Text = If(Not IsDBNull(.Item("txt204")), Trim(.Item("txt204")), "")
            txtRfc.Text = If(Not IsDBNull(.Item("txt205")), Trim(.Item("txt205")), "")
            txtCalle.Text = If(Not IsDBNull(.Item("txt206")), Trim(.Item("txt206")), "")
            txtColonia.Text = If(Not IsDBNull(.Item("txt207")), Trim(.Item("txt207")), "")
            txtPoblacion.Text = If(Not IsDBNull(.Item("txt208")), Trim(.Item("txt208")), "")
            txtMunicipio.Text = If(Not IsDBNull(.Item("txt209")), Trim(.Item("txt209")), "")
            txtEstado.Text = If(Not IsDBNull(.Item("txt210")), Trim(.Item("txt210")), "")
            txtCp.Text = If(Not IsDBNull(.Item("txt211")), Trim(.Item("txt211")), "")
            txtTelefono1.Text = If(Not IsDBNull(.Item("txt212")), Trim(.Item("txt212")), "")
            txtTelefono2.Text = If(Not IsDBNull(.Item("txt213")), Trim(.Item("txt213")), "")
            txtTelefono3.Text = If(Not IsDBNull(.Item("txt214")), Trim(.Item("txt214")), "")
            txtRepresentante.Text = If(Not IsDBNull(.Item("REPRESENTANTE")), Trim(.Item("REPRESENTANTE")), "")
            txtOcupacion.Text = If(Not IsDBNull(.Item("OCUPACION")), Trim(.Item("OCUPACION")), "")
            txtRegFonacot.Text = If(Not IsDBNull(.Item("txt215")), Trim(.Item("txt215")), "")
            txtRegInfonavit.Text = If(Not IsDBNull(.Item("txt216")), Trim(.Item("txt216")), "")
            txtRegSiem.Text = If(Not IsDBNull(.Item("txt217")), Trim(.Item("txt217")), "")
            txtRegEstatal.Text = If(Not IsDBNull(.Item("txt218")), Trim(.Item("txt218")), "")

            ' A null column passes the integer 0, while a present value passes a trimmed string.
            ' Whether an item gets selected depends on the combo's value list holding a matching
            ' value.
            cmbPerfiles.SelectedValue = If(Not IsDBNull(.Item("clave_perfil")), Trim(.Item("clave_perfil")), 0)
            cmbBanco.SelectedValue = If(Not IsDBNull(.Item("banco")), Trim(.Item("banco")), 0)
            cmbGrupos.SelectedValue = If(Not IsDBNull(.Item("clave_grupo")), Trim(.Item("clave_grupo")), 0)

            txtClaveBanco.Text = If(Not IsDBNull(.Item("clave_banco")), Trim(.Item("clave_banco")), "")
            txtClaveSucursal.Text = If(Not IsDBNull(.Item("clave_sucursal")), Trim(.Item("clave_sucursal")), "")
            txtOficinaGestora.Text = If(Not IsDBNull(.Item("clave_gestora")), Trim(.Item("clave_gestora")), "")
            txtProdVales.Text = If(Not IsDBNull(.Item("clave_prod_vales")), Trim(.Item("clave_prod_vales")), "")
            txtSucursalKit.Text = If(Not IsDBNull(.Item("sucursal_kit")), Trim(.Item("sucursal_kit")), "")
            txtNumContrato.Text = If(Not IsDBNull(.Item("numero_contrato")), Trim(.Item("numero_contrato")), "")
            txtNumCliente.Text = If(Not IsDBNull(.Item("numero_cliente")), Trim(.Item("numero_cliente")), "")
            txtCuentaCargo.Text = If(Not IsDBNull(.Item("cuenta_cargo")), Trim(.Item("cuenta_cargo")), "")
            txtProdNomina.Text = If(Not IsDBNull(.Item("clave_prod_nomina")), Trim(.Item("clave_prod_nomina")), "")
            ' The box is checked only when the trimmed text is exactly "SI". A null column gives
            ' an empty string from ToString, so it leaves the box unchecked.
            chkPreferencia.Checked = IIf(Trim(.Item("preferencia").ToString) = "SI", True, False)

            txtCtaConcentradora.Text = If(Not IsDBNull(.Item("CUENTA_CONCENTRADORA")), Trim(.Item("CUENTA_CONCENTRADORA")), "")
            txtCtaIva.Text = If(Not IsDBNull(.Item("CUENTA_IVA")), Trim(.Item("CUENTA_IVA")), "")

            ' A null IVA shows "0" instead of an empty box, so the logged description carries
            ' "Iva: 0".
            txtiva.Text = If(Not IsDBNull(.Item("IVA")), Trim(.Item("IVA")), "0") 'IVA

            cmbBancoFA.SelectedValue = If(Not IsDBNull(.Item("banco_fa")), Trim(.Item("banco_fa")), 0)

            txtContratoFA.Text = If(Not IsDBNull(.Item("contrato_fa")), Trim(.Item("contrato_fa")), "")
            txtsubcontratoFA.Text = If(Not IsDBNull(.Item("subcontrato_fa")), Trim(.Item("subcontrato_fa")), "")

            txtNombreCorto.Text = If(Not IsDBNull(.Item("NOMBRE_CORTO")), Trim(.Item("NOMBRE_CORTO")), "")
            txtPrefijo.Text = If(Not IsDBNull(.Item("PREFIJO")), Trim(.Item("PREFIJO")), "")
            ' FindStringExact returns -1 when no item has exactly this text, and setting
            ' SelectedIndex to -1 clears the selection. A null column searches for an empty
            ' string, which matches only if the list holds an empty item.
            cmbReplica.SelectedIndex = cmbReplica.FindStringExact(.Item("REPLICA_CAT").ToString)

            ' Null origin and regime columns fall back to "IP" and "000".
            cmbOrigenRecursos.SelectedValue = If(Not IsDBNull(.Item("ORIGEN_RECURSO")), Trim(.Item("ORIGEN_RECURSO")), "IP") 'Origen del recurso
            cmbRegimenFiscal.SelectedValue = If(Not IsDBNull(.Item("REGIMEN_SAT")), Trim(.Item("REGIMEN_SAT")), "000") 'Regimen Fiscal

            ' The trimmed text is converted to Boolean by VB late binding, so "1" checks the box
            ' and "0" clears it. A null column yields 0, which means unchecked. The seven day
            ' boxes and the next two flags follow the same rule.
            chkAplicarCC.Checked = If(Not IsDBNull(.Item("CC_APLICA")), Trim(.Item("CC_APLICA")), 0)
            chkAplicaDiaSig.Checked = If(Not IsDBNull(.Item("CC_APLICADIASIG")), Trim(.Item("CC_APLICADIASIG")), 0)
            chkAplicaFinSem.Checked = If(Not IsDBNull(.Item("CC_APLICAFINSEM")), Trim(.Item("CC_APLICAFINSEM")), 0)
            chkLunCC.Checked = If(Not IsDBNull(.Item("CC_LUN")), Trim(.Item("CC_LUN")), 0)
            chkMarCC.Checked = If(Not IsDBNull(.Item("CC_MAR")), Trim(.Item("CC_MAR")), 0)
            chkMieCC.Checked = If(Not IsDBNull(.Item("CC_MIE")), Trim(.Item("CC_MIE")), 0)
            chkJueCC.Checked = If(Not IsDBNull(.Item("CC_JUE")), Trim(.Item("CC_JUE")), 0)
            chkVieCC.Checked = If(Not IsDBNull(.Item("CC_VIE")), Trim(.Item("CC_VIE")), 0)
            chkSabCC.Checked = If(Not IsDBNull(.Item("CC_SAB")), Trim(.Item("CC_SAB")), 0)
            chkDomCC.Checked = If(Not IsDBNull(.Item("CC_DOM")), Trim(.Item("CC_DOM")), 0)

            ' The stored text is converted to a Date. A null column falls back to Now, so the
            ' hours logged below are then the current time.
            dtpHoraInicio.Value = If(Not IsDBNull(.Item("CC_HORAINI")), Trim(.Item("CC_HORAINI")), Now)
            dtpHoraFinal.Value = If(Not IsDBNull(.Item("CC_HORAFIN")), Trim(.Item("CC_HORAFIN")), Now)

            ' Stored automatic-key flag; it also decides whether the two key options are editable
            ' once loading ends.
            chkClaveAuto.Checked = If(Not IsDBNull(.Item("CLAVE_AUTOMATICA")), Trim(.Item("CLAVE_AUTOMATICA")), 0)

            txtActividad.Text = If(Not IsDBNull(.Item("ACTIVIDAD")), Trim(.Item("ACTIVIDAD")), "")

            ' Unlike the preference flag, these comparisons use the raw text without trimming, so
            ' only exactly "SI" checks each box. A null column gives an empty string and leaves
            ' the box unchecked.
            chkAplicaCRP.Checked = IIf(.Item("APLICA_CRP").ToString = "SI", True, False)
            chkPrevisionFiscal.Checked = IIf(.Item("PS_FISCAL").ToString = "SI", True, False)
            chkAplicaUma.Checked = IIf(.Item("APLICA_UMA").ToString = "SI", True, False)
            chkSegmento.Checked = IIf(.Item("APLICA_SEGMENTO").ToString = "SI", True, False)
            chkAplicaEmpleados.Checked = IIf(.Item("APLICA_EMPLEADOS").ToString = "SI", True, False)
            chkAplicaDevISR.Checked = IIf(.Item("APLICA_DEV_ISR").ToString = "SI", True, False)
            chkAplicaCobroSUBS.Checked = IIf(.Item("APLICA_COBRO_SUBS").ToString = "SI", True, False)
            chkRespetarCve.Checked = IIf(.Item("RESPETA_CVETRAB").ToString = "SI", True, False)
            chkRellenar.Checked = IIf(.Item("CEROS_CVETRAB").ToString = "SI", True, False)
            ' A null digit count falls back to 6, which is also what the audit text reports as
            ' "Digitos: 6".
            NumDigitos.Value = If(Not IsDBNull(.Item("DIGITOS_CVETRAB")), Trim(.Item("DIGITOS_CVETRAB")), 6)
            ' Uses the same exact-text lookup as the replica combo: an unmatched value leaves
            ' nothing selected.
            cmbBloqBaja.SelectedIndex = cmbBloqBaja.FindStringExact(.Item("BLQBAJA").ToString)

            txtComMan.Text = If(Not IsDBNull(.Item("COMMAN")), Trim(.Item("COMMAN")), "0") 'Comision Manejo de Cuenta
        End With

        ' The zero-fill and keep-assigned-key options can only be changed while automatic keys are
        ' on. This runs after the load so it follows the stored flag.
        chkRellenar.Enabled = chkClaveAuto.Checked
        chkRespetarCve.Enabled = chkClaveAuto.Checked

        ' Operacion "A" is logged as ALTA and any other value as EDITAR. The description is
        ' rebuilt from scratch on each call because this first assignment replaces any earlier
        ' text.
        _descripcionBITA = "CATALOGO EMPRESAS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim & ", Descripcion: " & txtDescripcion.Text.Trim & ", RFC : " & txtRfc.Text.Trim
        _descripcionBITA &= ", Digitos: " & NumDigitos.Value.ToString
        _descripcionBITA &= ", Respetar Asignada: " & IIf(chkRespetarCve.Checked, "SI", "NO")
        _descripcionBITA &= ", Ceros Izquierda: " & IIf(chkRellenar.Checked, "SI", "NO")
        _descripcionBITA &= ", Representante : " & txtRepresentante.Text.Trim & ", Ocupacion : " & txtOcupacion.Text.Trim
        ' Convert.ToString turns a null SelectedValue into an empty string, so a combo with no
        ' selection is logged as "-" followed by its displayed text.
        _descripcionBITA &= ", Perfil : " & Convert.ToString(cmbPerfiles.SelectedValue).Trim & "-" & cmbPerfiles.Text.Trim
        _descripcionBITA &= ", Banco : " & Convert.ToString(cmbBanco.SelectedValue).Trim & "-" & cmbBanco.Text.Trim
        _descripcionBITA &= ", Grupo Empresa : " & Convert.ToString(cmbGrupos.SelectedValue).Trim & "-" & cmbGrupos.Text.Trim
        _descripcionBITA &= ", Clave Banco : " & txtClaveBanco.Text.Trim & ", Clave Sucursal : " & txtClaveSucursal.Text.Trim
        _descripcionBITA &= ", Oficina Gestora : " & txtOficinaGestora.Text.Trim & ", Prod. Vales : " & txtProdVales.Text.Trim
        _descripcionBITA &= ", Sucursal Kit : " & txtSucursalKit.Text.Trim & ", Num. Contrato : " & txtNumContrato.Text.Trim
        _descripcionBITA &= ", Num. Cliente : " & txtNumCliente.Text.Trim & ", Cuenta Cargo : " & txtCuentaCargo.Text.Trim
        _descripcionBITA &= ", Prod. Nomina : " & txtProdNomina.Text.Trim & ", Preferencia : " & IIf(chkPreferencia.Checked, "SI", "NO")
        _descripcionBITA &= ", CtaConcentradora: " & txtCtaConcentradora.Text.Trim
        _descripcionBITA &= ", CtaIva: " & txtCtaIva.Text.Trim
        ' The IVA text is logged as shown, which includes the "0" default for a null column.
        _descripcionBITA &= ",   Iva: " & txtiva.Text.Trim
        _descripcionBITA &= ", Banco FA : " & Convert.ToString(cmbBancoFA.SelectedValue).Trim & "-" & cmbBancoFA.Text.Trim
        _descripcionBITA &= ", Contrato FA : " & txtContratoFA.Text.Trim
        _descripcionBITA &= ", Sub-Contrato FA : " & txtsubcontratoFA.Text.Trim
        _descripcionBITA &= ", Nombre Corto : " & txtNombreCorto.Text.Trim
        _descripcionBITA &= ", Prefijo : " & txtPrefijo.Text.Trim

        ' Each schedule flag is written as SI or NO from the checkbox state, so a null column
        ' appears as NO.
        _descripcionBITA &= ", Aplicar Horario : " & IIf(chkAplicarCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Dia Sig. : " & IIf(chkAplicaDiaSig.Checked, "SI", "NO")
        _descripcionBITA &= ", Fin Sem. : " & IIf(chkAplicaFinSem.Checked, "SI", "NO")
        _descripcionBITA &= ", Lun : " & IIf(chkLunCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Mar : " & IIf(chkMarCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Mie : " & IIf(chkMieCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Jue : " & IIf(chkJueCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Vie : " & IIf(chkVieCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Sab : " & IIf(chkSabCC.Checked, "SI", "NO")
        _descripcionBITA &= ", Dom : " & IIf(chkDomCC.Checked, "SI", "NO")
        ' ToShortTimeString formats with the current culture, so the hour text depends on the
        ' machine's regional settings.
        _descripcionBITA &= ", Hr. Ini : " & dtpHoraInicio.Value.ToShortTimeString
        _descripcionBITA &= ", Hr. Fin : " & dtpHoraFinal.Value.ToShortTimeString

        _descripcionBITA &= ", Actividad : " & txtActividad.Text.Trim

        _descripcionBITA &= ", Origen Recurso : " & cmbOrigenRecursos.Text.Trim
        ' The selected value is concatenated directly; a null selection adds nothing after the
        ' label.
        _descripcionBITA &= ", Regimen Fiscal : " & cmbRegimenFiscal.SelectedValue

        ' These flags mirror the checkboxes set from the raw "SI" comparisons above.
        _descripcionBITA &= ", Aplica CRP : " & IIf(chkAplicaCRP.Checked, "SI", "NO")
        _descripcionBITA &= ", Prev. Fiscal : " & IIf(chkPrevisionFiscal.Checked, "SI", "NO")
        _descripcionBITA &= ", Aplica UMA : " & IIf(chkAplicaUma.Checked, "SI", "NO")
        _descripcionBITA &= ", Aplica Segmento : " & IIf(chkSegmento.Checked, "SI", "NO")
        _descripcionBITA &= ", Aplica Empleados : " & IIf(chkAplicaEmpleados.Checked, "SI", "NO")
        _descripcionBITA &= ", Aplica Dev ISR : " & IIf(chkAplicaDevISR.Checked, "SI", "NO")
        _descripcionBITA &= ", Aplica Cobro SUBS : " & IIf(chkAplicaCobroSUBS.Checked, "SI", "NO")
        ' Runs last so the entry holds the full description. It fires on every load, whatever the
        ' operation.
        CreaBitacora()
    End Sub

#End Region
End Class
End Namespace
