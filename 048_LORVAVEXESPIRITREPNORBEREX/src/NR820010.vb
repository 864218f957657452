' Windows form that builds a Crystal Reports filter from a prefilter control, a type combo and a
' grouping combo, then shows the report in a modal viewer. The Load handler creates the prefilter
' control, so it must run before the accept button's Click handler. The Click handler appends
' fixed conditions for the chosen type to the prefilter's formula, passes the type letter and the
' grouping as report parameters, and releases the viewer and report afterwards. The other handlers
' make Enter move focus like Tab and show a hint in the status bar for the focused field.
Imports LORVAVEX.ESPIRIT.REP_NORBEREX.Funciones

Partial Public Class NR820010
    ''' <summary>
    ''' Created in the Load handler; btnAceptar_Click uses it without a null check.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            ' When validation fails nothing runs, but the outer Finally still re-enables both
            ' buttons.
            If mPREFILTRO.validaListas Then
                Me.btnAceptar.Enabled = False
                Me.btnCancelar.Enabled = False

                Cursor.Current = Cursors.WaitCursor

                Dim wCual As String

                Dim mRep As New LORVAVEX.NR820010_R

                Dim mVisor As New CR_VISOR
                Try
                mVisor.ReporteLogon(mRep)

                Dim mFiltro As String = mPREFILTRO.Filtro

                ' Index 0 adds estatus = '' and sets "A", index 1 adds estatus = 'C' and sets "C",
                ' and index 2 adds no estatus condition and sets "T"; every branch also requires
                ' CHEQ, a period and a total above zero.
                If cmbTipo.SelectedIndex = 0 Then
                    wCual = "A"
                    mFiltro += " AND {dbTRABNOMI_ACT.estatus} = '' " & _
                            "AND {dbTRABNOMI_ACT.CLAVE_CONCEPTO}= 'CHEQ' " & _
                            "AND {dbTRABNOMI_ACT.CLAVE_PERIODO} <> '' " & _
                            "AND {dbTRABNOMI_ACT.total} > 0"
                ElseIf cmbTipo.SelectedIndex = 1 Then
                    wCual = "C"
                    mFiltro += " AND {dbTRABNOMI_ACT.estatus} = 'C' " & _
                            "AND {dbTRABNOMI_ACT.CLAVE_CONCEPTO}= 'CHEQ' " & _
                            "AND {dbTRABNOMI_ACT.CLAVE_PERIODO} <> '' " & _
                            "AND {dbTRABNOMI_ACT.total} > 0"
                ElseIf cmbTipo.SelectedIndex = 2 Then
                    wCual = "T"
                    mFiltro += " AND {dbTRABNOMI_ACT.CLAVE_CONCEPTO}= 'CHEQ' " & _
                            "AND {dbTRABNOMI_ACT.CLAVE_PERIODO} <> '' " & _
                            "AND {dbTRABNOMI_ACT.total} > 0"
                End If

                ' The type letter is passed as a parameter in addition to the formula.
                mRep.SetParameterValue("@FILTRO_CANCELADO", wCual)
                '----Manda la Agrupación

                mRep.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                mRep.RecordSelectionFormula = mFiltro
                mVisor.crvVisor.ReportSource = mRep

                ' The inner Finally disposes the viewer and closes the report even if showing the
                ' dialog throws.
                mVisor.ShowDialog()
                Finally
                    mVisor.Dispose()
                    mRep.Close()
                    mRep.Dispose()
                End Try
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR820010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Selecting index 0 makes sure one of the three type branches in btnAceptar_Click always
        ' sets wCual.
        Me.cmbAgrupacion.SelectedIndex = 0
        Me.cmbTipo.SelectedIndex = 0
        '*************************************PREFILTRO*************************************
        mPREFILTRO = New CTRL_PREFILTRO
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' These field references use the same brace syntax as the formula that btnAceptar_Click
        ' builds.
        mPREFILTRO.campoCia = "{dbENC77.cve340}"
        mPREFILTRO.campoSuc = "{dbENC77.cve111}"
        mPREFILTRO.campoDepto = "{dbENC77.cve109}"

    End Sub

    Private Sub NR820010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward just as Tab does.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, pnlPrefiltro.GotFocus, cmbTipo.GotFocus, cmbAgrupacion.GotFocus
        If sender Is pnlPrefiltro Then
            Me.sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbAgrupacion Then
            Me.sbpMensaje.Text = "Seleccione el Tipo de Agrupación a Consultar"
        ElseIf sender Is cmbTipo Then
            Me.sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is btnAceptar Then
            ' Clears any earlier hint when focus reaches the accept button.
            Me.sbpMensaje.Text = ""
        End If
    End Sub

End Class
