' Collects a payroll type, the checked companies and branches, an application date and file-name
' parts, then has CLS_LAYOUTxp write a payment file and shows a report with the same filters. Load
' fills the payroll combo and embeds the prefilter control. The Emisora/Consecutivo focus handlers
' and the browse button keep the path box filled, and btnAceptar_Click turns the checked lists
' into SQL IN clauses with ArmaCadenaSql for both the writer and the report. writeLayout_ is a
' fixed-width writer of its own and relies on SetDatosEmpresa first loading company address fields
' into form-level variables.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.LAYOUTS
Public Class NL9A0010

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in the Load handler rather than by the designer, so every handler that touches it
    ''' depends on Load having run first.
    ''' </summary>
    Private WithEvents mPREFILTRO As CTRL_PREFILTRO    '<-- Control de usuario
    Dim lSeleccionado As Boolean = False
#Region " Código generado por el Diseñador de Windows Forms "
    ''' <summary>
    ''' dt and row are set by SetDatosEmpresa (row is the first result row) and are shared with
    ''' writeLayout_, which reads columns from whatever row holds.
    ''' </summary>
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    'Variables para el encabezado del archivo txt
    '    *********************************************
    Dim Compania As String 'filtra los datos de la empresa
    ''' <summary>
    ''' SetDatosEmpresa appends Compania directly after "in" in its query, so it must already be a
    ''' parenthesized value list.
    ''' </summary>
    Dim Sucursal As String 'filtra los datos de la empresa

    'Variables para el cuerpo del archivo txt
    '    *********************************************

    Dim calleHotel As String
    ''' <summary>
    ''' These company fields are filled by SetDatosEmpresa, each trimmed, space-padded and cut to a
    ''' fixed width (street 60, colonia 30, municipio 30, city 20, phone 8, extension 5, prefix 6),
    ''' then concatenated into every detail record.
    ''' </summary>
    Dim coloniaHotel As String
    Dim Municipio As String
    Dim Ciudad As String
    Dim Tel_Empresa As String
    Dim Ext_Empresa As String
    Dim Prefijo_Empresa As String
    Dim CP_Empresa As Double

    ''' <summary>
    ''' Default path "C:\NI" + Emisora + Consecutivo + ".PAG", rebuilt on focus loss of either box;
    ''' the browse dialog uses it as its initial name and as the fallback on cancel.
    ''' </summary>
    Dim fileName As String
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The data source is bound before SelectedIndex is set, so index 0 refers to the first catalog
    ''' entry; an empty catalog makes that assignment throw.
    ''' </summary>
    Private Sub NL9A0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Si se va a utilizar el enter como si fuera la tecla TAB, ésta
        'propiedad siempre debe estar en TRUE

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        txtPath.Text = ""
        'Inicializa el control de usuario
        mPREFILTRO = New CTRL_PREFILTRO
        ' The control must be added to the panel before its lists are checked and its department
        ' widgets disabled, so that only the company and branch filters are used.
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()

        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False

        'Inicializar variables globales
        mPREFILTRO.campoCia = ""
        ' Cleared so the prefilter starts with no field names from an earlier use.
        mPREFILTRO.campoSuc = ""
        mPREFILTRO.campoDepto = ""
    End Sub

    Private Sub NL9A0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'Controla la tecla <ENTER> como si fuera la tecla <TAB>
        If e.KeyCode = Keys.Enter Then
            ' Moves focus to the next control in tab order.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Validates the prefilter lists, builds the three filters, writes the file through
    ''' CLS_LAYOUTxp, then opens the report viewer with the same filter strings, so report and file
    ''' cover the same employees.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Dim reporte As Integer
            Dim companias As String
            Dim sucursales As String
            Dim nomina As String

            Dim periodicidad As String

            If mPREFILTRO.validaListas() Then
                If validaCampos_() Then
                    ' Disabled to block a second click while the file is generated; the Finally
                    ' block re-enables both on every path, including failed validation or an
                    ' exception.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    Cursor.Current = Cursors.WaitCursor

                    ' SelectedValue is the CLAVE_NOMINA column; if it is Nothing, the Trim below
                    ' throws and the Catch shows the message.
                    periodicidad = cmbNomina.SelectedValue

                    ' With companies "01" and "02" checked, companias becomes "kdx.cve340 in
                    ' ('01','02')".
                    companias = ArmaCadenaSql(mPREFILTRO.chklCompanias, "kdx.cve340", "(", ")")
                    sucursales = ArmaCadenaSql(mPREFILTRO.chklSucursales, "kdx.cve111", "(", ")")
                    ' Single quotes are doubled, so a key O'X is written as 'O''X' inside the
                    ' literal.
                    nomina = "nom.cve116 in ('" & periodicidad.Trim.Replace("'", "''") & "')"


                    With New CLS_LAYOUTxp
                        .ClaveNomina = cmbNomina.SelectedValue
                        .FiltroCompania = companias
                        .FiltroSucursal = sucursales
                        .FiltroNomina = nomina
                        .FechaAplicacion = dtpFechaApli.Value
                        ' The path passed here is txtPath.Text; when it is empty, the name is built
                        ' from Emisora and Consecutivo.
                        Dim ruta As String = txtPath.Text.Trim
                        ' For example, Emisora "123" and Consecutivo "45" give C:\NI12345.PAG.
                        If ruta = "" Then ruta = "C:\NI" & txtEmisora.Text.Trim & txtConsecutivo.Text.Trim & ".PAG"
                        reporte = .CreateFilePagoBanorte(ruta, txtBanco.Text.Trim, txtEmisora.Text.Trim, txtConsecutivo.Text.Trim)
                    End With
                    MessageBox.Show("Archivo Generado")

                    Dim reporteFinal As New NL9A0010_R()
                    Dim viewReporte As New CR_VISOR()

                    ' Logs the report on to its data source before parameters are assigned and
                    ' before it is attached to the viewer.
                    viewReporte.ReporteLogon(reporteFinal)
                    reporteFinal.SetParameterValue("@CLAVE_NOMINA", periodicidad.Trim)
                    reporteFinal.SetParameterValue("@FiltroCompania", companias.Trim)
                    reporteFinal.SetParameterValue("@FiltroSucursal", sucursales.Trim)
                    reporteFinal.SetParameterValue("@FiltroNomina", nomina.Trim)
                    ' The wait cursor is reset before the modal viewer opens; otherwise it would
                    ' stay visible while the report is shown.
                    Cursor.Current = Cursors.Default
                    viewReporte.crvVisor.ReportSource = reporteFinal
                    viewReporte.ShowDialog()

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try
    End Sub
    ''' <summary>
    ''' If the dialog is cancelled, the path reverts to the default name and any path typed by hand
    ''' is discarded.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.FileName = fileName

        sfdDestino.Filter = "txt Files (*.PAG)|*.PAG"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
        Else
            txtPath.Text = fileName
        End If
    End Sub
    ''' <summary>
    ''' Shows a hint in the status bar for the focused control; the Accept button clears it.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles dtpFechaApli.GotFocus, txtPath.GotFocus, btnExaminar.GotFocus, pnlPrefiltro.GotFocus, btnAceptar.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is txtPath Then
            sbpMensaje.Text = "Capture la ruta donde se guardara el archivo"
        ElseIf sender Is btnExaminar Then
            sbpMensaje.Text = "Seleccione la ruta donde se guardara el archivo"
        ElseIf sender Is dtpFechaApli Then
            sbpMensaje.Text = "Seleccione la fecha de Aplicación"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub
    ''' <summary>
    ''' Writes a header record ("100001E" plus the date as ddMMyyyy), one fixed-width record per
    ''' loop pass starting with "2" and a sequence number, and a trailer starting with "3".
    ''' </summary>
    Private Sub writeLayout_()
        Dim wFile As String = txtPath.Text  ' objeto escritura 
        Dim sw As New System.IO.StreamWriter(wFile)
        Dim itemCollection As CheckedListBox.CheckedIndexCollection
        Dim itemCtr As Integer

        Dim Empleado As String
        Dim NombreEmpleado As String
        Dim Departamento As String
        Dim ApellidoPaterno As String
        Dim ApellidoMaterno As String
        Dim Nombre As String
        Dim Sexo As String
        Dim Nacionalidad As String
        Dim EstadoCivil As String
        Dim RFC As String
        Dim Homoclave As String
        Dim Calle As String
        Dim Colonia As String
        Dim Ciudad_Estado As String
        Dim CP As String
        Dim Telefono As String
        Dim FechaIngreso As Date
        Dim Movimiento As String

        Dim importeTotal As Double
        Dim importe_ As String
        Dim RemuneracionesSaldos As Double

        ' Starts at 1 because the header takes sequence 1, so the first detail is numbered 2.
        Dim ctr As Integer = 1
        Dim ctrTotal As String

        Try


            'se escribe para cada uno de los renglones del archivo
            '********************************
            sw.WriteLine(100001 & "E" & Format(dtpFechaApli.Value, "ddMMyyyy"))

            ' Must run before the loop because each detail line concatenates the company fields
            ' this call fills.
            SetDatosEmpresa(Compania)


            'Escribe el detalle coleccionado
            '********************************

            For itemCtr = 0 To (itemCollection.Count - 1)
                FechaIngreso = row("fecha_ingreso")

                Empleado = row("CLAVE_TRABAJADOR").TRIM
                Empleado = Empleado & "       "
                ' Pad-then-cut gives a fixed width: "123" becomes "123" followed by four spaces (7
                ' characters).
                Empleado = Mid(Empleado, 1, 7)

                Movimiento = row("movimiento").TRIM

                RemuneracionesSaldos = row("salario_diario")


                Departamento = row("CLAVE_DEPARTAMENTO").TRIM
                Departamento = Departamento & "      "
                Departamento = Mid(Departamento, 1, 6)


                ApellidoPaterno = row("paterno").TRIM
                ' Ñ is replaced with # in all three name parts before padding.
                ApellidoPaterno = ApellidoPaterno.Replace("Ñ", "#")
                ApellidoPaterno = ApellidoPaterno & "                              "

                ApellidoMaterno = row("materno").TRIM
                ApellidoMaterno = ApellidoMaterno.Replace("Ñ", "#")

                ApellidoMaterno = ApellidoMaterno & "                    "

                Nombre = row("nombre").TRIM
                Nombre = Nombre.Replace("Ñ", "#")

                Nombre = Nombre & "                              "
                ApellidoPaterno = Mid(ApellidoPaterno, 1, 30)
                ApellidoMaterno = Mid(ApellidoMaterno, 1, 20)
                Nombre = Mid(Nombre, 1, 30)

                ' si el apellido paterno es null se toma el materno
                If ApellidoPaterno.Length < 1 Then
                    ApellidoPaterno = ApellidoMaterno
                    ApellidoMaterno = "                    "
                End If

                ' Takes the given name up to its first space found from index 1: "JUAN CARLOS"
                ' gives index 4, so "JUAN"; then the paternal surname is appended and the whole is
                ' cut to 26 characters.
                NombreEmpleado = Mid(Nombre, 1, Nombre.IndexOfAny(" ", 1))

                NombreEmpleado = NombreEmpleado & " " & ApellidoPaterno

                NombreEmpleado = NombreEmpleado & "                          "

                NombreEmpleado = Mid(NombreEmpleado, 1, 26)


                Dim rfcCompleto As String = row("RFC").TRIM
                ' Only the first 10 RFC characters go into the record, followed by three literal
                ' spaces.
                RFC = Mid(rfcCompleto, 1, 10)

                Homoclave = Mid(rfcCompleto, 9, 11)
                Homoclave = Mid(Homoclave, 1, 3)

                Sexo = row("sexo")
                Sexo = Mid(Sexo, 1, 1)

                EstadoCivil = row("estado_civil")
                EstadoCivil = EstadoCivil & " "
                EstadoCivil = Mid(EstadoCivil, 1, 1)

                Telefono = row("telefono").TRIM
                Telefono = Telefono & "         "
                Telefono = Mid(Telefono, 1, 8)

                Nacionalidad = row("nacionalidad").TRIM
                ' An empty nationality is written as "MEXI"; otherwise the first four characters
                ' are used.
                If Nacionalidad.Length > 0 Then
                    Nacionalidad = Mid(Nacionalidad, 1, 4)
                Else

                    Nacionalidad = "MEXI"
                End If

                Calle = row("calle").TRIM
                Calle = Calle & " " & row("numero").TRIM
                Calle = Calle & "                                                            "
                Calle = Mid(Calle, 1, 60)

                Colonia = row("colonia").TRIM
                Colonia = Colonia & "                              "
                Colonia = Mid(Colonia, 1, 30)

                Dim Poblacion As String
                Poblacion = row("poblacion").TRIM
                Poblacion = Poblacion & "                              "
                Poblacion = Mid(Poblacion, 1, 30)
                Ciudad_Estado = Mid(Poblacion, 1, 20)

                CP = row("CP")
                CP = CP & "     "
                CP = Mid(CP, 1, 5)
                ' The five-character postal code is followed by "MEXI" and padding to a
                ' 24-character block.
                CP = CP & "MEXI               "
                CP = Mid(CP, 1, 24)

                ' Amount is the daily salary times 30, in cents: 250.50 gives 7515.00, then
                ' 751500; the Int64 conversion rounds any floating-point residue to a whole number
                ' before it is zero-filled to 18 digits.
                importeTotal = RemuneracionesSaldos * 30
                importeTotal = importeTotal * 100

                importeTotal = CType(importeTotal, Int64) \ 1

                importe_ = CLS_LAYOUTS.InsertaCerosEnNumero(importeTotal, 18, 0)

                ctr = ctr + 1
                ctrTotal = CLS_LAYOUTS.InsertaCerosEnNumero(ctr, 5, 0)
                ' The literal "5142 " follows the hire date, and the record ends with 27 spaces.
                sw.WriteLine(2 & ctrTotal & Empleado & Departamento & ApellidoPaterno & ApellidoMaterno & Nombre & RFC & "   " & Sexo & Nacionalidad & EstadoCivil & NombreEmpleado & Calle & Colonia & Poblacion & Ciudad_Estado & CP & Telefono & Format(FechaIngreso, "ddMMyyyy") & "5142 " & calleHotel & coloniaHotel & Municipio & Ciudad & CP_Empresa & "MEXI" & Prefijo_Empresa & Tel_Empresa & Ext_Empresa & importe_ & "                           ")

            Next

            ctr = ctr + 1
            ' Trace for 3 details: ctr is 4 after the loop, becomes 5 here for the trailer
            ' sequence, then 5 − 2 = 3 is written as the detail count.
            ctrTotal = CLS_LAYOUTS.InsertaCerosEnNumero(ctr, 5, 0)

            ctr = ctr - 2
            Dim sCtr As String = CLS_LAYOUTS.InsertaCerosEnNumero(ctr, 5, 0)

            sw.WriteLine(3 & ctrTotal & sCtr)


            ' Closing flushes the writer, so the file is complete before it is opened below.
            sw.Close()

            MessageBox.Show("Se ha generado exitosamente el archivo.")

            ' Opens the file with the program associated with its extension.
            Process.Start(txtPath.Text)

        Catch ex As Exception
            MessageBox.Show("writeLayout_ : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True unconditionally, so only the prefilter's validaListas gates processing.
    ''' </summary>
    Private Function validaCampos_() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Joins dbENC7, dbENC102 and dbENC128 for the given companies and reads only the first row;
    ''' with no match, Rows(0) throws.
    ''' </summary>
    Function SetDatosEmpresa(ByVal compania As String)
        Dim cia As String = compania
        Dim query As String

        query = "SELECT R.txt323, R.txt324, R.txt321, R.txt320, R.num154, R.txt330, R.txt331, R.txt332 " _
                    & "FROM dbENC7 S INNER JOIN dbENC102 E ON S.cve349 = E.cve153 " _
                    & "INNER JOIN dbENC128 R ON S.txt163 = R.cve13 " _
                    & "WHERE E.cve153 in " & cia

        dt = SqlHelper.ExecuteDatatable(query, gCONFIG.CONN_STRING_SIST)

        row = dt.Rows(0)

        calleHotel = row("txt323").trim
        calleHotel = calleHotel & "                                                            "
        calleHotel = Mid(calleHotel, 1, 60)

        coloniaHotel = row("txt324").trim
        coloniaHotel = coloniaHotel & "                                                                                "
        coloniaHotel = Mid(coloniaHotel, 1, 30)

        Municipio = row("txt321").trim
        Municipio = Municipio & "                                                                                "
        Municipio = Mid(Municipio, 1, 30)

        Ciudad = row("txt320").trim
        Ciudad = Ciudad & "                                                                                "
        Ciudad = Mid(Ciudad, 1, 20)

        CP_Empresa = row("num154")
        CP_Empresa = CP_Empresa & "     "
        CP_Empresa = Mid(CP_Empresa, 1, 5)

        Tel_Empresa = row("txt330").trim
        Tel_Empresa = Tel_Empresa & "        "
        Tel_Empresa = Mid(Tel_Empresa, 1, 8)

        Ext_Empresa = row("txt331").trim
        Ext_Empresa = Ext_Empresa & "     "
        Ext_Empresa = Mid(Ext_Empresa, 1, 5)

        Prefijo_Empresa = row("txt332").trim
        Prefijo_Empresa = Prefijo_Empresa & "      "
        Prefijo_Empresa = Mid(Prefijo_Empresa, 1, 6)


    End Function
    ''' <summary>
    ''' Builds "Campo in ('a','b')" from the checked items, quoting each value and doubling embedded
    ''' quotes.
    ''' </summary>
    Function ArmaCadenaSql(ByVal CheckList As CheckedListBox, ByVal Campo As String, ByVal StartChar As String, ByVal EndChar As String) As String
        Dim sSql As String = Campo & " in " & StartChar
        Dim itemCollection As CheckedListBox.CheckedItemCollection
        Dim itemCtr As Integer

        itemCollection = CheckList.CheckedItems

        For itemCtr = 0 To (itemCollection.Count - 1)
            ' Selecting each checked item is how its ValueMember value is read through
            ' SelectedValue; as a side effect the list's selection ends on the last checked item.
            CheckList.SelectedItem = itemCollection.Item(itemCtr)
            sSql = sSql & "'" & CheckList.SelectedValue.ToString().Trim().Replace("'", "''") & "'" & ","
        Next
        ' Drops the trailing comma; with nothing checked it drops the StartChar instead, giving
        ' "Campo in )".
        sSql = Mid(sSql, 1, Len(sSql) - 1)

        sSql = sSql & EndChar
        Return sSql
    End Function

    ''' <summary>
    ''' Fires for either box, so leaving Emisora or Consecutivo overwrites any path typed or browsed
    ''' earlier.
    ''' </summary>
    Private Sub txtEmisora_LostFocus(sender As Object, e As EventArgs) Handles txtConsecutivo.LostFocus, txtEmisora.LostFocus
        fileName = "C:\NI" & txtEmisora.Text.Trim & txtConsecutivo.Text.Trim & ".PAG"
        txtPath.Text = fileName
    End Sub
End Class
End Namespace
