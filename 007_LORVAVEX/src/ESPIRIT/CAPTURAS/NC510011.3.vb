' Sets up a capture form when it loads: the version text goes to the status panel, a new
' CLS_CONCEPTO is created, and the form is shown before its controls are filled.
' SetCatalogosGenerales then picks a default entry in every combo box and binds two of them to
' catalog tables. It finishes with FiltraReferenciasSAT, and calls TomaDatos too when Operacion is
' "E".
Imports System.Data.SqlClient
Imports LORVAVEX.Data
Imports LORVAVEX.Data.FISCAL
Imports LORVAVEX.BO.NOMINA

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form


    Private Sub NC510011_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            Dim sDerechos As String
            sDerechos = My.Application.Info.Copyright.ToString.Trim
            Dim sVersion As String
            sVersion = "21.2.10.1840"

            'DATOS DE ESTA VERSION
            sbpMensaje.Text = sVersion.Trim


            mCONCEPTO = New CLS_CONCEPTO
            ' The form is shown before the focus call further down, because a control that is not
            ' yet visible cannot take the focus.
            Me.Show()
            Call SetCatalogosGenerales()
            txtClave.Focus()
            ' This line runs only when every earlier step succeeded; any exception skips it and is
            ' reported in a message box that starts with the handler's name.
            lcontinua = True


        Catch ex As Exception
            MessageBox.Show("NC510011_Load : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()

        ' Reglamento must be set here because cmbCalculoISPT's default index comes from it.
        Reglamento = 0
        cmbTipo.SelectedIndex = 0
        cmbVigente.SelectedIndex = 1
        cmbFrecuencia.SelectedIndex = 0
        cmbTotaliza.SelectedIndex = 1
        cmbAplicaSaldos.SelectedIndex = 0
        cmbFiniquitos.SelectedIndex = 1
        cmbCalculoISPT.SelectedIndex = Reglamento
        cmbVariabilidad.SelectedIndex = 1
        cmbOperacion.SelectedIndex = 0
        cmbImpresion.SelectedIndex = 1
        cmbAplicaFiniquito.SelectedIndex = 0
        cmbEGPGrupo.SelectedIndex = 0
        cmbGastosAuse.SelectedIndex = 0
        cmbAplicaPSN.SelectedIndex = 0
        cmbAplicaIETU.SelectedIndex = 0
        cmbMostrarCapturas.SelectedIndex = 0
        cmbAplicaNomina.SelectedIndex = 1
        cmbAplicaPtu.SelectedIndex = 1
        cmbAplicaAguinaldo.SelectedIndex = 1
        cmbAplicaFondoAhorro.SelectedIndex = 1
        cmbAplicaEspecial.SelectedIndex = 1
        cmbAplicaUMA.SelectedIndex = 0
        cmbExentoUma.SelectedIndex = 0
        txtRefCruzada.Text = ""
        cmbRecNom.SelectedIndex = 1
        cmbRecPA.SelectedIndex = 0
        cmbRecSIN.SelectedIndex = 0
        cmbCategoria.SelectedIndex = 0
        chkDesglozar.Checked = False
        cmbClase.SelectedIndex = 0
        cmbPSFiscal.SelectedIndex = 0
        cmbSegmento.SelectedIndex = 0
        cmbAtnom.SelectedIndex = 0
        cmbAtfin.SelectedIndex = 0

        ' Setting SelectedIndex to 0 on the bound combos needs each catalog table to have at least
        ' one row; on an empty table it throws.
        dtRENGLONESDEM = CLS_GENERAL.GetCatalogoRenglonesMELRETIX
        cmbSeccionMELRETIX.DataSource = dtRENGLONESDEM
        cmbSeccionMELRETIX.DisplayMember = "descripcion"
        cmbSeccionMELRETIX.ValueMember = "renglon"
        cmbSeccionMELRETIX.SelectedIndex = 0

        dtrefneg = CLS_CATALOGOS.GetConceptosAjustes("P")
        cmbRefNeg.DataSource = dtrefneg
        cmbRefNeg.DisplayMember = "CVE_DES"
        cmbRefNeg.ValueMember = "CVE_CON"
        cmbRefNeg.SelectedIndex = 0

        cmbRubro.SelectedIndex = 0
        chkAplicaPoliza.Checked = False

        FiltraReferenciasSAT()


        ' The defaults are already in place, so in "E" mode TomaDatos's values are applied over
        ' them.
        If Operacion = "E" Then
            TomaDatos()
        End If

    End Sub

End Class
End Namespace
