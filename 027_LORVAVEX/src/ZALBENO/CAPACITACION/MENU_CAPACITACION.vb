' Builds a fixed-size dialog with a title strip and a top-down flow panel holding one button per
' training screen. The constructor registers each entry through AgregaOpcion, which gives the
' button a factory function and wires its Click to AbreForma. AbreForma builds the screen only
' when the button is clicked and shows it modally with the menu disabled. It reports any failure
' in a message box, then re-enables the menu and disposes the screen.
Namespace ZALBENO.CAPACITACION
''' <summary>
''' Menú del módulo de capacitación, la clave MENU de CAPACITACION.exe (opción "Mod. Capacitacion" del menú que
''' escribe 014 CLS_CHKEspiritBAL). Un botón por pantalla de 027; cada una se abre como diálogo. La evaluación
''' (NC140010) se abre desde la programación de cursos y las constancias DC-3 (NC160010) desde la evaluación.
''' </summary>
Public Class MENU_CAPACITACION
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Dim pnlOpciones As New FlowLayoutPanel
        Dim lblTitulo As New Label

        Me.Text = "CAPACITACION"
        Me.Name = "MENU_CAPACITACION"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.ClientSize = New Size(950, 420)

        lblTitulo.Text = "CAPACITACION"
        lblTitulo.Dock = DockStyle.Top
        lblTitulo.Height = 32
        lblTitulo.TextAlign = ContentAlignment.MiddleCenter
        lblTitulo.Font = New Font("Verdana", 12, FontStyle.Bold)

        pnlOpciones.Dock = DockStyle.Fill
        pnlOpciones.FlowDirection = FlowDirection.TopDown
        pnlOpciones.Padding = New Padding(8)

        ' Buttons appear in the order of these calls. Each entry passes a lambda rather than a
        ' form, so no screen is built until its button is clicked, and every click gets a fresh
        ' instance.
        AgregaOpcion(pnlOpciones, "CATALOGO DE CONOCIMIENTOS", Function() New NC100010)
        AgregaOpcion(pnlOpciones, "CATALOGO DE IDIOMAS", Function() New NC310010)
        AgregaOpcion(pnlOpciones, "CATALOGO DE INSTRUCTORES", Function() New ESPIRIT.CAPACITACION.NC110010)
        AgregaOpcion(pnlOpciones, "CATALOGO DE CURSOS", Function() New ESPIRIT.CAPACITACION.NC120010)
        AgregaOpcion(pnlOpciones, "AREAS TEMATICAS STPS", Function() New NC190010)
        ' This is the same class as the entry above, but the object initializer sets
        ' origen_operacion to "O" before the form is returned. The entry above leaves that member
        ' at its default.
        AgregaOpcion(pnlOpciones, "OCUPACIONES STPS", Function() New NC190010 With {.origen_operacion = "O"})
        AgregaOpcion(pnlOpciones, "PROGRAMACION DE CURSOS", Function() New ESPIRIT.CAPACITACION.NC130010)
        AgregaOpcion(pnlOpciones, "KARDEX INDIVIDUAL DE CURSOS", Function() New ESPIRIT.CAPACITACION.NC150010)
        AgregaOpcion(pnlOpciones, "LISTA DE CONSTANCIAS DC4", Function() New NC170010)
        AgregaOpcion(pnlOpciones, "CATALOGOS GENERALES", Function() New ESPIRIT.CAPACITACION.NC180010)
        AgregaOpcion(pnlOpciones, "CURSOS TOMADOS", Function() New ESPIRIT.CAPACITACION.NC230010)
        AgregaOpcion(pnlOpciones, "PERSONAL SIN CURSO OBLIGATORIO", Function() New ESPIRIT.CAPACITACION.NC240010)
        AgregaOpcion(pnlOpciones, "ALTAS PARA INDUCCION", Function() New ESPIRIT.CAPACITACION.NC250010)
        AgregaOpcion(pnlOpciones, "TRABAJADORES CON INDUCCION", Function() New ESPIRIT.CAPACITACION.NC260010)
        AgregaOpcion(pnlOpciones, "PROMOCIONES", Function() New ESPIRIT.CAPACITACION.NC280010)
        AgregaOpcion(pnlOpciones, "HISTORIAL LABORAL", Function() New ESPIRIT.CAPACITACION.NC290010)
        AgregaOpcion(pnlOpciones, "HORAS - HOMBRE", Function() New NC300010)
        AgregaOpcion(pnlOpciones, "CURSOS - TRABAJADORES", Function() New ESPIRIT.CAPACITACION.NC320010)
        AgregaOpcion(pnlOpciones, "TRABAJADORES EN CURSOS", Function() New Trabincurso)

        ' The Fill panel is added before the Top label because docking is laid out from the last
        ' control added. The label takes its 32-pixel strip first, and the panel fills what
        ' remains.
        Me.Controls.Add(pnlOpciones)
        Me.Controls.Add(lblTitulo)
    End Sub

    Private Sub AgregaOpcion(ByVal pnl As FlowLayoutPanel, ByVal texto As String, ByVal forma As Func(Of Form))
        Dim btn As New Button
        btn.Text = texto
        ' With the default margin of 3, each button takes 306 by 40 pixels. The panel has 420 - 32
        ' - 16 = 372 pixels of height, so 9 buttons fit per column. The 19 entries wrap into three
        ' columns (9, 9, 1), using 918 of the 934 usable pixels of width.
        btn.Size = New Size(300, 34)
        AddHandler btn.Click, Sub() AbreForma(forma)
        pnl.Controls.Add(btn)
    End Sub

    Private Sub AbreForma(ByVal forma As Func(Of Form))
        Dim frm As Form = Nothing
        Try
            ' The menu is disabled before the factory runs, so a constructor that throws is also
            ' caught here, and Finally still re-enables the menu.
            Me.Enabled = False
            frm = forma()
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("MENU_CAPACITACION : " & ex.Message)
        Finally
            Me.Enabled = True
            ' frm stays Nothing when the factory throws. A form shown with ShowDialog is not
            ' disposed when it closes, so it is released here.
            If frm IsNot Nothing Then frm.Dispose()
        End Try
    End Sub

End Class
End Namespace
