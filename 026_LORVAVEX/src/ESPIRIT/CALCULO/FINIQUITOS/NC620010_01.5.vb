' Partial form logic for reviewing and closing a worker's settlement (finiquito), built on a
' settlement object (mFINIQUITO) and a worker object (mTRABAJADOR) that other parts of the class
' create. CreateTablaConceptos_ binds an empty concepts table to dgDatos, ShowFiniquitoCalculado
' fills it from mFINIQUITO.Conceptos, and the two style methods lay out dgDatos and dgSaldos.
' Closing is a two-step flow: the close button shows the Panel5 prompt, and typing S in
' txtContinua runs proc_Cierre_Finiquito. That method runs a chain of database checks, writes an
' audit-log entry through CreaBitacora, and then closes the settlement. Helpers load the worker's
' photo and salary labels, add read-only auxiliary controls and export the concepts grid to Excel.
Imports System.Data.SqlClient
Imports System.IO.File
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.UTILS

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

#Region "ATRIBUTOS"


 
#End Region

#Region "PROPIEDADES"

    ''' <summary>
    ''' Builds the in-memory table that backs dgDatos. It must run before ShowFiniquitoCalculado,
    ''' which casts dgDatos.DataSource to a DataTable and clears it. Any exception is only shown in
    ''' a message box, which leaves the grid unbound.
    ''' </summary>
    Private Sub CreateTablaConceptos_()
        Dim dt As New DataTable("CONCEPTOS")
        Try
            '------------------------------------------
            'CAMPOS
            '------------------------------------------
            Dim Campo As New DataColumn("ID")
            Campo.DataType = GetType(System.Int32)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("CLAVE_CONCEPTO")
            Campo.DataType = GetType(System.String)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("descripcion")
            Campo.DataType = GetType(System.String)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("captura")
            Campo.DataType = GetType(System.String)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("cap1")
            Campo.DataType = GetType(System.Double)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("cap2")
            Campo.DataType = GetType(System.Double)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("cap3")
            Campo.DataType = GetType(System.Double)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("total")
            Campo.DataType = GetType(System.Double)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("exento")
            Campo.DataType = GetType(System.Double)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("gravado")
            Campo.DataType = GetType(System.Double)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("capturado")
            Campo.DataType = GetType(System.Boolean)
            dt.Columns.Add(Campo)

            Campo = New DataColumn("orden")
            Campo.DataType = GetType(System.Int32)
            dt.Columns.Add(Campo)

            ' The default view sorts by orden, so the grid lists concepts in their configured
            ' order whatever order the rows were added in.
            dt.DefaultView.Sort = "orden"

            Me.dgDatos.DataSource = dt

        Catch ex As Exception
            MessageBox.Show("CreateTableConceptos_ : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Adds column styles to a new "Conceptos" style and also to the grid's first existing style,
    ''' so dgDatos must already hold at least one table style. If it holds none, TableStyles(0)
    ''' throws and the catch only shows the message.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim dgt As New DataGridTableStyle()
            dgt.MappingName = "Conceptos"

            Dim cts As DataGridTableStyle = dgDatos.TableStyles(0)
            '------------------------------------------
            'COLUMNAS
            '------------------------------------------
            Dim tc As DataGridTextBoxColumn
            tc = New DataGridTextBoxColumn
            tc.MappingName = "ID"
            tc.HeaderText = "ID"
            ' A width of 0 keeps the ID column bound but hides it from view.
            tc.Width = 0
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "CLAVE_CONCEPTO"
            tc.HeaderText = "Clave"
            tc.Width = 55
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "descripcion"
            tc.HeaderText = "Descripción"
            tc.Width = 191
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)


            tc = New DataGridTextBoxColumn
            tc.MappingName = "Captura"
            tc.HeaderText = "Captura"
            tc.Width = 50
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)


            tc = New DataGridTextBoxColumn
            tc.MappingName = "Cap1"
            tc.HeaderText = "Cap 1"
            ' "##0.00" always shows two decimals and no thousands separator, e.g. 1234.5 shows as
            ' 1234.50. Total below uses "#,###,##0.00", which shows 1,234.50.
            tc.Format = "##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 63
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "Cap2"
            tc.HeaderText = "Cap 2"
            tc.Format = "##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 63
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "Cap3"
            tc.HeaderText = "Cap 3"
            tc.Format = "##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 63
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "Total"
            tc.HeaderText = "Total"
            tc.Format = "#,###,##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 91
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "Exento"
            tc.HeaderText = "Exento"
            tc.Format = "##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 73
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "Gravado"
            tc.HeaderText = "Gravado"
            tc.Format = "##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 73
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            dgt.RowHeadersVisible = False

            ' The grid is display-only; values change only by recalculating the settlement and
            ' refilling the table.
            dgt.ReadOnly = True
            dgDatos.TableStyles.Add(dgt)

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as SetTableStyle_, applied to the balances grid, whose first existing table
    ''' style must also be present. The txt79 mapping is used exactly as the bound data names its
    ''' column.
    ''' </summary>
    Private Sub SetTableStyleSaldos_()

        Try

            Dim dgt As New DataGridTableStyle()
            dgt.MappingName = "Saldos"



            Dim cts As DataGridTableStyle
            cts = dgSaldos.TableStyles(0)

            '------------------------------------------
            'COLUMNAS
            '------------------------------------------
            Dim tc As DataGridTextBoxColumn
            tc = New DataGridTextBoxColumn
            tc.MappingName = "FECHA"
            tc.HeaderText = "Fecha"
            tc.Width = 80
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "CLAVE_CONCEPTO"
            tc.HeaderText = "Clave"
            tc.Width = 55
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)


            tc = New DataGridTextBoxColumn
            tc.MappingName = "txt79"
            tc.HeaderText = "Concepto"
            tc.Width = 203
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "IMPORTE"
            tc.HeaderText = "Importe"
            tc.Format = "#,###,##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 70
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)


            tc = New DataGridTextBoxColumn
            tc.MappingName = "DESCUENTO"
            tc.HeaderText = "Descuento"
            tc.Format = "#,###,##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 70
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "SALDO"
            tc.HeaderText = "Saldo"
            tc.Format = "#,###,##0.00"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 70
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)


            tc = New DataGridTextBoxColumn
            tc.MappingName = "DESCRIPCION"
            tc.HeaderText = "Descripcion"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 204
            dgt.GridColumnStyles.Add(tc)
            cts.GridColumnStyles.Add(tc)

            dgt.RowHeadersVisible = False
            dgt.ReadOnly = True

            dgSaldos.TableStyles.Add(dgt)


        Catch ex As Exception
            MessageBox.Show("SetTableStyleSaldos_ : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Refills the concepts grid from mFINIQUITO.Conceptos, which must not be Nothing here.
    ''' Existing rows are cleared first, so calling it again after a recalculation shows no
    ''' duplicates.
    ''' </summary>
    Private Sub ShowFiniquitoCalculado()
        Try
            Dim dr As DataRow
            Dim dt As DataTable
            Dim concepto As CLS_CONCEPTO

            dt = CType(Me.dgDatos.DataSource, DataTable)
            dt.Clear()

            For Each concepto In mFINIQUITO.Conceptos
                ' A concept is kept if any amount is non-zero or it was captured by hand. For
                ' example, Total 0, Cap1 0, Cap2 0, Cap3 0 and Capturado False is skipped, while
                ' the same zeros with Capturado True still show. Or evaluates every operand, with
                ' no short-circuit.
                If concepto.Total <> 0 Or concepto.Cap1 <> 0 Or concepto.Cap2 <> 0 Or concepto.Cap3 <> 0 Or concepto.Capturado Then

                    dr = dt.NewRow
                    dr("ID") = concepto.Id
                    dr("CLAVE_CONCEPTO") = concepto.Clave
                    dr("descripcion") = concepto.Descripcion
                    dr("cap1") = concepto.Cap1
                    dr("cap2") = concepto.Cap2
                    dr("cap3") = concepto.Cap3
                    dr("total") = concepto.Total
                    dr("exento") = concepto.Exento
                    dr("gravado") = concepto.Gravado
                    dr("capturado") = concepto.Capturado
                    dr("Captura") = concepto.Captura
                    dr("orden") = concepto.Orden

                    dt.Rows.Add(dr)
                End If

            Next

            ' AcceptChanges marks the freshly loaded rows as unchanged, so the table holds no
            ' pending edits after a refresh.
            dt.AcceptChanges()

            ' Selecting row 0 only when rows exist avoids an out-of-range selection on an empty
            ' settlement.
            If dt.Rows.Count > 0 Then
                Me.dgDatos.Select(0)
            End If


        Catch ex As Exception
            MessageBox.Show("ShowFiniquitoCalculado : " & ex.Message)
        End Try


    End Sub
    Private Sub LoadPicture_(ByVal ClaveTrabajador As String)
        Try
            Dim Sql As String, dt As DataTable
            Dim Path As String = Application.StartupPath & "\" & Path & "FOTO" & ClaveTrabajador & ".bmp"

            If System.IO.File.Exists(Path) Then
                Me.picFoto.Image = Image.FromFile(Path)
            Else

                Sql = "SELECT foto FROM dbENC77 WHERE cve107=@cve107;"
                dt = New DataTable
                Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    Using da As New SqlDataAdapter(Sql, cn)
                        da.SelectCommand.Parameters.AddWithValue("@cve107", ClaveTrabajador.Trim)
                        da.Fill(dt)
                    End Using
                End Using

                ' When no row comes back or foto is DBNull, picFoto is not touched and keeps
                ' whatever image it already showed.
                If dt.Rows.Count > 0 Then
                    If Not IsDBNull(dt.Rows(0)("foto")) Then
                        Dim byteFoto As System.Byte() = CType(dt.Rows(0)("foto"), System.Byte())

                        If Not byteFoto Is Nothing Then
                            ' Image.FromStream throws on bytes that are not a readable image; the
                            ' inner catch then blanks the picture, so the outer error message is
                            ' not shown.
                            Try
                                Dim memFoto As New IO.MemoryStream(byteFoto)
                                Me.picFoto.Image = Image.FromStream(memFoto)
                            Catch exp As Exception
                                Me.picFoto.Image = Nothing
                            End Try
                        Else
                            Me.picFoto.Image = Nothing
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("LoadPicture_ : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "APERTURA Y SELECCION DEL TRABAJADOR "
    Private Sub btnCancelar2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar2.Click
        Me.Dispose(True)
    End Sub


#End Region
#Region "PROCESA CIERRE DE FINIQUITO"

    ''' <summary>
    ''' Does not close anything by itself. After ValidaCamposCierre_ passes and a settlement is
    ''' loaded, it shows the S/N prompt in Panel5. The button is disabled so the prompt cannot be
    ''' opened twice; answering N enables it again.
    ''' </summary>
    Private Sub btnCerrarFiniquito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrarFiniquito.Click

        Try

            Operacion = "CIERRE"
            If ValidaCamposCierre_() Then

                If Not mFINIQUITO Is Nothing Then

                    Me.btnCerrarFiniquito.Enabled = False
                    txtContinua.Text = ""
                    Panel5.Visible = True
                    txtContinua.Focus()
                    Panel5.BringToFront()
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("btnCerrarFiniquito_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the user confirms with S. Integrity errors stop the close. Otherwise three checks
    ''' must pass in order: the settlement is not yet closed, it has a net
    ''' perceptions-minus-deductions concept, and it has a TOTAL A PAGAR concept. Each check reads
    ''' row 0 of its result, so each query must return at least one row.
    ''' </summary>
    Private Sub proc_Cierre_Finiquito()
        Dim Continuar As Boolean = False
        Dim dt As DataTable = ExecutaValidaIntegridadFiniquito_(Me._ID_FINIQUITO)

        ' Any row returned means an integrity error. Continuar is set True to skip the whole close
        ' branch below, and the rows are shown in NC560012 in "RI" mode with blank company,
        ' payroll, branch and period filters.
        If dt.Rows.Count > 0 Then

            Continuar = True
            System.Windows.Forms.MessageBox.Show("ERRORES DE INTEGRIDAD", "Presiona el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Dim frmListado As New NC560012
            frmListado.Operacion = "RI"
            frmListado.CveEmp = ""
            frmListado.CveNom = ""
            frmListado.FilSuc = ""
            frmListado.CvePer = ""

            frmListado.dtDatatable = dt
            frmListado.ShowDialog()
            frmListado.Dispose()

        End If


        If Continuar = False Then

            dt = CLS_FINIQUITO.ValidaCierreFiniquito(Me._ID_FINIQUITO)

            Dim Cerrado As String = dt.Rows(0).Item("CERRADO")

            If Cerrado = "NO" Then

                dt = CLS_FINIQUITO.ValidaNetoPercDedu(Me._ID_FINIQUITO)
                Dim Existe As String = dt.Rows(0).Item("EXISTE")

                If Existe = "SI" Then

                    dt = CLS_FINIQUITO.ValidaNetoPagar(Me._ID_FINIQUITO)
                    Dim ExistePagar As String = dt.Rows(0).Item("EXISTE")

                    If ExistePagar = "SI" Then
                        ' Builds the audit text from the values on screen at this moment. Sueldo
                        ' Integrado comes from lblSueldoDiario.Tag, which
                        ' ValidaSalariosUltimoMovimientoBaja sets next to the daily salary.
                        Me._descripcion = "FINIQUITOS " & "Operacion : " & Operacion.Trim
                        Me._descripcion += ", Empresa: " & Me.lblClaveCompania.Text.Trim
                        Me._descripcion += ", ID : " & mFINIQUITO.Id
                        Me._descripcion += ", Trabajador : " & txtClaveTrabajador.Text.Trim
                        Me._descripcion += ", Sucursal : " & Me.lblClaveSucursal.Text.Trim
                        Me._descripcion += ", Departamento : " & Me.lblClaveDepto.Text.Trim
                        Me._descripcion += ", Puesto : " & Me.lblClavePuesto.Text.Trim
                        Me._descripcion += ", Tipo Factor : " & Me.lblClaveIntegracion.Text.Trim
                        Me._descripcion += ", Factor : " & Me.lblFactor.Text.Trim
                        Me._descripcion += ", Sueldo Diario : " & Me.lblSueldoDiario.Text.Trim
                        Me._descripcion &= ", Sueldo Integrado : " & Me.lblSueldoDiario.Tag
                        Me._descripcion += ", Fecha Ingreso : " & Me.dtpFechaIngreso.Value.ToShortDateString
                        Me._descripcion += ", Fecha Baja : " & Me.dtpFechaBaja.Value.ToShortDateString
                        Me._descripcion += ", Clave Finiquito : " & Me.txtClaveFiniquito.Text.Trim
                        Me._descripcion += ", Causa Finiquito : " & Me.txtClaveCausa.Text.Trim
                        Me._descripcion &= ", Concidera Nomina : " & IIf(Me.chkConsideraNomina.Checked, "SI", "NO")
                        Me._descripcion += ", Fecha Aplicacion : " & Me.dtpFiniquito.Value.ToShortDateString
                        Me._descripcion += ", Cheque : " & txtCheque.Text.Trim
                        ' The log entry is written before mFINIQUITO.Close runs, so it exists even
                        ' if the steps below throw.
                        CreaBitacora()

                        ' CDbl needs txtCheque to hold numeric text, e.g. "1500.50" gives 1500.5.
                        ' The cheque amount and application date are copied onto the settlement
                        ' just before Close so that Close sees them.
                        mFINIQUITO.Cheque = CDbl(txtCheque.Text)
                        mFINIQUITO.FechaAplicacion = dtpFiniquito.Value
                        mFINIQUITO.Close()

                        System.Windows.Forms.MessageBox.Show("Finiquito acumulado", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    Else
                        System.Windows.Forms.MessageBox.Show("CIERRE CANCELADO - El finiquito no tiene concepto TOTAL A PAGAR.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    End If
                Else
                    System.Windows.Forms.MessageBox.Show("CIERRE CANCELADO - El finiquito no tiene concepto PERC - DEDU.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End If

            Else
                System.Windows.Forms.MessageBox.Show("CIERRE CANCELADO - El finiquito ya esta cerrado", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        End If
        ' Runs on every path: closed, already closed, missing TOTAL A PAGAR, or integrity errors.
        ' The form always goes away after a confirmed close attempt. Closing first ends ShowDialog and gives the
        ' caller (NC640010) back its window: Mono leaves the owner disabled when a modal form is only disposed.
        Me.Close()
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Closes before disposing, the same order proc_Cierre_Finiquito uses at its end.
    ''' </summary>
    Private Sub btnCancelar3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar3.Click
        Me.Close()
        Me.Dispose(True)
    End Sub
#End Region
#Region "CONTROLES AUXILIARES"

    ''' <summary>
    ''' Both auxiliary controls are built from mTRABAJADOR, so the worker must be loaded before this
    ''' runs. EnableControles False makes the affiliation and absence tabs view-only in this form.
    ''' </summary>
    Private Sub SetControlesAuxiliares()
        Try

            usrAFILIATORIOS = New CTRL_AFILIATORIOS(Me.mTRABAJADOR)
            usrAFILIATORIOS.EnableControles = False
            Me.tpMovimientos.Controls.Add(usrAFILIATORIOS)

            usrAUSENTISMOS = New CTRL_AUSENTISMOS(Me.mTRABAJADOR)
            usrAUSENTISMOS.EnableControles = False
            Me.tpAusentismos.Controls.Add(usrAUSENTISMOS)

        Catch ex As Exception
            MessageBox.Show("SetControlesAuxiliares : " & ex.Message)
        End Try

    End Sub

#End Region

#Region " SEGURIDAD "

    ''' <summary>
    ''' Sets the salary labels for the leave date. The daily salary goes into Text and the
    ''' integrated salary into Tag, both formatted with "###,##0.00", e.g. 1234.5 becomes
    ''' "1,234.50".
    ''' </summary>
    Private Sub ValidaSalariosUltimoMovimientoBaja(ByVal Fecha As Date)
        Try
            Dim dr As DataRow

            dr = Me.mTRABAJADOR.GetUltimoMovimiento(Fecha, "B")
            If Not dr Is Nothing Then

                ' The movement's salaries are used only when the movement returned for type "B"
                ' falls on the same calendar day as Fecha, with time ignored. On any other date,
                ' or with no movement, the worker's current salaries are used.
                If CDate(dr("fecha_movimiento")).Date = Fecha.Date Then
                    Me.lblSueldoDiario.Text = Format(dr("salario_diario"), "###,##0.00")
                    Me.lblSueldoDiario.Tag = Format(dr("salario_integrado"), "###,##0.00")
                Else
                    Me.lblSueldoDiario.Text = Format(mTRABAJADOR.SueldoDiario, "###,##0.00")
                    Me.lblSueldoDiario.Tag = Format(mTRABAJADOR.SueldoIntegrado, "###,##0.00")
                End If
            Else
                Me.lblSueldoDiario.Text = Format(mTRABAJADOR.SueldoDiario, "###,##0.00")
                Me.lblSueldoDiario.Tag = Format(mTRABAJADOR.SueldoIntegrado, "###,##0.00")
            End If


        Catch ex As Exception
            MessageBox.Show("ValidaSalariosUltimoMovimiento_ : " & ex.Message)
        End Try
    End Sub

#End Region


    Private Sub txtClaveTrabajador_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.TextChanged

    End Sub

    Private Sub dtpFechaBaja_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaBaja.ValueChanged

    End Sub


    ''' <summary>
    ''' Writes one user-audit record from _descripcion, stamped with today's date, the time as
    ''' 24-hour HH:mm:ss, the login, the executable path with the form name, and the COMPUTERNAME
    ''' environment value.
    ''' </summary>
    Private Sub CreaBitacora()

        Try

            Dim prmBita As New CLS_PARAMETROS

            ' Mid keeps at most the first 4000 characters; for example, a 4500-character
            ' description is stored as its first 4000.
            _descripcion = Mid(_descripcion, 1, 4000)

            With prmBita
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = (Environ("COMPUTERNAME"))
                .InsertBitacoraUsuarios()

            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fires on every keystroke in the confirmation box. Trimmed "S" starts the close and "N" hides
    ''' the prompt. Any other text, including lowercase "s", is cleared at once, so the box only
    ''' ever keeps a single S or N.
    ''' </summary>
    Private Sub txtContinua_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtContinua.TextChanged

        If Me.txtContinua.Text.Trim = "S" Then
            proc_Cierre_Finiquito()
        ElseIf Me.txtContinua.Text.Trim = "N" Then
            Me.btnCerrarFiniquito.Enabled = True
            Me.Panel5.Visible = False
            Return
        Else
            ' Clearing the text raises TextChanged again with an empty string, which lands in this
            ' branch and sets the same empty text. Because the value does not change, no further
            ' event follows.
            txtContinua.Text = ""
            txtContinua.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Handles both Button1 and btnExcel. NomArchivoXLS is assigned before ExportaDataGridToExcel
    ''' runs; for example, worker key "00123" gives "Finiquito_00123".
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, btnExcel.Click
        Me.NomArchivoXLS = "Finiquito_" & Me.txtClaveTrabajador.Text.Trim

        ExportaDataGridToExcel(Me.dgDatos)
    End Sub

End Class
End Namespace
