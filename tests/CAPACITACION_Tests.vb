' The tests drive the training forms NC120010, NC130010 and NC140010 the way a user would: they
' fill controls by name and call the forms' click handlers through reflection, then read back the
' tables those forms write. The constructor logs in as ADMIN and deletes every course whose key
' starts with "prb", along with its programs, enrolled workers, resources and departments, so each
' test starts only from rows it creates itself. CreaCurso inserts a course directly through
' CLS_CAPACITACION. ProgramaCurso turns that course into a program through NC130010 and returns
' its ID for later queries. Dialogos wraps every action that raises message boxes, the F4 help or
' CR_VISOR.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CAPACITACION
Imports LORVAVEX.ZALBENO.CAPACITACION

''' <summary>
''' CAPACITACION.exe (027) contra db/035_capacitacion.sql por el stand-in de SQL Server: catálogo de cursos (NC120010),
''' programación con sesiones y recursos (NC130010), inscripción y costo por persona, lista de asistencia por CR_VISOR,
''' evaluación (NC140010), y las reglas de costos y cupo de la programación. Empresa 001; sus trabajadores 0001 y 0002
''' (departamento ADM) están vigentes. Los cursos de estas pruebas empiezan con "prb".
''' </summary>
Public Class CAPACITACION_Tests

    ''' <summary>
    ''' Instance members of any visibility are reached, so Llama, Capacitacion and Dialogos can get
    ''' at form handlers and fields whether or not they are public.
    ''' </summary>
    Private Const Miembro As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO.Login = "ADMIN"
        ' Enrolled workers hang off a program ID rather than a course key, so they are removed
        ' first through a subquery. The loop then deletes programs, resources and departments
        ' before the courses they refer to.
        Ejecuta("DELETE FROM dbCPT_PROGRAMACION_TRABAJADORES WHERE ID_PROGRA IN (SELECT ID FROM dbCPT_PROGRAMACION WHERE CLAVE_CURSO LIKE 'prb%')")
        For Each tabla As String In {"dbCPT_PROGRAMACION", "dbCPT_CURSOS_RECURSOS", "dbCPT_CURSOS_DEPTOS", "dbCPT_CURSOS"}
            Ejecuta("DELETE FROM " & tabla & " WHERE CLAVE_CURSO LIKE 'prb%'")
        Next
    End Sub

    ''' <summary>
    ''' The SQL is run exactly as given, with no parameters, and a new connection is opened for each
    ''' statement.
    ''' </summary>
    Private Shared Sub Ejecuta(ByVal sql As String)
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Valor(ByVal sql As String, ByVal parametro As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@P", parametro)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Find with True searches nested containers such as tabs and panels. Indexing 0 throws when no
    ''' control has that name, so a renamed control fails the test at once.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(ByVal frm As Form, ByVal nombre As String) As T
        Return CType(frm.Controls.Find(nombre, True)(0), T)
    End Function

    ''' <summary>
    ''' The handler gets a Nothing sender and empty EventArgs, the same shape a click passes. A
    ''' misspelled name makes GetMethod return Nothing, and the Invoke call then throws.
    ''' </summary>
    Private Shared Sub Llama(ByVal frm As Form, ByVal metodo As String)
        frm.GetType().GetMethod(metodo, Miembro).Invoke(frm, New Object() {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' The form's mCAPACITACION field holds the object it saved through, and this is where the ID
    ''' given to a new program is read.
    ''' </summary>
    Private Shared Function Capacitacion(ByVal frm As Form) As CLS_CAPACITACION
        Return CType(frm.GetType().GetField("mCAPACITACION", Miembro).GetValue(frm), CLS_CAPACITACION)
    End Function

    ''' <summary>
    ''' Corre la acción contestando "Sí" a cada MessageBox (regresa sus textos), eligiendo en la ayuda F4 el renglón de
    ''' claveAyuda y, si se abre CR_VISOR, exportando su reporte a reporteEn antes de cerrarlo.
    ''' </summary>
    Private Shared Function Dialogos(ByVal accion As Action, Optional ByVal claveAyuda As String = "",
                                     Optional ByVal reporteEn As String = Nothing) As List(Of String)
        Return Avisos(accion, DialogResult.Yes,
            Function(f As Form)
                ' The help form gets claveAyuda typed into its search box, then Elige_ picks that
                ' row, just as typing the key and accepting would.
                If f.GetType().Name = "frmAyudaF4x_" Then
                    CType(f.GetType().GetField("txtBuscar", Miembro).GetValue(f), TextBox).Text = claveAyuda
                    f.GetType().GetMethod("Elige_", Miembro).Invoke(f, Nothing)
                ElseIf TypeOf f Is CR_VISOR Then
                    ' The viewer's report is exported as PDF to reporteEn and the viewer is
                    ' closed, so the action that opened it can go on.
                    CType(CType(f, CR_VISOR).crvVisor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument).
                        ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, reporteEn)
                    f.Close()
                Else
                    ' Forms other than the help and the viewer are left alone, and False marks
                    ' them as not handled here.
                    Return False
                End If
                Return True
            End Function)
    End Function

    ''' <summary>Captura y guarda un recurso en la pestaña de recursos (NC120010 y NC130010 nombran igual sus controles).</summary>
    Private Shared Sub CapturaRecurso(ByVal frm As Form, ByVal nombre As String, ByVal cantidad As String, ByVal costo As String)
        Llama(frm, "btnNuevoRecurso_Click")
        Ctl(Of TextBox)(frm, "txtNombreRecurso").Text = nombre
        Ctl(Of TextBox)(frm, "txtRecursoCantidad").Text = cantidad
        ' Index 0 is the per-person option, where the total is cantidad x costo, as
        ' ReglasDeCostosYCupo shows with 4 x 25 = 100.00.
        Ctl(Of ComboBox)(frm, "cmbRecursoxPersona").SelectedIndex = 0
        Ctl(Of TextBox)(frm, "txtRecursoCosto").Text = costo
        Llama(frm, "btnGuardarRecurso_Click")
    End Sub

    ''' <summary>Curso del catálogo (027 CLS_CAPACITACION) dirigido al departamento ADM, con cupo 1 a 10 y 8 horas.</summary>
    Private Shared Sub CreaCurso(ByVal clave As String)
        ' The course is built directly, without NC120010. Setting ClaveDepto after the insert
        ' links it to ADM, and the department enrollment in the inscription test depends on that
        ' link to find 0001 and 0002.
        Dim curso As New CLS_CAPACITACION
        With curso
            .ClaveCurso = clave : .NombreCurso = "CURSO " & clave : .TipoCurso = "Interno" : .Obligatorio = "SI"
            .Requisitos = "" : .ValorCurricular = 0 : .CupoMinimo = 1 : .CupoMaximo = 10 : .Observaciones = ""
            .Dirigido = "" : .Temario = "" : .CostoInstructor = 0 : .CostoRecursos = 0 : .CostoXPersona = 0
            .cveempresa = "001" : .CveSTPStematica = "6000" : .CveSTPSModalidad = 1 : .CveSTPSObjetivo = 4 : .NumHoras = "8"
            .InsertCatalogoCursos()
            .ClaveDepto = "ADM"
            .InsertCatalogoCursosDeptosByEmpresa()
        End With
    End Sub

    ''' <summary>Programa del curso en NC130010 como lo da de alta el usuario: Nuevo (ayuda F4), lugar y Guardar.</summary>
    Private Shared Function ProgramaCurso(ByVal frm As Form, ByVal clave As String) As Integer
        ' Nuevo opens the F4 help, which is answered with the course key. Guardar must then
        ' confirm the save before IDCurso can be read.
        Dialogos(Sub() Llama(frm, "btnNuevo_Click"), clave)
        Ctl(Of TextBox)(frm, "txtLugar").Text = "SALA 1"
        Dim avisos As List(Of String) = Dialogos(Sub() Llama(frm, "btnGuardar_Click"))
        Assert.Contains("Los datos del Programa se han guardado, continue configurando el curso", avisos)
        Return Capacitacion(frm).IDCurso
    End Function

    <Fact>
    Public Sub CatalogoCursos_AltaConRecurso_YBorrado_SoloDeUnCursoSinProgramar()
        Using frm As New NC120010
            frm.Show()
            Llama(frm, "btnNuevo_Click")
            Ctl(Of TextBox)(frm, "txtClaveCurso").Text = "prb01"
            Ctl(Of TextBox)(frm, "txtDescripcion").Text = "SEGURIDAD INDUSTRIAL"
            Ctl(Of NumericUpDown)(frm, "nudCupoMaximo").Value = 10
            Ctl(Of NumericUpDown)(frm, "nudCupoMinimo").Value = 2
            Ctl(Of TextBox)(frm, "txtNoHrs").Text = "8"
            Dim avisos As List(Of String) = Dialogos(Sub() Llama(frm, "btnGuardar_Click"))
            Assert.Contains("Los datos del Curso se han guardado, continue configurando el curso", avisos)

            CapturaRecurso(frm, "MANUAL", "2", "50")
            ' A resource of 2 at 50 each, costed per person, makes 100.00, and that value is also
            ' stored later as costo_recursos.
            Assert.Equal("100.00", Ctl(Of TextBox)(frm, "txtCostoRecurso").Text)
        End Using
        ' These checks run after the form is disposed, so they see what reached dbCPT_CURSOS and
        ' not just what the controls show.
        Assert.Equal(2, CInt(Valor("SELECT cupo_minimo FROM dbCPT_CURSOS WHERE CLAVE_CURSO = @P AND CLAVE_EMPRESA = '001'", "prb01")))
        Assert.Equal(8, CInt(Valor("SELECT HORAS FROM dbCPT_CURSOS WHERE CLAVE_CURSO = @P", "prb01")))
        Assert.Equal(100.0, CDbl(Valor("SELECT costo_recursos FROM dbCPT_CURSOS WHERE CLAVE_CURSO = @P", "prb01")))

        ' Borrar: un curso con programación se niega; sin ella se borra con lo relacionado.
        CreaCurso("prb02")
        ' prb02 is given a program so that its delete is refused. prb01 has none and is deleted in
        ' the same loop.
        Using programa As New NC130010
            programa.Show()
            ProgramaCurso(programa, "prb02")
        End Using
        For Each clave As String In {"prb02", "prb01"}
            Using frm As New NC120010
                frm.Show()
                Dim dg As DataGrid = Ctl(Of DataGrid)(frm, "dgDatos")
                ' The row is found by key in the grid's DataTable, and IndexOf gives its position,
                ' so the delete targets that course wherever it sits in the list.
                Dim renglon As Integer = CType(dg.DataSource, DataTable).Rows.IndexOf(CType(dg.DataSource, DataTable).Select("CLAVE_CURSO = '" & clave & "'")(0))
                dg.CurrentRowIndex = renglon
                Dim avisos As List(Of String) = Dialogos(Sub() Llama(frm, "btnBorrar_Click"))
                ' Only prb02 must raise the refusal. prb01's deletion is checked afterwards,
                ' against the course and its resources.
                If clave = "prb02" Then Assert.Contains("El curso seleccionado tiene relacion en la seccion de PROGRAMACION ... NO SE BORRA", avisos)
            End Using
        Next
        Assert.NotNull(Valor("SELECT ID FROM dbCPT_CURSOS WHERE CLAVE_CURSO = @P", "prb02"))
        Assert.Null(Valor("SELECT ID FROM dbCPT_CURSOS WHERE CLAVE_CURSO = @P", "prb01"))
        Assert.Equal(0, CInt(Valor("SELECT count(*) FROM dbCPT_CURSOS_RECURSOS WHERE CLAVE_CURSO = @P", "prb01")))
    End Sub

    <Fact>
    Public Sub Programacion_DosSesionesYUnRecurso_RechazaLaSesionQueTerminaAntesDeEmpezar()
        CreaCurso("prb03")
        Dim id As Integer
        Using frm As New NC130010
            frm.Show()
            id = ProgramaCurso(frm, "prb03")
            Assert.Equal(10D, Ctl(Of NumericUpDown)(frm, "nudCupoMaximo").Value)
            Dim inicio As DateTimePicker = Ctl(Of DateTimePicker)(frm, "dtpSesionHoraInicial")
            Dim fin As DateTimePicker = Ctl(Of DateTimePicker)(frm, "dtpSesionHoraFinal")
            For Each horas As Integer() In {New Integer() {9, 11}, New Integer() {12, 14}}
                Llama(frm, "btnNuevoSesion_Click")
                Ctl(Of TextBox)(frm, "txtSesionTema").Text = "TEMA " & horas(0)
                ' Raising the end to 23:00 first keeps it above any start set next, so only the
                ' start and end under test decide the saved hours.
                fin.Value = Date.Today.AddHours(23)
                inicio.Value = Date.Today.AddHours(horas(0))
                fin.Value = Date.Today.AddHours(horas(1))
                Assert.Empty(Dialogos(Sub() Llama(frm, "btnGuardarSesion_Click")))
            Next
            ' Fin antes del inicio: la hora inicial baja a la final y Guardar no la acepta.
            Llama(frm, "btnNuevoSesion_Click")
            inicio.Value = Date.Today.AddHours(16)
            fin.Value = Date.Today.AddHours(15)
            ' Setting the end below the start pulled the start down from 16 to 15. Guardar still
            ' refuses, because an equal end is not greater than the start.
            Assert.Equal(15, inicio.Value.Hour)
            Assert.Contains("La hora final debe ser mayor a la hora inicial", Dialogos(Sub() Llama(frm, "btnGuardarSesion_Click")))

            ' The rejected session is cancelled first. The resource is then costed per person: 10
            ' x 45 = 450.00.
            Llama(frm, "btnCancelarSesion_Click")
            CapturaRecurso(frm, "COFFEE BREAK", "10", "45")
            Assert.Equal("450.00", Ctl(Of TextBox)(frm, "txtCostoRecurso").Text)
        End Using
        ' Only the two accepted sessions are saved, and the later one starts at 12.
        Assert.Equal(2, CInt(Valor("SELECT count(*) FROM dbCPT_PROGRAMACION_SESIONES WHERE ID_PROGRA = @P", id)))
        Assert.Equal(12, CDate(Valor("SELECT max(hora_inicio) FROM dbCPT_PROGRAMACION_SESIONES WHERE ID_PROGRA = @P", id)).Hour)
        Assert.Equal(450.0, CDbl(Valor("SELECT costo_recursos FROM dbCPT_PROGRAMACION WHERE ID = @P", id)))
    End Sub

    <Fact>
    Public Sub Inscripcion_PorDepartamento_DosTrabajadores_YElCostoPorPersonaQuedaGuardado()
        CreaCurso("prb04")
        Dim id As Integer
        Using frm As New NC130010
            frm.Show()
            id = ProgramaCurso(frm, "prb04")
            Ctl(Of TextBox)(frm, "txtCostoInstructor").Text = "1500"
            Ctl(Of TextBox)(frm, "txtCostoGastos").Text = "250"
            ' The total is 1500 + 250 = 1,750.00, since the course has no resources.
            Assert.Equal("1,750.00", Ctl(Of TextBox)(frm, "txtCostoTotal").Text)
            Dim avisos As List(Of String) = Dialogos(Sub() Llama(frm, "btnNuevoTrabajador_Click"))
            Assert.Contains("¿Desea Inscribir a los Trabajadores de los Departamentos y Puestos Seleccionados?", avisos)
            ' Both vigent ADM workers are enrolled, so the per-person cost is 1,750 / 2 = 875.00,
            ' and that value is saved as costo_xpersona.
            Assert.Equal("2", Ctl(Of Label)(frm, "lblCostoInscritos").Text)
            Assert.Equal("875.00", Ctl(Of TextBox)(frm, "txtCostoPxP").Text)
        End Using
        Dim inscritos As DataTable = CLS_CAPACITACION.GetCatalogoProgramacionTrabajadoresByID(id)
        Assert.Equal({"0001", "0002"}, inscritos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_TRABAJADOR"))).ToArray())
        Assert.Equal(875.0, CDbl(Valor("SELECT costo_xpersona FROM dbCPT_PROGRAMACION WHERE ID = @P", id)))
    End Sub

    <Fact>
    Public Sub ListaDeAsistencia_AbreElReporteDelProgramaEnCR_VISOR()
        CreaCurso("prb05")
        Dim archivo As String = Path.Combine(Path.GetTempPath(), "prb05_asistencia.txt")
        ' Deleting first means the file read afterwards can only be the one this run exported.
        ' File.Delete does nothing when the file is missing.
        File.Delete(archivo)
        Dim id As Integer
        Using frm As New NC130010
            frm.Show()
            id = ProgramaCurso(frm, "prb05")
            Llama(frm, "btnCancelar_Click")
            Dim dg As DataGrid = Ctl(Of DataGrid)(frm, "dgDatos")
            ' The new program is chosen by its ID in dgDatos, because the attendance list prints
            ' whichever program is the current row.
            dg.CurrentRowIndex = CType(dg.DataSource, DataTable).Rows.IndexOf(CType(dg.DataSource, DataTable).Select("ID = " & id)(0))
            Assert.Empty(Dialogos(Sub() Llama(frm, "btnListaAsistencia_Click"), reporteEn:=archivo))
        End Using
        Dim texto As String = File.ReadAllText(archivo)
        ' The exported file is read as text, and it must hold both the report name and the
        ' @ID_PROGRA value of this program.
        Assert.Contains("NC270010_R", texto)
        Assert.Contains("@ID_PROGRA=" & id, texto)
    End Sub

    ''' <summary>Desde la lista de programas (btnEvaluar abre NC140010, como en el programa), sin instructor en el programa.</summary>
    <Fact>
    Public Sub Evaluacion_CalificaAUnInscrito()
        ' The program is inserted directly with no instructor.
        ' InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_ then enrolls the course's vigent
        ' workers, which includes 0001.
        CreaCurso("prb06")
        Dim programa As New CLS_CAPACITACION
        With programa
            .ClaveCurso = "prb06" : .ClaveInstructor = "" : .Lugar = "SALA 1" : .Estado = "Impartiendose"
            .CupoMinimo = 1 : .CupoMaximo = 10 : .Dias = 1 : .Horas = 8 : .FechaInicial = Date.Today : .FechaFinal = Date.Today
            .cveempresa = "001"
            .InsertCatalogoProgramacion()
            .InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_("001")
        End With
        Dim evaluacion As Form = Nothing
        Dim textos As New List(Of String)
        Using frm As New NC130010
            frm.Show()
            Dim dg As DataGrid = Ctl(Of DataGrid)(frm, "dgDatos")
            dg.CurrentRowIndex = CType(dg.DataSource, DataTable).Rows.IndexOf(CType(dg.DataSource, DataTable).Select("ID = " & programa.IDCurso)(0))
            textos = Avisos(Sub() Llama(frm, "btnEvaluar_Click"), DialogResult.Yes,
                Function(f As Form)
                    If Not TypeOf f Is NC140010 Then Return False
                    ' Only the first NC140010 seen is edited. Later calls for the same form just
                    ' return True without touching it.
                    If evaluacion Is Nothing Then
                        evaluacion = f
                        Llama(f, "btnEditar_Click")
                        Ctl(Of ComboBox)(f, "cmbEstatus").SelectedItem = "Aprobado"
                        Ctl(Of TextBox)(f, "txtCalificacion").Text = "9.5"
                        Ctl(Of TextBox)(f, "txtNota").Text = "EXCELENTE"
                        ' Guardar pregunta con un MessageBox: se llama fuera del Tick para que el siguiente lo conteste.
                        f.BeginInvoke(New MethodInvoker(Sub()
                                                            Llama(f, "btnActualizar_Click")
                                                            ' The evaluation form is closed once the update has
                                                            ' run, which ends the btnEvaluar_Click action.
                                                            f.Close()
                                                        End Sub))
                    End If
                    Return True
                End Function)
        End Using
        Assert.NotNull(evaluacion)
        ' Exactly one message appeared, the save question, so the update raised no error message.
        Assert.Equal({"¿Desea guardar la modificacion?"}, textos.ToArray())
        ' Estatus, calificacion and nota are stored per enrolled worker and are read back through
        ' the same query the form uses.
        Dim evaluado As DataRow = CLS_CAPACITACION.GetCatalogoProgramacionTrabajadoresByID(programa.IDCurso).Select("CLAVE_TRABAJADOR = '0001'")(0)
        Assert.Equal("Aprobado", CStr(evaluado("estatus")))
        Assert.Equal(9.5, CDbl(evaluado("calificacion")))
        Assert.Equal("EXCELENTE", CStr(evaluado("nota")))
    End Sub

    ''' <summary>
    ''' Reglas de la captura de NC130010 (sin base): total = instructor + recursos + gastos; por persona = total / inscritos y
    ''' 0 sin inscritos; un recurso por persona vale cantidad x costo, si no, su costo; el cupo mínimo nunca queda arriba del
    ''' máximo.
    ''' </summary>
    <Fact>
    Public Sub ReglasDeCostosYCupo()
        ' The form is never shown. Every rule checked here runs from the controls' own change
        ' handling.
        Using frm As New NC130010
            Ctl(Of TextBox)(frm, "txtCostoInstructor").Text = "1000"
            ' The thousands separator is accepted, so 1000 + 1,200.50 + 300 = 2,500.50.
            Ctl(Of TextBox)(frm, "txtCostoRecurso").Text = "1,200.50"
            Ctl(Of TextBox)(frm, "txtCostoGastos").Text = "300"
            Assert.Equal("2,500.50", Ctl(Of TextBox)(frm, "txtCostoTotal").Text)
            Ctl(Of Label)(frm, "lblCostoInscritos").Text = "0"
            ' With no enrolled workers the per-person cost is 0.00 and no division takes place.
            Assert.Equal("0.00", Ctl(Of TextBox)(frm, "txtCostoPxP").Text)
            Ctl(Of Label)(frm, "lblCostoInscritos").Text = "3"
            ' 2,500.50 / 3 = 833.50.
            Assert.Equal("833.50", Ctl(Of TextBox)(frm, "txtCostoPxP").Text)

            Ctl(Of TextBox)(frm, "txtRecursoCantidad").Text = "4"
            Ctl(Of TextBox)(frm, "txtRecursoCosto").Text = "25"
            Ctl(Of ComboBox)(frm, "cmbRecursoxPersona").SelectedIndex = 0
            Assert.Equal("100.00", Ctl(Of TextBox)(frm, "txtRecursoTotal").Text)
            Ctl(Of ComboBox)(frm, "cmbRecursoxPersona").SelectedIndex = 1
            ' Index 1 is not per person, so the total is just the cost of 25.00.
            Assert.Equal("25.00", Ctl(Of TextBox)(frm, "txtRecursoTotal").Text)

            Dim minimo As NumericUpDown = Ctl(Of NumericUpDown)(frm, "nudCupoMinimo")
            Dim maximo As NumericUpDown = Ctl(Of NumericUpDown)(frm, "nudCupoMaximo")
            maximo.Value = 10
            minimo.Value = 15
            ' A minimum set above the maximum raises the maximum to match, here 15.
            Assert.Equal(15D, maximo.Value)
            maximo.Value = 5
            ' A maximum set below the minimum lowers the minimum to match, here 5.
            Assert.Equal(5D, minimo.Value)
        End Using
    End Sub

End Class
