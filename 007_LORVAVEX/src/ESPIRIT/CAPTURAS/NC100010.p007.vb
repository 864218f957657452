' NC100010 (ABC de trabajadores): los miembros que las demás piezas del formulario llaman y el primer commit no trae.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010

    ''' <summary>
    ''' Ayuda (F4 o doble clic) del turno actual sobre el catálogo de turnos.
    ''' </summary>
    Private Sub ayudaTurnosActual()
        Try
            Dim Row As DataRow = Funciones.ayudaF4x_(dtTURNOS, txtTurnoActual.Text.Trim, "Ayuda de turnos", "CLAVE_HORARIO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Row IsNot Nothing Then txtTurnoActual.Text = Trim(Row("CLAVE_HORARIO"))
        Catch ex As Exception
            MessageBox.Show("ayudaTurnosActual : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' La empresa capturada debe estar en el catálogo de empresas del usuario; su nombre se muestra al lado.
    ''' </summary>
    Private Sub CompaniaLostFocus()
        Try
            If txtCompania.Text.Trim = String.Empty Then Exit Sub
            Dim dtEmpresas As DataTable = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
            Dim FI As DataRow() = dtEmpresas.Select("CLAVE_COMPANIA='" & txtCompania.Text.Trim.Replace("'", "''") & "'")
            If FI.Length > 0 Then
                lblCompania.Text = Trim(FI(0)("nombre_compania"))
            Else
                MessageBox.Show("Clave de Compañía no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtCompania.Text = ""
            End If
        Catch ex As Exception
            MessageBox.Show("CompaniaLostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deja el expediente sólo para consulta: las pestañas de datos no aceptan captura.
    ''' </summary>
    Private Sub DeshabilitaCampos()
        For Each Pagina As TabPage In tabDatos.TabPages
            For Each Control As Control In Pagina.Controls
                Control.Enabled = False
            Next
        Next
    End Sub

    ''' <summary>
    ''' Salario diario integrado = salario diario × factor de integración + parte variable.
    ''' </summary>
    Private Sub CalculaSalarioDiarioIntegrado()
        Try
            If IsNumeric(txtSueldoDiario.Text) AndAlso IsNumeric(lblFactor.Text) Then
                txtSueldoIntegrado.Text = Format(Math.Round(CDbl(txtSueldoDiario.Text) * CDbl(lblFactor.Text) + Val(txtSueldoVariable.Text), 2), "0.00")
            End If
        Catch ex As Exception
            MessageBox.Show("CalculaSalarioDiarioIntegrado : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Carga de la pantalla, que el primer commit no trae: las clases de datos, las empresas del usuario en cmbEmpresa
    ''' y, con la primera empresa, sus reglas de captura y la clave que se propone para el alta.
    ''' </summary>
    Private Sub NC100010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mTRABAJADOR = New CLS_TRABAJADOR
            mPARAMETROS = New CLS_PARAMETROS
            mCATALOGOS = New CLS_CATALOGOS
            ' lContinua sigue en False mientras se llena el combo, así SelectedIndexChanged no corre a medias.
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
            If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                lContinua = True
                TomaPropiedadesEmpresa()
                ClaveNuevaAlta()
            Else
                desabilitaCapturas()
            End If
        Catch ex As Exception
            MessageBox.Show("NC100010_Load : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
