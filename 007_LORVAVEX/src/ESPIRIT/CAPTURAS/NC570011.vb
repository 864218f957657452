' Form that captures a new employer registration record or, when Operacion is "E", loads an
' existing one by CveRegPat into its boxes and combos for editing. The caller sets usuario,
' Operacion and CveRegPat before Load runs, because SetCatalogosGenerales reads Operacion,
' TomaDatos reads CveRegPat and saving reads usuario. Accepting validates the key and description,
' copies every field into a CLS_GENERAL object and saves through ActualizaRegPatronal. On a zero
' result it writes a log entry through CreaBitacora, which both loading and saving feed via
' _descripcionBITA. Leaving the registration box checks the whole catalog and clears a key that
' already exists.
Namespace ESPIRIT.CAPTURAS
Public Class NC570011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' dtREGPATRONAL holds the rows fetched for the key being edited; dtREGPATRONAL2 holds the full
    ''' catalog used only by the duplicate check.
    ''' </summary>
    Dim dtREGPATRONAL As New DataTable
    Dim dtREGPATRONAL2 As New DataTable

#Region " Windows Form Designer generated code "

    Private _operacion As String
    Private _usuario As String
    Private _CveRegPat As String
    ''' <summary>
    ''' Shared log text: TomaDatos or btnAceptar_Click fill it, and CreaBitacora truncates and
    ''' writes it.
    ''' </summary>
    Private _descripcionBITA As String
    ''' <summary>
    ''' Recreated on every Accept click, so no values from an earlier attempt carry over.
    ''' </summary>
    Dim mREGPAT As CLS_GENERAL


    Public Property usuario() As String
        Get
            usuario = _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Operacion = _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property CveRegPat() As String
        Get
            CveRegPat = _CveRegPat
        End Get
        Set(ByVal Value As String)
            _CveRegPat = Value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub NC570011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form before the record is loaded, so message boxes raised while loading
            ' appear with the form already on screen.
            Show()
            SetCatalogosGenerales()
            txtRegistro.Focus()

        Catch ex As Exception
            MessageBox.Show("NC570011_Load : " & ex.Message)
        End Try
    End Sub



    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Dispose(True) closes the form and releases it and its controls.
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        'Inicializa Combos/Opciones 
        cmbZona.SelectedIndex = 0
        cmbClase.SelectedIndex = 0

        txtGuiaMagnetica.Text = "0"
        txtRiesgoTrab.Text = "0"

        'Validando si es Actualizacion, trayendo los datos del Registro
        If Operacion = "E" Then
            TomaDatos()
        End If


    End Sub

    Private Sub TomaDatos()
        ' Disabling the key box stops the key from being changed, and since a disabled control
        ' cannot take focus, its LostFocus check cannot flag the record as a duplicate of itself.
        txtRegistro.Enabled = False

        dtREGPATRONAL = CLS_GENERAL.GetCatRegPatronal(_CveRegPat.ToUpper.Trim)

        ' Filters the fetched rows again on cve13; doubling apostrophes keeps the filter
        ' expression valid for a key containing one, and drFiltro(0) below needs at least one
        ' match.
        Dim drFiltro() As DataRow = dtREGPATRONAL.Select("cve13 = '" & _CveRegPat.ToUpper.Trim.Replace("'", "''") & "'")

        ' Each field below becomes an empty string when the column is DBNull and trimmed text
        ' otherwise; the numeric columns num154 and num156 are converted to text the same way.
        Dim drRegPat As DataRow = drFiltro(0)
        'Registro
        txtRegistro.Text = IIf(Not IsDBNull(drRegPat("cve13")), Trim(CType(drRegPat("cve13"), String)), "")
        'Nombre
        txtDescripcion.Text = IIf(Not IsDBNull(drRegPat("txt8")), Trim(CType(drRegPat("txt8"), String)), "")
        'Actividad
        txtActividad.Text = IIf(Not IsDBNull(drRegPat("txt10")), Trim(CType(drRegPat("txt10"), String)), "")
        'Calle
        txtCalle.Text = IIf(Not IsDBNull(drRegPat("txt323")), Trim(CType(drRegPat("txt323"), String)), "")
        'Colonia
        txtColonia.Text = IIf(Not IsDBNull(drRegPat("txt324")), Trim(CType(drRegPat("txt324"), String)), "")
        'Poblacion
        txtPoblacion.Text = IIf(Not IsDBNull(drRegPat("txt320")), Trim(CType(drRegPat("txt320"), String)), "")
        'Municipio
        txtMunicipio.Text = IIf(Not IsDBNull(drRegPat("txt321")), Trim(CType(drRegPat("txt321"), String)), "")
        'Estado
        txtEstado.Text = IIf(Not IsDBNull(drRegPat("txt322")), Trim(CType(drRegPat("txt322"), String)), "")
        'Codigo Postal
        txtCp.Text = IIf(Not IsDBNull(drRegPat("num154")), Trim(CType(drRegPat("num154"), String)), "")
        'Telefono1
        txtTelefono1.Text = IIf(Not IsDBNull(drRegPat("txt330")), Trim(CType(drRegPat("txt330"), String)), "")
        'Telefono2
        txtTelefono2.Text = IIf(Not IsDBNull(drRegPat("txt331")), Trim(CType(drRegPat("txt331"), String)), "")
        'Telefono3
        txtTelefono3.Text = IIf(Not IsDBNull(drRegPat("txt332")), Trim(CType(drRegPat("txt332"), String)), "")
        'Representante	
        txtRepresentante.Text = IIf(Not IsDBNull(drRegPat("txt11")), Trim(CType(drRegPat("txt11"), String)), "")
        'Ocupacion
        txtOcupacion.Text = IIf(Not IsDBNull(drRegPat("txt319")), Trim(CType(drRegPat("txt319"), String)), "")
        'Guia Magnetica
        txtGuiaMagnetica.Text = IIf(Not IsDBNull(drRegPat("txt9")), Trim(CType(drRegPat("txt9"), String)), "")
        'Riesgo Trabajo
        txtRiesgoTrab.Text = IIf(Not IsDBNull(drRegPat("num156")), Trim(CType(drRegPat("num156"), String)), "")


        ' Maps the cve14 letter to a zone index: "A" gives 0, "B" gives 1, "C" gives 2, and
        ' anything else, empty included, falls back to 0.
        Dim _strbusca As String = IIf(Not IsDBNull(drRegPat("cve14")), Trim(CType(drRegPat("cve14"), String)), "")
        If _strbusca.Trim = "A" Then
            cmbZona.SelectedIndex = 0
        ElseIf _strbusca.Trim = "B" Then
            cmbZona.SelectedIndex = 1
        ElseIf _strbusca.Trim = "C" Then
            cmbZona.SelectedIndex = 2
        Else
            cmbZona.SelectedIndex = 0
        End If


        ' Maps the Roman numeral in txt329 to a class index, so "IV" gives 3; unlisted values fall
        ' back to 0.
        _strbusca = IIf(Not IsDBNull(drRegPat("txt329")), Trim(CType(drRegPat("txt329"), String)), "")
        If _strbusca.Trim = "I" Then
            cmbClase.SelectedIndex = 0
        ElseIf _strbusca.Trim = "II" Then
            cmbClase.SelectedIndex = 1
        ElseIf _strbusca.Trim = "III" Then
            cmbClase.SelectedIndex = 2
        ElseIf _strbusca.Trim = "IV" Then
            cmbClase.SelectedIndex = 3
        ElseIf _strbusca.Trim = "V" Then
            cmbClase.SelectedIndex = 4
        Else
            cmbClase.SelectedIndex = 0
        End If

        ' Built after the combos are set, so cmbZona.Text and cmbClase.Text show the mapped items;
        ' as Operacion is "E" here, the label reads EDITAR, and an entry is logged just for
        ' opening the record.
        _descripcionBITA = "CATALOGO REGISTRO PATRONAL, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Registro: " & txtRegistro.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA += ", Zona: " & cmbZona.Text.Trim
        _descripcionBITA += ", Clase: " & cmbClase.Text.Trim
        _descripcionBITA += ", Factor Riesgo: " & txtRiesgoTrab.Text.Trim
        _descripcionBITA += ", Representante: " & txtRepresentante.Text.Trim
        _descripcionBITA += ", Ocupacion: " & txtOcupacion.Text.Trim

        CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh object per click, so nothing from a failed attempt is reused.
        mREGPAT = New CLS_GENERAL
        ' Nothing is sent or logged when validation fails; ValidaCapturas has already shown the
        ' message.
        If ValidaCapturas() Then
            Try
                With mREGPAT
                    .CveRegPatronal = txtRegistro.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Actividad = txtActividad.Text.Trim
                    .Calle = txtCalle.Text.Trim
                    .Colonia = txtColonia.Text.Trim
                    .Poblacion = txtPoblacion.Text.Trim
                    .Municipio = txtMunicipio.Text.Trim
                    .Estado = txtEstado.Text.Trim
                    .Cp = txtCp.Text.Trim
                    .Telefono1 = txtTelefono1.Text.Trim
                    .Telefono2 = txtTelefono2.Text.Trim
                    .Telefono3 = txtTelefono3.Text.Trim
                    .Representante = txtRepresentante.Text.Trim
                    .Ocupacion = txtOcupacion.Text.Trim
                    .Guia = txtGuiaMagnetica.Text.Trim
                    ' Zone and class are sent as the combos' display text, not their indexes.
                    .Zona = cmbZona.Text.Trim
                    .Clase = cmbClase.Text.Trim
                    .Riesgo = txtRiesgoTrab.Text.Trim
                    .Usuario = _usuario.Trim
                End With
                If mREGPAT.ActualizaRegPatronal() <> 0 Then Exit Sub

                ' The save log is built only after ActualizaRegPatronal returns 0. A failed save
                ' shows its message, returns -1 and leaves with no entry written.
                _descripcionBITA = "CATALOGO REGISTRO PATRONAL, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Registro: " & txtRegistro.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA += ", Zona: " & cmbZona.Text.Trim
                _descripcionBITA += ", Clase: " & cmbClase.Text.Trim
                _descripcionBITA += ", Factor Riesgo: " & txtRiesgoTrab.Text.Trim
                _descripcionBITA += ", Representante: " & txtRepresentante.Text.Trim
                _descripcionBITA += ", Ocupacion: " & txtOcupacion.Text.Trim
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub ValidaExiste()

        Dim str As String = txtRegistro.Text.Trim()
        ' An empty key fetches the whole catalog, which is then filtered locally on cve13.
        dtREGPATRONAL2 = CLS_GENERAL.GetCatRegPatronal("")
        Dim drFiltro() As DataRow = dtREGPATRONAL2.Select("cve13='" & txtRegistro.Text.Trim.Replace("'", "''") & "'")

        ' Determine if a DataRow matches row. 
        If drFiltro.Length > 0 Then
            ' A duplicate only clears the box and returns focus to it; the save path does not
            ' repeat this check.
            MessageBox.Show("El registro patronal ya Existe.", _
                         "Presione el botón para continuar", _
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtRegistro.Text = ""
            txtRegistro.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Starts as True and turns False at the first failing check; checks run in order, so only the
    ''' first missing field is reported and focused.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True
        If txtRegistro.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Registro", _
                         "Presione el botón para continuar", _
                         MessageBoxButtons.OK, MessageBoxIcon.Error)

            txtRegistro.Focus()

        ElseIf txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", _
                        "Presione el botón para continuar", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)

            txtDescripcion.Focus()
        End If

    End Function


    Private Sub txtRegistro_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegistro.LostFocus
        ValidaExiste()
    End Sub

    ''' <summary>
    ''' Errors are shown but not raised, so a caller such as btnAceptar_Click still shows its
    ''' confirmation after a logging failure.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; a 2500-character text loses its last 500,
            ' and shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With mPARAMETROS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                ' The logged user comes from gUSUARIO, not from the usuario property this form
                ' receives.
                .Bita_Usuario = gUSUARIO.Login.Trim
                ' Records the executable path plus the form's name, so the entry identifies which
                ' screen produced it.
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
