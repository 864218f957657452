' Drives the catalog screens of the capture program end to end: each test opens a form, fills its
' controls, presses its buttons and then reads the database to see what the screen stored. Ctl
' reads controls by name and Llama calls private handlers through reflection. Valor runs one
' scalar SQL statement with name/value parameters and serves both to clean or seed rows before a
' test and to check columns afterwards. Avisos collects the message texts a block raises, so tests
' can assert them. Responde answers modal dialogs raised during a click.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CAPTURAS
Imports Requisicion = LORVAVEX.ESPIRIT.Layers.Entity.CLS_RequisicionTrabajadorInfo

''' <summary>
''' Pantallas de catálogo de CAPTURAS.exe (007) que abren las claves 51, 52, 55, 56, 57, 58 y 59 contra db/
''' (033_capturas_pantallas.sql) por el stand-in: cada prueba llena los controles de la pantalla, oprime sus botones
''' y lee lo que quedó en la base. Los controles y los procedimientos de las formas son Friend/Private: se alcanzan
''' por reflexión, como los alcanza el diseñador.
''' </summary>
Public Class CAPTURAS_Pantallas_Tests

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so this setup runs before every test: it
    ''' connects, logs in as ADMIN and points the system connection string at the same database that
    ''' Valor queries.
    ''' </summary>
    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN"}
        ' Como el SUB_MAIN de CAPTURAS: la capa de 038 (requisiciones) lee la base del sistema de la configuración de PROCNASA.
        Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST = Conexion
    End Sub

    ''' <summary>
    ''' Designer controls declared WithEvents compile to properties in Visual Basic, which is why
    ''' this looks up a property and not a field; NonPublic is needed because they are Friend. A
    ''' misspelled name makes GetProperty return Nothing and the test fails on GetValue.
    ''' </summary>
    Private Shared Function Ctl(Of T)(ByVal frm As Form, ByVal nombre As String) As T
        Return CType(frm.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    ''' <summary>
    ''' Calls a Friend or Private handler by name, as the screen's own events would. A name with
    ''' several overloads would make GetMethod throw, and an exception inside the handler arrives
    ''' wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Sub Llama(ByVal frm As Object, ByVal metodo As String, ByVal ParamArray args() As Object)
        frm.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Sub

    Private Shared Function Valor(ByVal sql As String, ByVal ParamArray pares() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            For i As Integer = 0 To pares.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(pares(i)), pares(i + 1))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Registro patronal (clave 57): alta, clave repetida, edición del mismo registro.</summary>
    <Fact>
    Public Sub RegistroPatronal_AltaRepetidoYCambio()
        ' Clears any row left by an earlier run so the first save is a true insert.
        Valor("DELETE FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC570011 With {.Operacion = "A", .usuario = "ADMIN"}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtRegistro").Text = "T5700000001"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "REGISTRO DE PRUEBA"
                    Ctl(Of TextBox)(frm, "txtRiesgoTrab").Text = "2.5984"
                    ' Index 2 of the class combo is stored as III, as the check on txt329 below
                    ' shows.
                    Ctl(Of ComboBox)(frm, "cmbClase").SelectedIndex = 2
                    ' The first click saves the new record; ValidaExiste then sees the same key
                    ' already in the table.
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    ' La misma clave otra vez: al salir del campo la pantalla la rechaza y la borra.
                    Llama(frm, "ValidaExiste")
                    Assert.Equal("", Ctl(Of TextBox)(frm, "txtRegistro").Text)
                End Using
            End Sub)
        ' Distinct drops repeated messages and OrderBy makes the check independent of the order
        ' they were raised in.
        Assert.Equal({"El registro patronal ya Existe.", "Registro Actualizado"}, avisos1.Distinct().OrderBy(Function(a) a).ToArray())
        ' The columns are joined with '|' so one scalar query checks description, class and risk
        ' together.
        Assert.Equal("REGISTRO DE PRUEBA|III|2.5984", Valor("SELECT txt8 || '|' || txt329 || '|' || num156 FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001"))

        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                ' Edit mode loads the record named by CveRegPat, so the first assert proves the
                ' load and the next that the key can no longer change.
                Using frm As New NC570011 With {.Operacion = "E", .usuario = "ADMIN", .CveRegPat = "T5700000001"}
                    frm.Show()
                    Assert.Equal("REGISTRO DE PRUEBA", Ctl(Of TextBox)(frm, "txtDescripcion").Text)
                    Assert.False(Ctl(Of TextBox)(frm, "txtRegistro").Enabled)
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "REGISTRO CAMBIADO"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"Registro Actualizado"}, avisos2.Distinct().ToArray())
        Assert.Equal("REGISTRO CAMBIADO", Valor("SELECT txt8 FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001"))
        ' A count of 1 proves the edit updated the existing row rather than inserting a second
        ' one.
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001")))
    End Sub

    ''' <summary>Empresas (clave 56): alta con los catálogos de sus combos, RFC faltante, clave repetida, edición y logo
    ''' (NC440011 desde el botón Logo).</summary>
    <Fact>
    Public Sub Empresa_AltaValidacionesCambioYLogo()
        Valor("DELETE FROM dbENC102 WHERE cve153 = @C", "@C", "T56")
        Valor("DELETE FROM dbCOMPANIA_LOGO WHERE CLAVE_COMPANIA = @C", "@C", "T56")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                ' An empty CveEmpresa with Operacion "A" opens a blank screen for a new company.
                Using frm As New NC560011 With {.Operacion = "A", .usuario = "ADMIN", .CveEmpresa = ""}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtCveEmpresa").Text = "T56"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "EMPRESA DE PRUEBA 56"
                    ' The first save has no RFC, so the screen rejects it and no row exists yet.
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    Assert.Null(Valor("SELECT cve153 FROM dbENC102 WHERE cve153 = @C", "@C", "T56"))
                    Ctl(Of TextBox)(frm, "txtRfc").Text = "EPR560101AB1"
                    Ctl(Of TextBox)(frm, "txtiva").Text = "16"
                    Ctl(Of CheckBox)(frm, "chkAplicarCC").Checked = True
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    Llama(frm, "ValidaExiste")
                End Using
            End Sub)
        Assert.Contains("Debe capturar : RFC", avisos1)
        Assert.Contains("Registro Actualizado", avisos1)
        Assert.Contains("Clave de empresa ya Existe.", avisos1)
        ' CC_APLICA reads 1 from the checked box and clave_perfil 999 comes from the screen, since
        ' the test never sets it.
        Assert.Equal("EMPRESA DE PRUEBA 56|EPR560101AB1|16|1|999", Valor("SELECT txt204 || '|' || txt205 || '|' || IVA || '|' || CC_APLICA || '|' || clave_perfil FROM dbENC102 WHERE cve153 = @C", "@C", "T56"))

        ' An 8 by 4 bitmap: width 8 differs from the height, so reading Width = 8 back proves the
        ' stored image is this one.
        Dim logo As String = IO.Path.Combine(IO.Path.GetTempPath(), "CAPTURAS_logo_prueba.bmp")
        Using bmp As New Drawing.Bitmap(8, 4)
            bmp.Save(logo, Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC560011 With {.Operacion = "E", .usuario = "ADMIN", .CveEmpresa = "T56"}
                    frm.Show()
                    Assert.Equal("EPR560101AB1", Ctl(Of TextBox)(frm, "txtRfc").Text)
                    Assert.True(Ctl(Of CheckBox)(frm, "chkAplicarCC").Checked)
                    Ctl(Of TextBox)(frm, "txtCalle").Text = "AV JUAREZ 56"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
                ' The logo screen opens for the company with an empty branch; Archivo is set after
                ' Show so the load does not overwrite it.
                Using frm As New NC440011 With {.CveEmpresa = "T56", .CveSucursal = "", .Operacion = "E"}
                    frm.Show()
                    frm.Archivo = logo
                    Ctl(Of Button)(frm, "btnGrabar").PerformClick()
                End Using
                ' A second instance reads the logo back from the table instead of the file just
                ' chosen.
                Using frm As New NC440011 With {.CveEmpresa = "T56", .CveSucursal = "", .Operacion = "E"}
                    frm.Show()
                    Assert.Equal(8, Ctl(Of PictureBox)(frm, "picLogo").Image.Width)
                End Using
            End Sub)
        Assert.Equal({"Registro Actualizado", "Logo Actualizado"}, avisos2.Distinct().ToArray())
        Assert.Equal("AV JUAREZ 56", Valor("SELECT txt206 FROM dbENC102 WHERE cve153 = @C", "@C", "T56"))
        Assert.True(IO.File.Exists(logo))
        ' The stored bytes must equal the file exactly, so the image is saved as is.
        Assert.Equal(IO.File.ReadAllBytes(logo), CType(Valor("SELECT logo FROM dbCOMPANIA_LOGO WHERE CLAVE_COMPANIA = @C", "@C", "T56"), Byte()))
        ' Fuera la empresa de prueba: cae en el grupo 001 y los prefiltros de reportes la ordenan antes que la 001.
        Valor("DELETE FROM dbENC102 WHERE cve153 = @C", "@C", "T56")
        Valor("DELETE FROM dbCOMPANIA_LOGO WHERE CLAVE_COMPANIA = @C", "@C", "T56")
    End Sub

    ''' <summary>Empresas (clave 56): la empresa 001 sembrada, con sólo clave, nombre y RFC, se abre para editar: las
    ''' columnas nulas toman sus valores por omisión y la pantalla carga sin error.</summary>
    <Fact>
    Public Sub Empresa_EdicionConColumnasNulas()
        ' Company 001 is seeded with only key, name and RFC; an empty message list means loading
        ' the null columns raised no error.
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC560011 With {.Operacion = "E", .usuario = "ADMIN", .CveEmpresa = "001"}
                    frm.Show()
                    Assert.Equal("EPR010101AB1", Ctl(Of TextBox)(frm, "txtRfc").Text)
                    Assert.Equal("", Ctl(Of TextBox)(frm, "txtCalle").Text)
                    Assert.False(Ctl(Of CheckBox)(frm, "chkAplicaCRP").Checked)
                End Using
            End Sub)
        Assert.Empty(avisos1)
    End Sub

    ''' <summary>Sucursales (clave 58) de la empresa 001: alta con su registro patronal, clave repetida y edición.</summary>
    <Fact>
    Public Sub Sucursal_AltaRepetidoYCambio()
        ' The branch and the patronal registry with CVE_ENC 9058 are removed first so reruns can
        ' insert them again.
        Valor("DELETE FROM dbENC7 WHERE cve16 = @C", "@C", "T58")
        Valor("DELETE FROM dbENC128 WHERE CVE_ENC = 9058")
        ' The branch combo only lists existing registries, so this one must exist before the
        ' screen opens.
        Valor("INSERT INTO dbENC128 (CVE_ENC, cve13, txt8) VALUES (9058, 'T5800000001', 'REGISTRO 58')")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC580011 With {.Operacion = "A", .usuario = "ADMIN", .CveEmpresa = "001", .CveSucursal = ""}
                    frm.Show()
                    Ctl(Of ComboBox)(frm, "cmbRegPatronal").SelectedValue = "T5800000001"
                    Ctl(Of TextBox)(frm, "txtCveSucursal").Text = "T58"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "SUCURSAL 58"
                    Ctl(Of TextBox)(frm, "txtCp").Text = "78000"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    ' ValidaExiste finds T58 already saved and clears the key box.
                    Llama(frm, "ValidaExiste")
                    Assert.Equal("", Ctl(Of TextBox)(frm, "txtCveSucursal").Text)
                End Using
                Using frm As New NC580011 With {.Operacion = "E", .usuario = "ADMIN", .CveEmpresa = "001", .CveSucursal = "T58"}
                    frm.Show()
                    Assert.Equal("SUCURSAL 58", Ctl(Of TextBox)(frm, "txtDescripcion").Text)
                    Assert.Equal("T5800000001", Ctl(Of ComboBox)(frm, "cmbRegPatronal").SelectedValue)
                    Ctl(Of TextBox)(frm, "txtColonia").Text = "CENTRO"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"La sucursal ya Existe.", "Registro Actualizado"}, avisos1.Distinct().OrderBy(Function(a) a).ToArray())
        ' num148 holds the postal code and txt317 the colony set in the later edit, proving both
        ' saves landed on one row.
        Assert.Equal("001|SUCURSAL 58|T5800000001|78000|CENTRO", Valor("SELECT clave_empresa || '|' || txt12 || '|' || txt163 || '|' || num148 || '|' || txt317 FROM dbENC7 WHERE cve16 = @C", "@C", "T58"))
        ' Fuera la sucursal de prueba: los prefiltros de reportes marcan todas las de la empresa 001.
        Valor("DELETE FROM dbENC7 WHERE cve16 = @C", "@C", "T58")
        Valor("DELETE FROM dbENC128 WHERE CVE_ENC = 9058")
    End Sub

    ''' <summary>Catálogo de conceptos (clave 51): orden faltante, alta de una deducción con su referencia del SAT, clave
    ''' repetida y edición.</summary>
    <Fact>
    Public Sub Concepto_AltaValidacionesYCambio()
        Valor("DELETE FROM dbENC49 WHERE cve93 = @C", "@C", "T51")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC510011 With {.Operacion = "A"}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtClave").Text = "T51"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "CUOTA SINDICAL"
                    ' Without an order value the save is refused and no row is written.
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    Assert.Null(Valor("SELECT cve93 FROM dbENC49 WHERE cve93 = @C", "@C", "T51"))
                    Ctl(Of TextBox)(frm, "txtOrden").Text = "51"
                    ' Index 1 of the type combo is stored as D in cve94.
                    Ctl(Of ComboBox)(frm, "cmbTipo").SelectedIndex = 1
                    Ctl(Of ComboBox)(frm, "cmbReferenciaSAT").SelectedValue = "004"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    Llama(frm, "ValidaExiste")
                End Using
            End Sub)
        Assert.Contains("Debe capturar : Orden", avisos1)
        Assert.Contains("Registro Actualizado", avisos1)
        Assert.Contains("Clave de Concepto ya Existe.", avisos1)
        ' cve99 = 0 and cve95 = V are values the screen writes for fields the test leaves alone.
        Assert.Equal("CUOTA SINDICAL|D|51|004|0|V", Valor("SELECT txt79 || '|' || cve94 || '|' || num64 || '|' || REFERENCIA_SAT || '|' || cve99 || '|' || cve95 FROM dbENC49 WHERE cve93 = @C", "@C", "T51"))

        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC510011 With {.Operacion = "E", .cve_concepto = "T51"}
                    frm.Show()
                    Assert.Equal("CUOTA SINDICAL", Ctl(Of TextBox)(frm, "txtDescripcion").Text)
                    Assert.Equal("004", Ctl(Of ComboBox)(frm, "cmbReferenciaSAT").SelectedValue)
                    ' Index 0 of the validity combo is stored as B, replacing V.
                    Ctl(Of ComboBox)(frm, "cmbVigente").SelectedIndex = 0
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"Registro Actualizado"}, avisos2.Distinct().ToArray())
        Assert.Equal("B", Valor("SELECT cve95 FROM dbENC49 WHERE cve93 = @C", "@C", "T51"))
    End Sub

    ''' <summary>Catálogo de conceptos (clave 51): una percepción con ISPT Art. 80 que pasa a deducción queda sin ISPT
    ''' (Reglamento 0).</summary>
    <Fact>
    Public Sub Concepto_CambioDeTipoQuitaISPT()
        Valor("DELETE FROM dbENC49 WHERE cve93 = @C", "@C", "T5R")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC510011 With {.Operacion = "A"}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtClave").Text = "T5R"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "PERCEPCION CON ISPT"
                    Ctl(Of TextBox)(frm, "txtOrden").Text = "52"
                    ' Index 0 of the ISPT combo is the calculation that the later type change
                    ' removes.
                    Ctl(Of ComboBox)(frm, "cmbCalculoISPT").SelectedIndex = 0
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
                Using frm As New NC510011 With {.Operacion = "E", .cve_concepto = "T5R"}
                    frm.Show()
                    Assert.Equal(0, Ctl(Of ComboBox)(frm, "cmbCalculoISPT").SelectedIndex)
                    ' Changing the type to index 1 moves the ISPT combo from index 0 to index 3,
                    ' and the save stores cve99 = 0.
                    Ctl(Of ComboBox)(frm, "cmbTipo").SelectedIndex = 1
                    Assert.Equal(3, Ctl(Of ComboBox)(frm, "cmbCalculoISPT").SelectedIndex)
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Contains("Registro Actualizado", avisos1)
        Assert.Equal("D|0", Valor("SELECT cve94 || '|' || cve99 FROM dbENC49 WHERE cve93 = @C", "@C", "T5R"))
        ' Removes the concept so later runs start from scratch.
        Valor("DELETE FROM dbENC49 WHERE cve93 = @C", "@C", "T5R")
    End Sub

    ''' <summary>Frecuencias de pago (clave 52) de la empresa 001: alta de una nómina quincenal, su calendario 2027
    ''' (NC450011: 24 quincenas con sus parámetros de mes y bimestre), clave repetida, cambio del periodo actual
    ''' cuando el actual tiene cálculo (NC52A011 pide confirmar; con SI borra el cálculo) y sus recibos (NC520012).</summary>
    <Fact>
    Public Sub FrecuenciaPago_AltaCalendarioCambioDePeriodoYRecibos()
        ' Deletes in dependency order: period parameters first, found through dbDET46 and dbENC46,
        ' then the calendar details, then the header. Removing the parents first would leave the
        ' subquery nothing to match, and the parameter rows would remain.
        Valor("DELETE FROM dbENC45 WHERE NUM_DOC IN (SELECT d.num49 FROM dbDET46 d JOIN dbENC46 e ON e.NUM_DOC = d.NUM_DOC WHERE e.clave_empresa = '001' AND e.cve63 = '97')")
        Valor("DELETE FROM dbDET46 WHERE NUM_DOC IN (SELECT e.NUM_DOC FROM dbENC46 e WHERE e.clave_empresa = '001' AND e.cve63 = '97')")
        Valor("DELETE FROM dbENC46 WHERE clave_empresa = '001' AND cve63 = '97'")
        Valor("DELETE FROM dbEMPLEADOS_CALCULADOS WHERE TIPO_NOMINA = '97'")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                ' TipoNomina is empty for a new frequency; its key 97 is typed into the screen.
                Using frm As New NC520011 With {.Operacion = "A", .usuario = "ADMIN", .CveEmpresa = "001", .DesEmpresa = "EMPRESA", .TipoNomina = ""}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtFrecuencia").Text = "97"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "QUINCENAL DE PRUEBA"
                    Ctl(Of ComboBox)(frm, "cmbCategoria").SelectedIndex = 3
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    ' After saving, the button to generate the calendar becomes visible.
                    Assert.True(Ctl(Of Button)(frm, "btnGenerarCal").Visible)
                    Llama(frm, "ValidaExiste")
                End Using
                Using frm As New NC450011 With {.TipoNomina = "97", .Descripcion = "QUINCENAL DE PRUEBA", .Categoria = "QUINCENAL", .usuario = "ADMIN", .CveEmpresa = "001"}
                    frm.Show()
                    Ctl(Of NumericUpDown)(frm, "nudEjercicio").Value = 2027
                    Ctl(Of Button)(frm, "btnGenerar").PerformClick()
                    ' One row per quincena: 12 months times 2 gives 24.
                    Assert.Equal(24, Ctl(Of DataGridView)(frm, "dgCalendario").RowCount)
                    ' Apply writes the calendar, raising the saved-calendars message.
                    Ctl(Of Button)(frm, "btnAplicar").PerformClick()
                End Using
            End Sub)
        Assert.Contains("Registro Actualizado", avisos1)
        Assert.Contains("Frecuencia de Pago ya Existe.", avisos1)
        Assert.Contains("Calendarios de Nomina Guardados", avisos1)
        ' Joins each period detail to its header and its parameter row; later queries append
        ' filters to it.
        Const Periodos As String = "FROM dbDET46 d JOIN dbENC46 e ON e.NUM_DOC = d.NUM_DOC JOIN dbENC45 p ON p.NUM_DOC = d.num49 WHERE e.clave_empresa = '001' AND e.cve63 = '97'"
        Assert.Equal(24, CInt(Valor("SELECT COUNT(*) " & Periodos)))
        ' Period 04 is the second half of the second month: days 16 through 28 inclusive give 13
        ' in num48, followed by its month and bimestre parameters.
        Assert.Equal("2027-02-16|2027-02-28|13|NO|SI|SI|FEBRERO", Valor("SELECT to_char(d.fha64, 'YYYY-MM-DD') || '|' || to_char(d.fha65, 'YYYY-MM-DD') || '|' || d.num48 || '|' || p.cve65 || '|' || p.cve66 || '|' || p.cve70 || '|' || p.cve73 " & Periodos & " AND d.cve64 = '202704'"))
        ' The first generated period becomes the current one.
        Assert.Equal("202701", Valor("SELECT txt61 FROM dbENC46 WHERE clave_empresa = '001' AND cve63 = '97'"))

        ' El periodo actual ya se calculó: cambiarlo pide confirmación; sin ella el cálculo queda.
        Valor("INSERT INTO dbEMPLEADOS_CALCULADOS (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR) VALUES ('001', '97', '202701', '0001')")
        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC520011 With {.Operacion = "E", .usuario = "ADMIN", .CveEmpresa = "001", .DesEmpresa = "EMPRESA", .TipoNomina = "97"}
                    frm.Show()
                    Assert.Equal("202701", Ctl(Of ComboBox)(frm, "cmbPeriodos").Text)
                    Ctl(Of ComboBox)(frm, "cmbPeriodos").SelectedValue = "202702"
                    ' This save changes the current period and warns, but leaves the calculation
                    ' alone, so the count stays 1.
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Contains("Cambio de Periodo Actual", avisos2)
        Assert.Contains("Registro Actualizado", avisos2)
        Assert.Equal("202702", Valor("SELECT txt61 FROM dbENC46 WHERE clave_empresa = '001' AND cve63 = '97'"))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM dbEMPLEADOS_CALCULADOS WHERE TIPO_NOMINA = '97'")))
        Dim avisos3 As List(Of String) = Avisos(
            Sub()
                ' The confirmation screen needs SI typed: the first click only warns and keeps the
                ' row; the second deletes the calculation.
                Using frm As New NC52A011 With {.TipoNomina = "97", .CveEmpresa = "001", .PeriodoActual = "202701", .PeriodoNuevo = "202702"}
                    frm.Show()
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM dbEMPLEADOS_CALCULADOS WHERE TIPO_NOMINA = '97'")))
                    Ctl(Of TextBox)(frm, "txtConfirmar").Text = "SI"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
                ' On the receipts screen, index 0 and index 1 of the two combos both store the
                ' same report name, and the checkbox stores SI.
                Using frm As New NC520012 With {.CveEmp = "001", .CveNom = "97"}
                    frm.Show()
                    Ctl(Of ComboBox)(frm, "cmbOriginal").SelectedIndex = 0
                    Ctl(Of ComboBox)(frm, "cmbPenOriginal").SelectedIndex = 1
                    Ctl(Of CheckBox)(frm, "chkPreferencia").Checked = True
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"Debe escribir SI para confirmar", "Registro Actualizado"}, avisos3.Distinct().ToArray())
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM dbEMPLEADOS_CALCULADOS WHERE TIPO_NOMINA = '97'")))
        Assert.Equal("RPT_RECIBO_ClaveTrabajador.rpt|RPT_RECIBO_ClaveTrabajador.rpt|SI", Valor("SELECT RECIBO_ORIGINAL || '|' || RECIBOPEN_ORIGINAL || '|' || PREFERENCIA_RECIBO FROM dbENC46 WHERE clave_empresa = '001' AND cve63 = '97'"))
    End Sub

    ''' <summary>Documentos varios (clave 55): la constancia de dos trabajadores de la 001 carga sus datos y los de la
    ''' pantalla para el reporte, que se ve en CR_VISOR; un documento cuyo reporte no existe se avisa.</summary>
    <Fact>
    Public Sub DocumentosVarios_CargaTrabajadoresEImprime()
        ' Las rutas del catálogo de documentos son relativas a la carpeta del programa (bin/).
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        ' Clears the selection left by earlier runs for ADMIN and seeds a document type whose
        ' report file does not exist.
        Valor("DELETE FROM dbTRABAJADORES_CONTRATO WHERE USUARIO = 'ADMIN'")
        Valor("DELETE FROM dbENC23 WHERE cve40 = 'T55'")
        Valor("INSERT INTO dbENC23 (CVE_ENC, cve40, txt29, txt30, TIPO) VALUES (9055, 'T55', 'FORMATO SIN REPORTE', 'reportes/NO_EXISTE_T55.rpt', 'DF')")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC550010
                    frm.Show()
                    ' The left grid lists the workers of the company; the check fixes the order
                    ' 0001, 0002, 0003.
                    Dim lista As DataTable = CType(Ctl(Of DataGrid)(frm, "dgTrabajadores1").DataSource, DataTable)
                    Assert.Equal({"0001", "0002", "0003"}, lista.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_TRABAJADOR"))).ToArray())
                    ' El renglón actual de la lista (0002, luego 0003) pasa a la selección.
                    Dim renglon As BindingManagerBase = frm.BindingContext(lista)
                    renglon.Position = 1
                    Ctl(Of Button)(frm, "btnSelect").PerformClick()
                    renglon.Position = 1
                    Ctl(Of Button)(frm, "btnSelect").PerformClick()
                    Ctl(Of TextBox)(frm, "txtHrTrabajador").Text = "09:00 A 18:00"
                    Ctl(Of TextBox)(frm, "txtDiasDescanso").Text = "DOMINGO"
                    Ctl(Of ComboBox)(frm, "cmbTipoDocumento").SelectedValue = "CL"
                    ' A document type whose report exists opens the viewer, which shows up as the
                    ' CR_VISOR text.
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    Ctl(Of ComboBox)(frm, "cmbCategoria").SelectedIndex = 1
                    Ctl(Of ComboBox)(frm, "cmbTipoDocumento").SelectedValue = "T55"
                    ' With T55 selected, the missing report path is reported instead of opened.
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"CR_VISOR", "No existe documento : reportes/NO_EXISTE_T55.rpt"}, avisos1.Distinct().ToArray())
        ' string_agg orders by worker key; the CASE expands only 0002, so 0003 appears with an
        ' empty tail.
        Assert.Equal("0002|MARIA GARCIA RUIZ|09:00 A 18:00|DOMINGO;0003|", Valor("SELECT string_agg(CLAVE_TRABAJADOR || '|' || CASE WHEN CLAVE_TRABAJADOR = '0002' THEN NOMBRE || '|' || HORARIO || '|' || DIAS_DESCANSO ELSE '' END, ';' ORDER BY CLAVE_TRABAJADOR) FROM dbTRABAJADORES_CONTRATO WHERE USUARIO = 'ADMIN' AND TIPO_DOCUMENTO = 'CL'"))
    End Sub

    ''' <summary>Requisiciones de personal (NC820010, sin clave de menú, con su captura NC810010): alta, se ve entre las
    ''' activas y no entre las inactivas, cambio, borrado que no se confirma y borrado confirmado.</summary>
    <Fact>
    Public Sub Requisicion_AltaListaCambioYBorrado()
        ' Clears rows from earlier runs by their test name, since the ID is assigned on insert.
        Valor("DELETE FROM dbREQTRABAJADOR WHERE Nombres = 'PRUEBA REQUISICION'")
        Dim id As Integer
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC810010
                    frm.Show()
                    ' The capture fields sit inside a panel, so they are reached through its
                    ' Controls collection by name.
                    Dim campos As Panel = Ctl(Of Panel)(frm, "pnlCampos")
                    campos.Controls("txtNombres").Text = "PRUEBA REQUISICION"
                    campos.Controls("txtcve_Puesto").Text = "AUX"
                    campos.Controls("txtsalario_Diario").Text = "450.5"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    ' The new ID is read from the form's entity after saving and drives every
                    ' later query.
                    id = frm.RequisicionInfo.ID
                End Using
            End Sub)
        Assert.Equal({"Registro Actualizado"}, avisos1.Distinct().ToArray())
        ' activo comes back true for a new requisition, which is why it appears among the active
        ' ones.
        Assert.Equal("AUX|450.5|true", Valor("SELECT cve_Puesto || '|' || salario_Diario || '|' || activo FROM dbREQTRABAJADOR WHERE ID = @I", "@I", id))
        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC820010
                    frm.Show()
                    Dim grid As DataGridView = Ctl(Of DataGridView)(frm, "DatosDataGridView")
                    Assert.Contains(id, CType(grid.DataSource, List(Of Requisicion)).Select(Function(r) r.ID))
                    ' Index 1 switches the grid to inactive requisitions, and the new one must
                    ' drop out.
                    Ctl(Of ComboBox)(frm, "TipoRequisicionComboBox").SelectedIndex = 1
                    Assert.DoesNotContain(id, CType(grid.DataSource, List(Of Requisicion)).Select(Function(r) r.ID))
                End Using
                ' Editing loads the entity through the business layer by ID and hands it to the
                ' capture form.
                Using frm As New NC810010 With {.RequisicionInfo = New Global.LORVAVEX.ESPIRIT.Layers.Business.CLS_RequisicionTrabajadorBAL().GetEntityObjects(id)}
                    frm.Show()
                    Ctl(Of Panel)(frm, "pnlCampos").Controls("txtcve_Puesto").Text = "GER"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal("GER", Valor("SELECT cve_Puesto FROM dbREQTRABAJADOR WHERE ID = @I", "@I", id))
        ' Eliminar pregunta: sin confirmar no borra; con Sí, sí.
        For Each respuesta As String In {"", "Yes"}
            Using frm As New NC820010
                frm.Show()
                Dim grid As DataGridView = Ctl(Of DataGridView)(frm, "DatosDataGridView")
                ' Puts the current cell on the row whose first cell holds the ID; First throws if
                ' the row is not listed.
                grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells(0).Value) = id).Cells(0)
                Responde(respuesta, Sub() Ctl(Of Button)(frm, "deleteButton").PerformClick())
            End Using
            Assert.Equal(If(respuesta = "", 1, 0), CInt(Valor("SELECT COUNT(*) FROM dbREQTRABAJADOR WHERE ID = @I", "@I", id)))
        Next
    End Sub

    ''' <summary>Corre la acción oprimiendo en cada MessageBox el botón de ese texto (vacío: lo cierra sin respuesta).</summary>
    Private Shared Sub Responde(ByVal boton As String, ByVal accion As Action)
        ' The WinForms Timer ticks through the message loop, which a modal dialog keeps running,
        ' so it can act while accion is still blocked in the click. Every 100 ms it presses the
        ' matching button on each modal form, ignoring & mnemonics, or closes a form that has
        ' none.
        Using reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                        Dim b As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(c) c.Text.Replace("&", "") = boton)
                        If b IsNot Nothing Then b.PerformClick() Else f.Close()
                    Next
                End Sub
            reloj.Start()
            accion()
            reloj.Stop()
        End Using
    End Sub

    ''' <summary>Parámetros (clave 59) de la empresa 001: alta de los parámetros de la empresa (sucursal vacía), días
    ''' a aplicar fuera de rango, edición y el juego de parámetros de proyección del ejercicio.</summary>
    <Fact>
    Public Sub Parametros_AltaRangoCambioYProyeccion()
        ' Removes the company-level parameters (empty branch) and their projection so the first
        ' save is an insert.
        Valor("DELETE FROM dbPARAMS02 WHERE CLAVE_COMPANIA = '001' AND CLAVE_SUCURSAL = ''")
        Valor("DELETE FROM dbPARAMS02_PROY WHERE CLAVE_COMPANIA = '001' AND CLAVE_SUCURSAL = ''")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC410012 With {.Operacion = "A", .usuario = "ADMIN", .CveEmpresa = "001", .CveSucursal = ""}
                    frm.Show()
                    Assert.Equal("", Ctl(Of ComboBox)(frm, "cmbSucursales").SelectedValue)
                    Ctl(Of TextBox)(frm, "txtFormulario").Text = "NOMINABASE"
                    Ctl(Of TextBox)(frm, "txtCuotaSindicalC").Text = "30"
                    Ctl(Of TextBox)(frm, "txtTipoTrabajador").Text = "C"
                    Ctl(Of TextBox)(frm, "txtDiasAplicar").Text = "20"
                    ' 20 days is over the limit: ValidaValores warns with a maximum of 16 and
                    ' rewrites the box to 15.
                    Llama(frm, "ValidaValores")
                    Assert.Equal("15", Ctl(Of TextBox)(frm, "txtDiasAplicar").Text)
                    ' Index 1 of the operation mode is stored as the text CONTRATO POR HONORARIOS.
                    Ctl(Of ComboBox)(frm, "cmbModoOperacion").SelectedIndex = 1
                    Ctl(Of Button)(frm, "btnGrabar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"Dias Fuera de Rango (Maximo 16)", "La informaciòn se grabò correctamente"}, avisos1.Distinct().ToArray())
        Assert.Equal("NOMINABASE|30|15|C|CONTRATO POR HONORARIOS", Valor("SELECT CLAVE_FORMULARIO || '|' || cuota_sindical_c || '|' || Dias_Aplica || '|' || Tipo_Trabajador || '|' || modo_operacion FROM dbPARAMS02 WHERE CLAVE_COMPANIA = '001' AND CLAVE_SUCURSAL = ''"))

        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC410012 With {.Operacion = "E", .usuario = "ADMIN", .CveEmpresa = "001", .CveSucursal = ""}
                    frm.Show()
                    Assert.Equal("30", Ctl(Of TextBox)(frm, "txtCuotaSindicalC").Text)
                    Assert.Equal("CONTRATO POR HONORARIOS", Ctl(Of ComboBox)(frm, "cmbModoOperacion").Text)
                    Ctl(Of TextBox)(frm, "txtCuotaSindicalC").Text = "35"
                    Ctl(Of Button)(frm, "btnGrabar").PerformClick()
                    ' Parámetros de proyección del ejercicio: parten de los de la empresa.
                    Ctl(Of ComboBox)(frm, "cmbParametro").SelectedIndex = 1
                    Assert.True(Ctl(Of TabControl)(frm, "TabControl1").TabPages.Contains(Ctl(Of TabPage)(frm, "TabPage4")))
                    Assert.Equal("35", Ctl(Of TextBox)(frm, "txtCuotaSindicalC").Text)
                    Ctl(Of TextBox)(frm, "txtSalMin").Text = "300"
                    Ctl(Of TextBox)(frm, "txtAumento").Text = "5.5"
                    Ctl(Of Button)(frm, "btnGrabar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"La informaciòn se grabò correctamente"}, avisos2.Distinct().ToArray())
        Assert.Equal(35.0, CDbl(Valor("SELECT cuota_sindical_c FROM dbPARAMS02 WHERE CLAVE_COMPANIA = '001' AND CLAVE_SUCURSAL = ''")))
        ' The projection row is stored under the current year, taken from Now.Year.
        Assert.Equal(Now.Year & "|35|300|5.5|NOMINABASE", Valor("SELECT EJERCICIO || '|' || cuota_sindical_c || '|' || SALARIO_MINIMO || '|' || AUMENTO_SALARIO || '|' || CLAVE_FORMULARIO FROM dbPARAMS02_PROY WHERE CLAVE_COMPANIA = '001' AND CLAVE_SUCURSAL = ''"))
    End Sub

End Class
