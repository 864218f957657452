' Drives the worker capture form NC100010 entirely through reflection: Ctl, Txt and Pon reach its
' designer controls by property name, while Llama and Evento invoke its non-public handlers as if
' the user had left a field or clicked a button. Each test opens a form with Abre, fills it
' (mostly through CapturaAlta under the fixed key CLAVE), fires the handlers in the order a user
' would, and collects the message-box texts through Avisos. Results are then checked on a freshly
' opened form and directly in the database with Escalar, which binds the worker key to @T. Tests
' that write data call Borra both before and in Finally, so a failed run leaves no rows behind and
' the next alta does not meet an existing key.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CAPTURAS

''' <summary>
''' ABC de trabajadores de CAPTURAS.exe (007 NC100010, sin clave) por los manejadores de la forma, contra db/
''' (030_espirit.sql, 032_capturas_trabajador.sql) a través del stand-in de SQL Server: alta, consulta por clave y
''' cambio del trabajador, documentos, fotografía, RFC, salario diario integrado, cuentas bancarias e historial; y la
''' ayuda de conceptos de la consulta de acumulados NC300010. Empresa 001 (sucursal MTY, depto ADM, puestos AUX/GER
''' con tipo de factor CONFIANZA).
''' </summary>
Public Class CAPTURAS_Trabajador_Tests

    ''' <summary>
    ''' Worker key used by every test that creates data; Borra and Escalar default to it.
    ''' </summary>
    Private Const CLAVE As String = "9801"

    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN", .Iniciales = "ADM"}
        ' es-MX makes dates typed as "01/02/2025" read as day/month and keeps "." as the decimal
        ' separator, which the expected texts such as "600.00" and "535.35" depend on.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
    End Sub

    Private Shared Function Ctl(Of T)(ByVal frm As Form, ByVal nombre As String) As T
        ' Looks the control up as a property, not a field, because VB exposes WithEvents designer
        ' controls as properties. If the name does not exist, GetProperty returns Nothing and the
        ' call fails with a NullReferenceException instead of returning a default.
        Return CType(frm.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(frm), T)
    End Function

    Private Shared Function Txt(ByVal frm As Form, ByVal nombre As String) As String
        Return Ctl(Of Control)(frm, nombre).Text
    End Function

    Private Shared Sub Pon(ByVal frm As Form, ByVal nombre As String, ByVal texto As String)
        Ctl(Of Control)(frm, nombre).Text = texto
    End Sub

    Private Shared Function Llama(ByVal frm As Form, ByVal metodo As String, ByVal ParamArray args() As Object) As Object
        ' Only non-public instance methods are found, so a public handler name would fail here. An
        ' exception thrown inside the handler reaches the test wrapped in a
        ' TargetInvocationException.
        Return frm.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, args)
    End Function

    ''' <summary>El manejador de un evento: (sender, EventArgs).</summary>
    Private Shared Sub Evento(ByVal frm As Form, ByVal metodo As String, Optional ByVal sender As String = Nothing)
        ' Passes the named control as sender because some handlers are shared by several controls
        ' and branch on which one raised them, for example txtSucursalDeptoPuesto_LostFocus with
        ' txtPuesto or mskFechaAlta_LostFocus with mskFechaIngreso.
        Llama(frm, metodo, If(sender Is Nothing, Nothing, Ctl(Of Object)(frm, sender)), EventArgs.Empty)
    End Sub

    Private Shared Function Escalar(ByVal sql As String, Optional ByVal clave As String = CLAVE) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@T", clave)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Quita al trabajador de prueba y todo lo que su alta escribe.</summary>
    Private Shared Sub Borra(Optional ByVal clave As String = CLAVE)
        ' The order matters: every child delete selects its NUM_DOC through dbENC77 (num76, num74,
        ' num75, num77) or dbENC89. dbDET89 must go before dbENC89, and dbENC77 must be deleted
        ' last; otherwise the subqueries find no keys and the child rows are left behind.
        For Each sql As String In {"DELETE FROM dbENC76 WHERE NUM_DOC IN (SELECT num76 FROM dbENC77 WHERE cve107 = @T)",
                                   "DELETE FROM dbENC70 WHERE NUM_DOC IN (SELECT num74 FROM dbENC77 WHERE cve107 = @T)",
                                   "DELETE FROM dbENC73 WHERE NUM_DOC IN (SELECT num75 FROM dbENC77 WHERE cve107 = @T)",
                                   "DELETE FROM dbENC78 WHERE NUM_DOC IN (SELECT num77 FROM dbENC77 WHERE cve107 = @T)",
                                   "DELETE FROM dbDET89 WHERE NUM_DOC IN (SELECT NUM_DOC FROM dbENC89 WHERE cve139 = @T)",
                                   "DELETE FROM dbENC89 WHERE cve139 = @T", "DELETE FROM dbTRABREQUISITOS WHERE CLAVE_TRABAJADOR = @T",
                                   "DELETE FROM dbTRABHISTORIAL WHERE CLAVE_TRABAJADOR = @T", "DELETE FROM dbENC77 WHERE cve107 = @T"}
            Escalar(sql, clave)
        Next
    End Sub

    Private Shared Function Abre() As NC100010
        Dim frm As New NC100010
        ' Show creates the handles and raises the form's load, so the catalogs and combos the
        ' handlers use are ready before any text is set.
        frm.Show()
        Return frm
    End Function

    ''' <summary>Captura de un alta con todos los obligatorios (y datos en cada pestaña), con la clave de prueba.</summary>
    Private Shared Sub CapturaAlta(ByVal frm As NC100010)
        ' The key is set first, so the later handlers and Grabar work on this worker.
        Pon(frm, "txtClaveTrabajador", CLAVE)
        Pon(frm, "txtPaterno", "RAMIREZ")
        Pon(frm, "txtMaterno", "TORRES")
        Pon(frm, "txtNombre", "LUCIA")
        Pon(frm, "mskFechaAlta", "01/02/2025")
        Pon(frm, "txtSucursal", "MTY")
        Pon(frm, "txtDepto", "ADM")
        Pon(frm, "txtPuesto", "AUX")
        ' Only after this handler runs do the puesto label and the factor type (CONFIANZA for AUX)
        ' exist; the later salary calculation and the consultation assertions depend on them.
        Evento(frm, "txtSucursalDeptoPuesto_LostFocus", "txtPuesto")
        Pon(frm, "txtSueldoDiario", "600")
        ' Raising LostFocus recalculates the derived salary fields from 600, the same way leaving
        ' the field would.
        Evento(frm, "txtSueldoDiario_LostFocus")
        Pon(frm, "txtCalle", "JUAREZ")
        Pon(frm, "txtCP", "64000")
        ' The consultation test later expects MONTERREY and NUEVO LEON, which are never typed
        ' here, only the postal code 64000.
        Evento(frm, "txtCP_LostFocus")
        Ctl(Of DateTimePicker)(frm, "dtpFechaNacimiento").Value = New Date(1990, 5, 17)
        ' Must come after the surnames, name and birth date are set, since the RFC is generated
        ' from them. With RAMIREZ, TORRES, LUCIA and 1990-05-17, the first ten characters are
        ' expected to be RATL900517.
        Evento(frm, "btnGenerarRfc_Click")
        Ctl(Of ComboBox)(frm, "cmbBanco").SelectedValue = "072"
        Pon(frm, "txtCLABE", "072580009801000011")
        Pon(frm, "txtCurp", "RATL900517MNLMRC09")
        Pon(frm, "txtAfiliacion", "43119098011")
        Pon(frm, "txtTurno", "MAT")
        Pon(frm, "txtLocker", "L-12")
        Pon(frm, "txtbeneficiario1", "PEDRO RAMIREZ")
        Pon(frm, "txtporcentaje1", "100")
        ' Only the CURP document is marked; cbActa stays unchecked, and the consultation asserts
        ' exactly that.
        Ctl(Of CheckBox)(frm, "cbCurp").Checked = True
    End Sub

    ''' <summary>
    ''' Alta con los obligatorios, consulta por la clave en una forma nueva con los mismos valores en cada pestaña, y
    ''' cambio (sueldo y calle): los movimientos afiliatorios A y M quedan en dbDET89 y el historial de sucursal.
    ''' </summary>
    <Fact>
    Public Sub Trabajador_AltaConsultaPorClaveYCambio()
        ' Removes leftovers from an earlier failed run, so Grabar performs an alta and not a
        ' change.
        Borra()
        Try
            Dim rfc As String = Nothing
            Dim alta As List(Of String) = Avisos(
                Sub()
                    Using frm As NC100010 = Abre()
                        CapturaAlta(frm)
                        ' The generated RFC is read before saving so the second form can be
                        ' compared against the exact value, including the part after the first ten
                        ' characters.
                        rfc = Txt(frm, "txtRFC")
                        Evento(frm, "btnGrabar_Click")
                    End Using
                End Sub)
            ' Exactly one message is expected, so any validation warning raised during capture
            ' also fails the test.
            Assert.Equal({"Registro Agregado Exitosamente."}, alta.ToArray)
            Assert.Equal("RATL900517", rfc.Substring(0, 10))
            Dim cambio As List(Of String) = Avisos(
                Sub()
                    Using frm As NC100010 = Abre()
                        Pon(frm, "txtClaveTrabajador", CLAVE)
                        ' Leaving the key field is what loads an existing worker into every tab of
                        ' the new form.
                        Evento(frm, "txtClaveTrabajador_LostFocus")
                        Assert.Equal("RAMIREZ", Txt(frm, "txtPaterno"))
                        Assert.Equal("LUCIA", Txt(frm, "txtNombre"))
                        Assert.Equal("01/02/2025", Txt(frm, "mskFechaAlta"))
                        Assert.Equal("AUXILIAR ADMINISTRATIVO", Txt(frm, "lblPuesto"))
                        ' The stored 600 comes back formatted with two decimals.
                        Assert.Equal("600.00", Txt(frm, "txtSueldoDiario"))
                        Assert.Equal("CONFIANZA", Txt(frm, "lblClaveFactor"))
                        Assert.Equal("JUAREZ", Txt(frm, "txtCalle"))
                        Assert.Equal("MONTERREY", Txt(frm, "txtMunicipio"))
                        Assert.Equal("NUEVO LEON", Txt(frm, "cmbEstado"))
                        Assert.Equal(New Date(1990, 5, 17), Ctl(Of DateTimePicker)(frm, "dtpFechaNacimiento").Value.Date)
                        Assert.Equal(rfc, Txt(frm, "txtRFC"))
                        Assert.Equal("072", CStr(Ctl(Of ComboBox)(frm, "cmbBanco").SelectedValue))
                        Assert.Equal("072580009801000011", Txt(frm, "txtCLABE"))
                        Assert.Equal("RATL900517MNLMRC09", Txt(frm, "txtCurp"))
                        Assert.Equal("43119098011", Txt(frm, "txtAfiliacion"))
                        Assert.Equal("MAT", Txt(frm, "txtTurno"))
                        Assert.Equal("L-12", Txt(frm, "txtLocker"))
                        Assert.Equal("PEDRO RAMIREZ", Txt(frm, "txtbeneficiario1"))
                        Assert.Equal("100", Txt(frm, "txtporcentaje1"))
                        Assert.True(Ctl(Of CheckBox)(frm, "cbCurp").Checked)
                        Assert.False(Ctl(Of CheckBox)(frm, "cbActa").Checked)
                        Pon(frm, "txtSueldoDiario", "650")
                        ' The salary is changed through the same LostFocus path as in the alta, so
                        ' the derived fields are recalculated before Grabar.
                        Evento(frm, "txtSueldoDiario_LostFocus")
                        Pon(frm, "txtCalle", "HIDALGO")
                        Evento(frm, "btnGrabar_Click")
                    End Using
                End Sub)
            Assert.Equal({"Registro Actualizado Exitosamente."}, cambio.ToArray)
            ' The street lives in the dbENC76 record reached through dbENC77.num76, not in the
            ' worker row itself.
            Assert.Equal("HIDALGO", CStr(Escalar("SELECT r.txt134 FROM dbENC77 t JOIN dbENC76 r ON r.NUM_DOC = t.num76 WHERE t.cve107 = @T")))
            Assert.Equal(650.0, CDbl(Escalar("SELECT num65 FROM dbENC77 WHERE cve107 = @T")), 2)
            ' string_agg ordered by idDet gives the movements in the order they were written: the
            ' alta's A first, then the M produced by the salary change.
            Assert.Equal("A,M", CStr(Escalar("SELECT string_agg(d.cve144, ',' ORDER BY d.idDet) FROM dbENC89 m JOIN dbDET89 d ON d.NUM_DOC = m.NUM_DOC WHERE m.cve139 = @T")))
            ' Scalar read of the branch-history row; the historial test checks separately that
            ' there is only one such row.
            Assert.Equal("MTY", CStr(Escalar("SELECT clave FROM dbTRABHISTORIAL WHERE TIPO = 'S' AND CLAVE_TRABAJADOR = @T")))
        Finally
            Borra()
        End Try
    End Sub

    ''' <summary>
    ''' Grabar rechaza la captura con el mensaje de la forma ("Debe capturar : " y la etiqueta) por el primer obligatorio
    ''' vacío, y por una clave de catálogo que no existe; no se escribe nada.
    ''' </summary>
    <Fact>
    Public Sub Trabajador_ObligatorioVacioOClaveInexistente_SeRechaza()
        Borra()
        Try
            Dim mensajes As List(Of String) = Avisos(
                Sub()
                    Using frm As NC100010 = Abre()
                        CapturaAlta(frm)
                        ' Emptying one required field after a full capture isolates that field as
                        ' the cause of the first rejection.
                        Pon(frm, "txtMaterno", "")
                        Evento(frm, "btnGrabar_Click")
                        Pon(frm, "txtMaterno", "TORRES")
                        Pon(frm, "txtCurp", "")
                        ' The second rejection comes from CURP, which is on another tab than the
                        ' personal data.
                        Evento(frm, "btnGrabar_Click")
                        ' The form moves to the tab holding the missing field, here the
                        ' IMSS/INFONAVIT page.
                        Assert.Same(Ctl(Of TabPage)(frm, "tpImssInfonavit"), Ctl(Of TabControl)(frm, "tabDatos").SelectedTab)
                        Pon(frm, "txtCurp", "RATL900517MNLMRC09")
                        ' A puesto key that is not in the catalog is rejected even though every
                        ' required field is filled.
                        Pon(frm, "txtPuesto", "XYZ")
                        Evento(frm, "btnGrabar_Click")
                    End Using
                End Sub)
            ' Only the first three messages are compared, so extra warnings after them do not fail
            ' the test.
            Assert.Equal({"Debe capturar : A. Materno", "Debe capturar : CURP", "Clave de Puesto no existe"}, mensajes.Take(3).ToArray)
            ' All three attempts were rejected, so no worker row exists for the key.
            Assert.Null(Escalar("SELECT cve107 FROM dbENC77 WHERE cve107 = @T"))
        Finally
            Borra()
        End Try
    End Sub

    ''' <summary>
    ''' Documento de btnFile1 (acta) y fotografía de btnFoto: las imágenes quedan en dbTRABREQUISITOS.img_acta y en
    ''' dbENC77.foto, el acta como entregada, y la fotografía vuelve al consultar al trabajador.
    ''' </summary>
    <Fact>
    Public Sub Trabajador_DocumentoYFotografia_SeGrabanConElTrabajador()
        ' Unique temporary file names let parallel or repeated runs avoid overwriting each other.
        Dim imagen As String = IO.Path.Combine(IO.Path.GetTempPath(), "acta_" & Guid.NewGuid().ToString("N") & ".png")
        Dim retrato As String = IO.Path.Combine(IO.Path.GetTempPath(), "foto_" & Guid.NewGuid().ToString("N") & ".png")
        Using bmp As New Bitmap(40, 30)
            ' One red pixel keeps the image from being uniform; the stored acta bytes are later
            ' compared byte for byte with this file.
            bmp.SetPixel(3, 4, Color.Red)
            bmp.Save(imagen, Imaging.ImageFormat.Png)
        End Using
        ' Más de 15,000 bytes: MOD_FOTOS la reduce a 352 pixeles de alto en JPEG.
        Dim azar As New Random(7)
        ' Seeded random noise compresses badly, so the PNG stays above the 15,000-byte threshold
        ' and is always reduced. The fixed seed 7 makes the size the same on every run.
        Using bmp As New Bitmap(400, 500)
            For x As Integer = 0 To 399
                For y As Integer = 0 To 499
                    bmp.SetPixel(x, y, Color.FromArgb(azar.Next(256), azar.Next(256), azar.Next(256)))
                Next
            Next
            bmp.Save(retrato, Imaging.ImageFormat.Png)
        End Using
        Borra()
        Try
            Dim foto As Image = Nothing
            Dim mensajes As List(Of String) = Avisos(
                Sub()
                    Using frm As NC100010 = Abre()
                        CapturaAlta(frm)
                        ' Document slot 1 is the acta; it is stored with the worker and marks
                        ' cbActa as delivered.
                        Llama(frm, "AgregaDocumento", 1, imagen)
                        Llama(frm, "TomaFotografia", retrato)
                        Evento(frm, "btnGrabar_Click")
                    End Using
                    ' A second form reloads the worker from the database, so the checks see what
                    ' was stored and not what the first form kept in memory.
                    Using frm As NC100010 = Abre()
                        Pon(frm, "txtClaveTrabajador", CLAVE)
                        Evento(frm, "txtClaveTrabajador_LostFocus")
                        Assert.True(Ctl(Of CheckBox)(frm, "cbActa").Checked)
                        Assert.True(Ctl(Of Button)(frm, "btnImp1").Enabled)
                        foto = Ctl(Of PictureBox)(frm, "picFoto").Image
                    End Using
                End Sub)
            Assert.Equal({"Documento agregado.", "Registro Agregado Exitosamente."}, mensajes.ToArray)
            Dim original As Byte() = IO.File.ReadAllBytes(imagen)
            ' The acta is stored unchanged, unlike the photo, which is re-encoded.
            Assert.Equal(original, CType(Escalar("SELECT img_acta FROM dbTRABREQUISITOS WHERE CLAVE_TRABAJADOR = @T"), Byte()))
            Assert.Equal(1, CInt(Escalar("SELECT doc_acta FROM dbTRABREQUISITOS WHERE CLAVE_TRABAJADOR = @T")))
            Dim jpeg As Byte() = CType(Escalar("SELECT foto FROM dbENC77 WHERE cve107 = @T"), Byte())
            ' 0xFF 0xD8 is the JPEG start-of-image marker, which proves the PNG was converted.
            Assert.Equal({&HFF, &HD8}, jpeg.Take(2).Select(Function(b) CInt(b)).ToArray)
            Assert.NotNull(foto)
            ' Scaling 400x500 to 352 pixels high keeps the aspect ratio: 400 × 352 / 500 = 281.6,
            ' rounded to 282.
            Assert.Equal(New Size(282, 352), foto.Size)
        Finally
            Borra()
            IO.File.Delete(imagen)
            IO.File.Delete(retrato)
            ' Also deletes the tmp_ copy named after the acta image under the application's
            ' tmpDocs folder, in addition to the two temporary images.
            IO.File.Delete(IO.Path.Combine(Application.StartupPath, "tmpDocs", "tmp_" & IO.Path.GetFileName(imagen)))
        End Try
    End Sub

    ''' <summary>
    ''' RFC de btnGenerarRfc: el ejemplo del SAT (GOMEZ DIAZ EMMA, 31/12/1956 = GODE561231GR8), María con segundo
    ''' nombre, partículas del apellido, palabra inconveniente (BUEY -> BUEX) y sin apellido materno.
    ''' </summary>
    <Fact>
    Public Sub GenerarRfc_ReglasDelSat()
        Dim casos As New List(Of String)
        Dim mensajes As List(Of String) = Avisos(
            Sub()
                ' A single form is reused; each case overwrites the names and date before
                ' generating again.
                Using frm As NC100010 = Abre()
                    For Each c As Object() In {New Object() {"GOMEZ", "DIAZ", "EMMA", New Date(1956, 12, 31)},
                                               New Object() {"DE LA FUENTE", "ROJAS", "MARIA LUISA", New Date(1985, 3, 9)},
                                               New Object() {"BUENO", "ESTRADA", "YOLANDA", New Date(1979, 7, 1)},
                                               New Object() {"ORTIZ", "", "JOSE", New Date(2001, 1, 20)}}
                        Pon(frm, "txtPaterno", c(0)) : Pon(frm, "txtMaterno", c(1)) : Pon(frm, "txtNombre", c(2))
                        Ctl(Of DateTimePicker)(frm, "dtpFechaNacimiento").Value = c(3)
                        Evento(frm, "btnGenerarRfc_Click")
                        casos.Add(Txt(frm, "txtRFC"))
                    Next
                End Using
            End Sub)
        ' None of the four cases may produce a warning, including the one with an empty maternal
        ' surname.
        Assert.Empty(mensajes)
        Assert.Equal("GODE561231GR8", casos(0))
        ' In these cases DE LA is skipped so FUENTE supplies FU, and MARIA is skipped so LUISA
        ' supplies L.
        Assert.StartsWith("FURL850309", casos(1))
        ' BUENO, ESTRADA and YOLANDA would give BUEY; the expected prefix has the last letter
        ' replaced by X.
        Assert.StartsWith("BUEX790701", casos(2))
        ' Without a maternal surname, the expected prefix takes two letters from ORTIZ and two
        ' from JOSE.
        Assert.StartsWith("ORJO010120", casos(3))
        ' Every result must be 13 characters, the ten-character prefix plus three more. The joined
        ' list is shown when the assertion fails.
        Assert.True(casos.All(Function(r) r.Length = 13), String.Join(",", casos))
    End Sub

    ''' <summary>
    ''' Salario diario integrado del tipo de factor CONFIANZA (dbDET4): alta hace 400 días = segundo año, factor
    ''' 1.0507 (15 días de aguinaldo, 14 de vacaciones al 25 %); 500 x 1.0507 + 10 de variable = 535.35. Con reingreso
    ''' hace 10 días cuenta desde el reingreso (primer año, 1.0493: 534.65) salvo que respete antigüedad.
    ''' </summary>
    <Fact>
    Public Sub SalarioDiarioIntegrado_FactorPorAntiguedad()
        Dim mensajes As List(Of String) = Avisos(
            Sub()
                Using frm As NC100010 = Abre()
                    ' No sucursal is set; department and puesto alone are enough for the form to
                    ' know the factor type.
                    Pon(frm, "txtDepto", "ADM")
                    Pon(frm, "txtPuesto", "AUX")
                    Evento(frm, "txtSucursalDeptoPuesto_LostFocus", "txtPuesto")
                    Pon(frm, "txtSueldoDiario", "500")
                    Pon(frm, "txtSueldoVariable", "10")
                    ' Dates relative to today keep the seniority fixed at 400 days, which is the
                    ' second year, whatever day the test runs.
                    Pon(frm, "mskFechaAlta", Now.Date.AddDays(-400).ToString("dd/MM/yyyy"))
                    Evento(frm, "mskFechaAlta_LostFocus", "mskFechaAlta")
                    Assert.Equal("2", Txt(frm, "lblAntFactor"))
                    Assert.Equal("1.0507", Txt(frm, "lblFactor"))
                    ' 500 × 1.0507 = 525.35, plus 10 of variable salary, gives 535.35.
                    Assert.Equal("535.35", Txt(frm, "txtSueldoIntegrado"))
                    Assert.Equal("535.35", Txt(frm, "txtSueldoInfonavit"))
                    ' 15200.00 equals 500 × 30.4; the variable 10 does not enter this figure.
                    Assert.Equal("15200.00", Txt(frm, "txtSueldoMensual"))
                    Pon(frm, "mskFechaIngreso", Now.Date.AddDays(-10).ToString("dd/MM/yyyy"))
                    ' The same handler is raised with mskFechaIngreso as sender. A reentry 10 days
                    ' ago falls in the first year: 500 × 1.0493 + 10 = 534.65.
                    Evento(frm, "mskFechaAlta_LostFocus", "mskFechaIngreso")
                    Assert.Equal("534.65", Txt(frm, "txtSueldoIntegrado"))
                    ' Setting Checked on the shown form raises its CheckedChanged handling with no
                    ' explicit call. Seniority counts from the original alta again, which restores
                    ' 535.35.
                    Ctl(Of CheckBox)(frm, "chkResAnt").Checked = True
                    Assert.Equal("535.35", Txt(frm, "txtSueldoIntegrado"))
                End Using
            End Sub)
        Assert.Empty(mensajes)
    End Sub

    ''' <summary>
    ''' Cuenta, CLABE y tarjeta: sólo dígitos al teclear, y la CLABE de otro trabajador se avisa al dejar el campo.
    ''' </summary>
    <Fact>
    Public Sub CuentasBancarias_SoloDigitosYNoRepetidas()
        Dim clabe As String = "012180000000000019"
        ' Gives worker 0002 a record reached through num75 in dbenc73, so the UPDATE below has a
        ' row to change.
        Escalar("SELECT trabajador_libro_(@T, 'num75', 'dbenc73')", "0002")
        ' The CLABE is concatenated as a literal; only the key travels as @T, here 0002.
        Escalar("UPDATE dbENC73 SET CLABE = '" & clabe & "' WHERE NUM_DOC = (SELECT num75 FROM dbENC77 WHERE cve107 = @T)", "0002")
        Try
            ' Handled on the event args is the only output of SoloDigitos_KeyPress; true means the
            ' key is discarded.
            Dim letra As New KeyPressEventArgs("A"c), digito As New KeyPressEventArgs("7"c)
            Dim mensajes As List(Of String) = Avisos(
                Sub()
                    Using frm As NC100010 = Abre()
                        ' Loads worker 0001, so the CLABE put on 0002 belongs to another worker.
                        Pon(frm, "txtClaveTrabajador", "0001")
                        Evento(frm, "txtClaveTrabajador_LostFocus")
                        Llama(frm, "SoloDigitos_KeyPress", Ctl(Of Object)(frm, "txtCLABE"), letra)
                        Llama(frm, "SoloDigitos_KeyPress", Ctl(Of Object)(frm, "txtCLABE"), digito)
                        Pon(frm, "txtCLABE", clabe)
                        Evento(frm, "txtCLABE_LostFocus")
                        Pon(frm, "txtCLABE", "012180000000000027")
                        ' A CLABE nobody else has produces no message, so exactly one warning is
                        ' expected overall.
                        Evento(frm, "txtCLABE_LostFocus")
                    End Using
                End Sub)
            Assert.True(letra.Handled)
            Assert.False(digito.Handled)
            Assert.Equal({"El numero de CLABE ya existe."}, mensajes.ToArray)
        Finally
            ' Clears the CLABE again so other tests reading worker 0002 see no value.
            Escalar("UPDATE dbENC73 SET CLABE = NULL WHERE NUM_DOC = (SELECT num75 FROM dbENC77 WHERE cve107 = @T)", "0002")
        End Try
    End Sub

    ''' <summary>
    ''' Historial (btnHistorial abre NC100011): la sucursal y el departamento del alta en sus controles; editar el
    ''' movimiento de sucursal después de cancelar una alta lo actualiza.
    ''' </summary>
    <Fact>
    Public Sub Historial_MuestraLosMovimientosDelAlta()
        Borra()
        Try
            Dim sucursales As DataTable = Nothing, deptos As DataTable = Nothing, titulo As String = Nothing
            Dim mensajes As List(Of String) = Avisos(
                Sub()
                    Using frm As NC100010 = Abre()
                        CapturaAlta(frm)
                        Evento(frm, "btnGrabar_Click")
                        ' mTRABAJADOR is the form's private worker object, filled by the
                        ' successful Grabar, and is what NC100011 needs.
                        Dim trabajador As CLS_TRABAJADOR = frm.GetType().GetField("mTRABAJADOR", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm)
                        Using historial As New NC100011(trabajador, "001")
                            historial.Show()
                            titulo = historial.Text
                            ' Finds the grid by name anywhere in the control tree, since it sits
                            ' inside nested containers.
                            sucursales = CType(historial.Controls.Find("dgHistSucursales", True)(0), DataGrid).DataSource
                            ' Agregar, Cancelar y luego Editar el movimiento del alta: Grabar lo actualiza, no agrega otro.
                            Dim sucursal As Control = historial.Controls.Find("dgHistSucursales", True)(0)
                            ' Climbs from the grid to its CTRL_SUCURSALES so the button search
                            ' below stays inside the branch section and does not hit same-named
                            ' buttons elsewhere.
                            Do Until TypeOf sucursal Is CTRL_SUCURSALES : sucursal = sucursal.Parent : Loop
                            ' Agregar then Cancelar leaves the alta's movement as the current one.
                            ' Editar and Grabar then update it, giving "Movimiento actualizado."
                            ' with no second row.
                            For Each boton As String In {"btnAgregar", "btnCancelar", "btnEditar", "btnGrabar"}
                                CType(sucursal.Controls.Find(boton, True)(0), Button).PerformClick()
                            Next
                            ' The departments grid is read only after its tab (index 1) is
                            ' selected.
                            Ctl(Of TabControl)(historial, "tabHistorial").SelectedIndex = 1
                            deptos = CType(historial.Controls.Find("dgHistDeptos", True)(0), DataGrid).DataSource
                        End Using
                    End Using
                End Sub)
            Assert.Equal({"Registro Agregado Exitosamente.", "Movimiento actualizado."}, mensajes.ToArray)
            ' Still one S row, which proves Grabar updated the movement and did not insert one.
            Assert.Equal(1, CInt(Escalar("SELECT COUNT(*) FROM dbTRABHISTORIAL WHERE TIPO = 'S' AND CLAVE_TRABAJADOR = @T")))
            Assert.StartsWith("HISTORIAL : " & CLAVE & " RAMIREZ", titulo)
            Assert.Equal("MTY", CStr(sucursales.Rows(0)("CLAVE_SUCURSAL")))
            Assert.Equal("MONTERREY", CStr(sucursales.Rows(0)("nombre_sucursal")))
            Assert.Equal("ADMINISTRACION", CStr(deptos.Rows(0)("Nombre_Depto")))
            ' The department history row comes from the alta, so its change type is A.
            Assert.Equal("A", CStr(deptos.Rows(0)("tipo_cambio")))
        Finally
            Borra()
        End Try
    End Sub

    ''' <summary>
    ''' NC300010 (clave 30): F4 en la clave de concepto de Anual y de Bimestral abre la ayuda de conceptos.
    ''' </summary>
    <Fact>
    Public Sub Acumulados_F4EnLaClaveDeConcepto_AbreLaAyuda()
        Dim mensajes As List(Of String) = Avisos(
            Sub()
                Using frm As New NC300010
                    frm.Show()
                    ' Both fields share one KeyDown handler; the sender tells it which field
                    ' pressed F4.
                    For Each campo As String In {"txtEditarClave", "txtClaveBimestre"}
                        Llama(frm, "txtClaveAnualBimestre_KeyDown", Ctl(Of Object)(frm, campo), New KeyEventArgs(Keys.F4))
                    Next
                End Using
            End Sub)
        ' Each F4 opens the help once, so the same caption appears twice, in field order.
        Assert.Equal({"Ayuda de conpetos", "Ayuda de conpetos"}, mensajes.ToArray)
    End Sub

End Class
