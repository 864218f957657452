' Form for creating or editing one entry of the backup catalog, which has a key, a description and
' an activated flag. When Operacion is "E", the load step reads the record named by CveRespa into
' the controls, locks the key box and logs the view; otherwise the form opens empty with the flag
' checked. Accept writes the three values through the catalog class, logs the save and reveals the
' configure button. That button opens NR100010 in mode "M" for the same key. Each caller of
' CreaBitacora fills _descripcionBITA just before calling it.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports System
Imports System.Data
Namespace ESPIRIT.RESPALDO
Public Class NR100040
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' dtCATRESPALDOS holds the rows loaded for editing; the existence check refills
    ''' dtCATRESPALDOS2 instead, so it never replaces the edited record's data.
    ''' </summary>
    Dim dtCATRESPALDOS As New DataTable
    Dim dtCATRESPALDOS2 As New DataTable
    ''' <summary>
    ''' The opening form sets this and CveRespa before the form loads; "E" selects edit mode and
    ''' CveRespa names the record to load.
    ''' </summary>
    Private _operacion As String
    Private _usuario As String
    Private _cveRespa As String

    ''' <summary>
    ''' Log text shared between the load or save step that builds it and CreaBitacora, which sends
    ''' it.
    ''' </summary>
    Private _descripcionBITA As String


    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    Public Property CveRespa() As String
        Get
            Return _cveRespa
        End Get
        Set(ByVal Value As String)
            _cveRespa = Value
        End Set
    End Property


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region
    Private Sub NR100040_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try

            ' Showing the form first lets the Focus call at the end succeed, since a control can
            ' take focus only once its form is visible.
            Me.Show()

            ' New records start activated; in edit mode TomaDatos overwrites this with the stored
            ' value.
            Me.chkActivado.Checked = True

            ' Configuration needs a saved record, so a new record gets this button only after a
            ' successful save.
            Me.btnConfigurar.Visible = IIf(Me.Operacion = "E", True, False)

            SetCatalogosGenerales()
            txtcveGrupo.Focus()

        Catch ex As Exception
            MessageBox.Show("NR100040_Load : " & ex.Message)
        End Try


    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        ' Close y no Dispose: en Mono, desechar el diálogo dentro de su ShowDialog deja deshabilitada la forma que lo abrió.
        Me.Close()

    End Sub

#Region "CATALOGOS"

#Region "Respaldos"

    Private Sub SetCatalogosGenerales()

        If Me.Operacion = "E" Then
            TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()

        ' The key identifies the record being saved, so it is locked while editing.
        Me.txtcveGrupo.Enabled = False

        dtCATRESPALDOS = ZALBENO.RESPALDO.CLS_CATALOGOS.GetCatalogoRespaldo(_cveRespa.ToUpper.Trim)

        Dim respaldos() As DataRow
        Dim row As DataRow

        ' The filter uses the key upper-cased and trimmed; with no matching row, respaldos(0)
        ' throws and the Load handler shows the message.
        respaldos = dtCATRESPALDOS.Select("clave = '" & _cveRespa.ToUpper.Trim & "'")

        row = respaldos(0)

        txtcveGrupo.Text = IIf(Not IsDBNull(row("CLAVE")), Trim(row("CLAVE")), "")
        txtDescripcion.Text = IIf(Not IsDBNull(row("DESCRIPCION")), Trim(row("DESCRIPCION")), "")
        ' The flag is stored as text, and only "SI" after trimming checks the box; for example "SI
        ' " checks it, while "NO" or any other value clears it.
        chkActivado.Checked = IIf(Trim(row("ACTIVADO")) = "SI", True, False)


        ' TomaDatos runs only in edit mode, so this label always reads "EDITAR".
        _descripcionBITA = "CATALOGO RESPALDOS, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Clave : " & Me.txtcveGrupo.Text & "-" & Me.txtDescripcion.Text.Trim
        _descripcionBITA += ", Activado : " & IIf(Me.chkActivado.Checked, "SI", "NO")

        CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click


        Try
            ' The flag is passed as "SI" or "NO", matching how TomaDatos reads it back.
            ZALBENO.RESPALDO.CLS_CATALOGOS.ActualizaCatalogoRespaldo(txtcveGrupo.Text.Trim, txtDescripcion.Text.Trim, IIf(chkActivado.Checked, "SI", "NO"))
            _descripcionBITA = "CATALOGO RESPALDOS, GRABAR Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Catalogo : " & Me.txtcveGrupo.Text & "-" & Me.txtDescripcion.Text.Trim
            _descripcionBITA += ", Activado : " & IIf(Me.chkActivado.Checked, "SI", "NO")

            CreaBitacora()
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Me.btnConfigurar.Visible = True

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try

    End Sub
    Private Sub ValidaExiste()

        Dim clave As String = Me.txtcveGrupo.Text.Trim
        Dim gRows As DataRow()

        dtCATRESPALDOS2 = ZALBENO.RESPALDO.CLS_CATALOGOS.GetCatalogoRespaldo(txtcveGrupo.Text.Trim)

        gRows = dtCATRESPALDOS2.Select("clave='" & Me.txtcveGrupo.Text.Trim & "'")
        ' Any match means the key is already taken; clearing the box and refocusing makes the user
        ' enter another one.
        If gRows.Length > 0 Then
            MessageBox.Show("La clave del Respaldo ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcveGrupo.Text = ""
            Me.txtcveGrupo.Focus()
        End If

    End Sub
    Private Function ValidaCapturas() As Boolean

        Dim blnRes As Boolean = True

        If txtcveGrupo.Text.Trim = "" Then
            blnRes = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcveGrupo.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            blnRes = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
        End If
        ' Only the first empty field is reported and focused, so a second empty field shows up on
        ' the next check.
        ValidaCapturas = blnRes
    End Function

#End Region

#End Region

    Private Sub txtcveGrupo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveGrupo.LostFocus
        ValidaExiste()
    End Sub


    Private Sub CreaBitacora()
        Dim CLS_PARAMETROS As CLS_PARAMETROS


        Try

            CLS_PARAMETROS = New CLS_PARAMETROS

            ' Mid from position 1 keeps at most the first 2000 characters; shorter text passes
            ' through unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With CLS_PARAMETROS
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Now, "HH:mm:ss")
                ' The user comes from the global gUSUARIO, not from this form's usuario property.
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    Private Sub btnConfigurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigurar.Click

        ' Operacion is switched to "E" so that later saves from this form are logged as "EDITAR".
        Operacion = "E"
        Dim forma As New NR100010
        forma.ModoOperacion = "M"
        forma.ClaveResp = Me.txtcveGrupo.Text.Trim
        forma.ShowDialog()
        forma.Dispose()

    End Sub

End Class
End Namespace
