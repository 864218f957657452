' Drives WinForms forms and controls against a database and checks both the texts captured by
' Avisos and rows read back with SQL. The constructor points the shared default connection at the
' test database. Ctl reads a designer control by name, Llama invokes a handler by name, and Valor
' runs one SQL statement with name/value pairs. Each test first deletes and then reseeds its own
' rows by fixed Ids or names: agendas 901 and 902, book 903, mail template 77, and reports
' T_SUELDOS and T_CORREO. This lets reruns start from the same state. Dialogs opened by the forms
' are answered by callbacks passed to Avisos.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.WinForms

''' <summary>
''' Formas y controles de LORVAVEX.MINETRA.WinForms (047) contra db/ (025_minetra_formas.sql) por el stand-in: avisos
''' (xPWR100010) y la actividad de agenda que abren, la celda de día de la agenda (CTRL_DIA), la regla de validación
''' (xEBC210012), los tableros de control (xEBC360011 y EC340020), el documento digital (xEBD490010) y los adjuntos de
''' correo (CTL_MailFilesAttached). Los controles y manejadores de las formas son Friend/Private: se alcanzan por
''' reflexión, como los alcanza el diseñador.
''' </summary>
Public Class MINETRA_Formas_Tests

    ''' <summary>
    ''' Instance members of either visibility, so Friend controls and Private event handlers can be
    ''' reached as well as public ones.
    ''' </summary>
    Private Const Miembro As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub New()
        ' xUnit builds a new instance for each test, so this default is set again before every
        ' test runs.
        CLS_Conexion.DefaultConnectionString = Conexion
    End Sub

    Private Shared Function Ctl(Of T)(ByVal obj As Object, ByVal nombre As String) As T
        ' The property is tried first and a field with the same name second. If neither exists,
        ' GetField returns Nothing and the call throws NullReferenceException without naming the
        ' member.
        Dim p As PropertyInfo = obj.GetType().GetProperty(nombre, Miembro)
        If p IsNot Nothing Then Return CType(p.GetValue(obj), T)
        Return CType(obj.GetType().GetField(nombre, Miembro).GetValue(obj), T)
    End Function

    Private Shared Sub Llama(ByVal obj As Object, ByVal metodo As String, ByVal ParamArray args() As Object)
        ' The lookup is by name only, so an overloaded handler would throw
        ' AmbiguousMatchException. Any exception raised inside the handler arrives wrapped in
        ' TargetInvocationException.
        obj.GetType().GetMethod(metodo, Miembro).Invoke(obj, args)
    End Sub

    Private Shared Function Valor(ByVal sql As String, ByVal ParamArray pares() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            ' pares alternates names and values: ("@ID", 901) adds one parameter, @ID = 901. An
            ' odd count makes pares(i + 1) go out of range.
            For i As Integer = 0 To pares.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(pares(i)), pares(i + 1))
            Next
            ' Returns the first column of the first row, or Nothing when the statement returns no
            ' rows. For plain DELETE, INSERT and UPDATE statements the callers ignore the result.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Una agenda de prueba sin actividades; regresa su Id.</summary>
    Private Shared Function Agenda(ByVal codigo As String, ByVal id As Integer) As Integer
        ' Activities go first and the configuration second, so the agenda is recreated empty under
        ' the same Id and code on every run.
        Valor("DELETE FROM dbSCHEDULE_ACTIVITIES WHERE SCHEDULE_ID = @ID", "@ID", id)
        Valor("DELETE FROM dbSCHEDULE_CONFIG WHERE ID = @ID", "@ID", id)
        Valor("INSERT INTO dbSCHEDULE_CONFIG (ID, CODE, DESCRIPTION) VALUES (@ID, @C, 'Agenda de prueba')", "@ID", id, "@C", codigo)
        ' The Id returned is the one passed in; it is not read back from the table.
        Return id
    End Function

    ''' <summary>Atiende la forma de actividad: escribe el asunto y graba.</summary>
    Private Shared Function GrabaActividad(ByVal asunto As String) As Func(Of Form, Boolean)
        Return Function(f)
                   ' Returns False for any other form and True once it has handled the editor, so
                   ' it can be chained after other form checks.
                   If f.Name <> "ActividadEditForm" Then Return False
                   Ctl(Of TextBox)(f, "TextoAsunto").Text = asunto
                   Ctl(Of Button)(f, "BotonGrabar").PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>Avisos: la liga de agenda abre la actividad del aviso y la graba; doble clic abre el detalle, que recorre
    ''' la misma lista; un aviso de una agenda que no existe lo dice.</summary>
    <Fact>
    Public Sub Avisos_LigaDeAgendaYDetalle()
        Dim id As Integer = Agenda("T_AVISOS", 901)
        ' Activity 9011 is the one the first message's link must open. Its subject changes from
        ' Junta to Junta con RH only if the editor really saves.
        Valor("INSERT INTO dbSCHEDULE_ACTIVITIES (ID, SCHEDULE_ID, ASUNTO, FECHA, ESTADO) VALUES (9011, @ID, 'Junta', '2026-12-14 09:30', 0)", "@ID", id)
        Dim posiciones As New List(Of String)
        Dim textos As List(Of String) = Avisos(
            Sub()
                Using frm As New ABCP.Forms.xPWR100010
                    ' The second message names a schedule code with no configuration row. It
                    ' produces the single warning the test expects.
                    frm.Flags = New List(Of CLS_MessageInfo) From {
                        New CLS_MessageInfo With {.Asunto = "Junta de nómina", .InitialDate = New Date(2026, 12, 14), .CreationHour = "09:30", .ScheduleCode = "T_AVISOS", .ActivityId = 9011},
                        New CLS_MessageInfo With {.Asunto = "Sin agenda", .InitialDate = New Date(2026, 12, 15), .CreationHour = "17:00", .ScheduleCode = "NO_EXISTE", .ActivityId = 1}}
                    frm.Show()
                    ' Position 0 opens activity 9011 through the link. Moving to position 1 and
                    ' clicking again hits the missing agenda.
                    Llama(frm, "ScheduleConfigRepositoryItemHyperLinkEdit_Click", frm, EventArgs.Empty)
                    frm.FlagsBindingSource.Position = 1
                    Llama(frm, "ScheduleConfigRepositoryItemHyperLinkEdit_Click", frm, EventArgs.Empty)
                    frm.FlagsBindingSource.Position = 0
                    ' Back at position 0, the double click opens the detail form. The position
                    ' after it closes shows whether the detail moved the shared list.
                    Llama(frm, "FlagsGridControl_DoubleClick", frm, EventArgs.Empty)
                    posiciones.Add(frm.FlagsBindingSource.Position.ToString)
                End Using
            End Sub, ,
            Function(f)
                ' The form name separates the detail view from the activity editor; anything else
                ' is passed to GrabaActividad.
                If f.Name = "xPWC210010" Then
                    posiciones.Add(Ctl(Of Label)(f, "EtiquetaAsunto").Text)
                    Ctl(Of Button)(f, "BotonSiguiente").PerformClick()
                    ' After Siguiente the label shows the second message and its place, giving Sin
                    ' agenda 2 de 2.
                    posiciones.Add(Ctl(Of Label)(f, "EtiquetaAsunto").Text & " " & Ctl(Of Label)(f, "EtiquetaPosicion").Text)
                    f.Close()
                    Return True
                End If
                Return GrabaActividad("Junta con RH")(f)
            End Function)
        Assert.Equal("Junta con RH", Valor("SELECT ASUNTO FROM dbSCHEDULE_ACTIVITIES WHERE ID = 9011"))
        Assert.Equal({"No encontré la configuración de la agenda [NO_EXISTE]"}, textos.ToArray())
        ' El detalle mueve la lista: al cerrarlo el aviso actual es el segundo.
        Assert.Equal({"Junta de nómina", "Sin agenda 2 de 2", "1"}, posiciones.ToArray())
    End Sub

    ''' <summary>Celda de día: doble clic abre la actividad (nueva en el día de la celda a la hora del renglón) y avisa
    ''' que refresque; "Mover a fecha..." avisa la fecha escogida con el Id de la actividad.</summary>
    <Fact>
    Public Sub DiaDeAgenda_AbreYMueveActividades()
        Dim id As Integer = Agenda("T_DIA", 902)
        Dim eventos As New List(Of String)
        Avisos(
            Sub()
                ' An explicit client size gives the docked day cell room to lay out its list and
                ' picker.
                Using frm As New Form With {.ClientSize = New Drawing.Size(320, 200)}
                    Dim dia As New Schedule.Controls.CTRL_DIA With {.Fecha = New Date(2026, 12, 14), .Dock = DockStyle.Fill,
                        .ScheduleConfigInfo = New CLS_ScheduleConfigBAL().GetScheduleConfig("T_DIA")}
                    AddHandler dia.RefrescadoDeVista, Sub(f) eventos.Add("Refresca " & f.ToString("yyyy-MM-dd"))
                    AddHandler dia.DateChanged, Sub(s, f) eventos.Add(String.Format("Mueve {0} a {1:yyyy-MM-dd}", dia.id, f))
                    frm.Controls.Add(dia)
                    frm.Show()
                    Dim lista As ListView = dia.Controls.OfType(Of ListView).First
                    ' The leading number in each Tag is the activity Id. 0 makes the double click
                    ' create a new activity, which is saved at 10:15 on the cell's day. 7 is the
                    ' Id reported when the second item is moved.
                    lista.Items.Add(New ListViewItem("10:15 Revisión") With {.Tag = "0&&&10:15 Revisión&0"})
                    lista.Items.Add(New ListViewItem("12:00 Comida") With {.Tag = "7&&&12:00 Comida&0"})
                    Llama(dia, "lvActividades_DoubleClick", lista, EventArgs.Empty)
                    lista.Items(1).Selected = True
                    ' The first context menu entry is Mover a fecha... Setting the picker
                    ' afterwards raises DateChanged with Id 7 and the chosen day.
                    lista.ContextMenu.MenuItems(0).PerformClick()
                    dia.Controls.OfType(Of DateTimePicker).First.Value = New Date(2026, 12, 18)
                End Using
            End Sub, , GrabaActividad("Revisión de incidencias"))
        Assert.Equal(New Date(2026, 12, 14, 10, 15, 0), CDate(Valor("SELECT FECHA FROM dbSCHEDULE_ACTIVITIES WHERE SCHEDULE_ID = @ID AND ASUNTO = 'Revisión de incidencias'", "@ID", id)))
        Assert.Equal({"Refresca 2026-12-14", "Mueve 7 a 2026-12-18"}, eventos.ToArray())
    End Sub

    ''' <summary>Validación: un rango pide Dato menor que Valor; "Enteros" agrega "^"; la lista quita las comas finales.</summary>
    <Fact>
    Public Sub Validacion_RangoYLista()
        Dim reglas As New List(Of String)
        Dim textos As List(Of String) = Avisos(
            Sub()
                ' Option 2 with 10 against 5 fails the range rule, leaving Validacion as Nothing
                ' and giving the one warning. 5 against 10 gives 5-10 plus the ^ from Enteros.
                ' Option 3 trims 1,2,, to 1,2 before adding ^.
                For Each caso In {New With {.Opcion = 2, .Dato = "10", .Valor = "5"}, New With {.Opcion = 2, .Dato = "5", .Valor = "10"},
                                  New With {.Opcion = 3, .Dato = "", .Valor = "1,2,,"}}
                    ' A new form for each case, so no entry from an earlier case carries over.
                    Dim frm As New eBook.Forms.xEBC210012
                    frm.Show()
                    Ctl(Of ComboBox)(frm, "OpcionesComboBoxEdit").SelectedIndex = caso.Opcion
                    Ctl(Of TextBox)(frm, "Dato1TextEdit").Text = caso.Dato
                    Ctl(Of TextBox)(frm, "Dato2TextEdit").Text = caso.Valor
                    Ctl(Of RadioButton)(frm, "rbnenteros").Checked = True
                    Ctl(Of Button)(frm, "AceptarSimpleButton").PerformClick()
                    reglas.Add(frm.Validacion)
                    frm.Dispose()
                Next
            End Sub)
        Assert.Equal({"El campo Dato debe ser menor al campo Valor"}, textos.ToArray())
        Assert.Equal({Nothing, "5-10^", "1,2^"}, reglas.ToArray())
    End Sub

    ''' <summary>Tableros: Nuevo Folder y Nuevo Tablero dan de alta en la carpeta actual y la lista los muestra; una carpeta
    ''' con elementos no se borra; el tablero agrupa su reporte por sus niveles, sumando sus datos, y baja al detalle.</summary>
    <Fact>
    Public Sub Tableros_AltaBorradoYNiveles()
        ' Deactivating every dashboard leaves the root list empty, so Items(0) is the folder this
        ' test creates.
        Valor("UPDATE dbTABLEROS SET ESTATUS20 = 0")
        Valor("DELETE FROM dbCONF_REPORTES WHERE NOMBRE = 'T_SUELDOS'")
        ' The report's SQL returns four literal rows: three for MTY and one for GDL. Its Id is MAX
        ' + 1, computed in the same statement.
        Valor("INSERT INTO dbCONF_REPORTES (ID, NOMBRE, DESCRIPCION, TIPO, SENTENCIASQL) SELECT COALESCE(MAX(ID), 0) + 1, 'T_SUELDOS', 'Sueldos', 3, " &
              "'SELECT * FROM (VALUES (''MTY'', ''VENTAS'', 1500.50), (''MTY'', ''VENTAS'', 1000.00), (''MTY'', ''RH'', 800.00), (''GDL'', ''VENTAS'', 1200.00)) AS T(SUCURSAL, DEPTO, SUELDO)' FROM dbCONF_REPORTES")
        Dim nombres As New List(Of String)
        Dim textos As List(Of String) = Avisos(
            Sub()
                Using frm As New eBook.Forms.xEBC360011(0)
                    frm.Show()
                    ' Sin administrador de ventanas Mono no da Activated: se llama como la activación.
                    Llama(frm, "xEBC360011_Activated", frm, EventArgs.Empty)
                    ' For a new folder the report combo is hidden, so the handler names it Nómina.
                    Llama(frm, "NuevoFolderBarButtonItem_ItemClick", frm, Nothing)
                    Dim lista As ListView = Ctl(Of ListView)(frm, "lsvTableros")
                    lista.FocusedItem = lista.Items(0)
                    Llama(frm, "lsvTableros_DoubleClick_1", lista, EventArgs.Empty)
                    ' Created inside the opened folder with the combo visible, so it is named
                    ' Sueldos and bound to T_SUELDOS. The list then shows only that entry.
                    Llama(frm, "NuevoTableroBarButtonItem_ItemClick", frm, Nothing)
                    nombres.AddRange(lista.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                    Llama(frm, "HomeBarButtonItem_ItemClick", frm, Nothing)
                    lista.FocusedItem = lista.Items(0)
                    ' Deleting the Nómina folder from the root is refused because it still holds
                    ' the dashboard, which gives the single warning.
                    Llama(frm, "DeleteBarButtonItem_ItemClick", frm, Nothing)
                End Using
            End Sub, ,
            Function(f)
                If f.Name <> "xEBC370011" Then Return False
                Dim reporte As ComboBox = Ctl(Of ComboBox)(f, "ComboReporte")
                Ctl(Of TextBox)(f, "TextoNombre").Text = If(reporte.Visible, "Sueldos", "Nómina")
                If reporte.Visible Then reporte.SelectedItem = "T_SUELDOS"
                Ctl(Of Button)(f, "BotonAceptar").PerformClick()
                Return True
            End Function)
        Assert.Equal({"La carpeta Nómina no puede ser eliminada debido a que contiene otros elementos"}, textos.ToArray())
        Assert.Equal({"Sueldos (T_SUELDOS)"}, nombres.ToArray())
        ' The dashboard is found through MENU20, which points at the folder it was created in.
        Dim tablero As Integer = CInt(Valor("SELECT T.ID FROM dbTABLEROS T JOIN dbTABLEROS C ON C.ID = T.MENU20 WHERE T.ESTATUS20 = 1 AND T.NOMBRE20 = 'Sueldos' AND C.NOMBRE20 = 'Nómina'"))
        Valor("UPDATE dbTABLEROS SET NIVELES20 = 'SUCURSAL,DEPTO', DATOS20 = 'SUELDO' WHERE ID = @ID", "@ID", tablero)

        Using vista As New eBook.Forms.EC340020 With {.DashBoardId = tablero}
            vista.Show()
            Dim rejilla As DataGridView = Ctl(Of DataGridView)(vista, "Rejilla")
            ' Decimals are printed with the invariant culture and two places, so the expected
            ' strings do not depend on the es-MX culture.
            Dim Renglones = Function() String.Join(" | ", CType(rejilla.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.00", Globalization.CultureInfo.InvariantCulture), v.ToString)))))
            ' Grouped by SUCURSAL in sorted order with a count and a sum. For MTY: 1500.50 +
            ' 1000.00 + 800.00 = 3300.50 over 3 rows.
            Assert.Equal("GDL 1 1200.00 | MTY 3 3300.50", Renglones())
            ' Row index 1 is MTY, so this drills into its DEPTO level. VENTAS sums 1500.50 +
            ' 1000.00 = 2500.50.
            Llama(vista, "Rejilla_CellDoubleClick", rejilla, New DataGridViewCellEventArgs(0, 1))
            Assert.Equal("RH 1 800.00 | VENTAS 2 2500.50", Renglones())
            ' Row 1 is now VENTAS. With no level left, the grid shows its detail rows.
            Llama(vista, "Rejilla_CellDoubleClick", rejilla, New DataGridViewCellEventArgs(0, 1))
            Assert.Equal("MTY VENTAS 1500.50 | MTY VENTAS 1000.00", Renglones())
        End Using
    End Sub

    ''' <summary>Documento digital: un archivo de más de 3 MB se rechaza; Publicar registra el archivo con su tamaño como
    ''' texto y, sin descripción, su nombre.</summary>
    <Fact>
    Public Sub DocumentoDigital_Publicar()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "minetra_digital")
        IO.Directory.CreateDirectory(dir)
        Dim grande As String = IO.Path.Combine(dir, "grande.pdf")
        Dim contrato As String = IO.Path.Combine(dir, "contrato_prueba.pdf")
        ' A VB array bound of 3 * 1024 * 1024 gives one byte more than 3 MB, just enough to be
        ' rejected.
        IO.File.WriteAllBytes(grande, New Byte(3 * 1024 * 1024) {})
        ' 2621440 bytes is 2.5 times 1048576, which the form records as 2.5 Mb.
        IO.File.WriteAllBytes(contrato, New Byte(2621440 - 1) {})
        Valor("DELETE FROM dbIDIGITALIZADOR_DOCTOS WHERE BOOKID = 903")
        Dim resultado As DialogResult
        Dim textos As List(Of String) = Avisos(
            Sub()
                Using frm As New xEBD490010 With {.BookId = 903, .DocId = 5, .CicloId = 2026, .GrupoFirmanteId = 0}
                    frm.Show()
                    For Each archivo As String In {grande, contrato}
                        Ctl(Of TextBox)(frm, "ArchivoButtonEdit").Text = archivo
                        ' With an empty description, the file name without its extension becomes
                        ' the description.
                        Ctl(Of TextBox)(frm, "DescripcionTextEdit").Text = ""
                        Ctl(Of Button)(frm, "PublicarSimpleButton").PerformClick()
                    Next
                    resultado = frm.DialogResult
                End Using
            End Sub)
        Assert.Equal({"El archivo no puede ser mayor a 3 MB", "Archivo de Documento Digital publicado correctamente."}, textos.ToArray())
        Assert.Equal(DialogResult.OK, resultado)
        ' Concatenates description, size, type, name and document Id into one string, so a single
        ' scalar checks all five columns.
        Assert.Equal("contrato_prueba|2.5 Mb|.pdf|contrato_prueba|5", Valor("SELECT DESCRIPCION || '|' || FILESIZE || '|' || FILETYPE || '|' || FILENAME || '|' || DOCID FROM dbIDIGITALIZADOR_DOCTOS WHERE BOOKID = 903"))
    End Sub

    ''' <summary>Adjuntos de correo: quitar el reporte borra su relación con la plantilla; quitar un archivo borra su
    ''' adjunto "MailAttach" por nombre; un archivo repetido no se agrega dos veces.</summary>
    <Fact>
    Public Sub AdjuntosDeCorreo_AgregarYQuitar()
        Valor("DELETE FROM dbCONF_REPORTES WHERE NOMBRE = 'T_CORREO'")
        ' RETURNING gives the new report's Id, which links it to template 77 and is then added to
        ' the control.
        Dim reporte As Integer = CInt(Valor("INSERT INTO dbCONF_REPORTES (ID, NOMBRE, TIPO) SELECT COALESCE(MAX(ID), 0) + 1, 'T_CORREO', 0 FROM dbCONF_REPORTES RETURNING ID"))
        Valor("DELETE FROM dbMAIL_REPORT_RELATION WHERE MAILTEMPLATEID = 77")
        Valor("INSERT INTO dbMAIL_REPORT_RELATION (CVE_ENC, CVE_BLOQ, NUM_DOC, REPORTID, MAILTEMPLATEID) SELECT COALESCE(MAX(CVE_ENC), 0) + 1, 900, COALESCE(MAX(NUM_DOC), 0) + 1, @R, 77 FROM dbMAIL_REPORT_RELATION", "@R", reporte)
        Dim archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), "anexo_correo.pdf")
        IO.File.WriteAllText(archivo, "anexo")
        Valor("DELETE FROM dbFILESATTACH WHERE PROGRAMSEC = 'MailAttach' AND FILENAME = 'anexo_correo.pdf'")
        ' This pre-existing MailAttach row for template 77 is what removing the file chip must
        ' delete by name.
        Valor("INSERT INTO dbFILESATTACH (ID, FILENAME, PROGRAMSEC, IDSEC) SELECT COALESCE(MAX(ID), 0) + 1, 'anexo_correo.pdf', 'MailAttach', 77 FROM dbFILESATTACH")
        Dim adjuntos As New CTL_MailFilesAttached With {.MailTemplateId = 77}
        ' Avisos gets DialogResult.Yes here, so removals that ask for confirmation go ahead. The
        ' asserts below check that both lists and the seeded rows are empty.
        Avisos(
            Sub()
                Using frm As New Form
                    frm.Controls.Add(adjuntos)
                    frm.Show()
                    adjuntos.AddReport(reporte)
                    adjuntos.AddFiles(archivo)
                    ' The repeated path is ignored, leaving two chips: one for the report and one
                    ' for the file.
                    adjuntos.AddFiles(archivo)
                    Assert.Equal(2, adjuntos.Controls.OfType(Of CTRL_MailFileAttach).Count)
                    ' ToList copies the chips first, because each click removes its chip from
                    ' Controls while the loop is running.
                    For Each etiqueta As CTRL_MailFileAttach In adjuntos.Controls.OfType(Of CTRL_MailFileAttach).ToList()
                        Ctl(Of Button)(etiqueta, "SimpleButton1").PerformClick()
                    Next
                End Using
            End Sub, DialogResult.Yes)
        Assert.Empty(adjuntos.ReportAttached)
        Assert.Empty(adjuntos.FilesPath)
        ' The relation seeded above is gone once the report chip is removed.
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM dbMAIL_REPORT_RELATION WHERE MAILTEMPLATEID = 77")))
        ' The attachment row matched by MailAttach and the file name is deleted when the file chip
        ' is removed.
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM dbFILESATTACH WHERE PROGRAMSEC = 'MailAttach' AND FILENAME = 'anexo_correo.pdf'")))
    End Sub

End Class
