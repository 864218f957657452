' Lets the user pick a company and a status, then blocks or unblocks the supervisors checked in a
' list. The Load handler sets the status to index 0 and loads the user's companies. Loading the
' companies binds the first company and fills the list through FiltraPorEmpresa and
' GetSupervisores. Later changes to either combo refill the list through the same path, but only
' once lContinua is True. The block and unblock buttons read the checked keys, send them to
' CLS_CATALOGOS in two different string shapes, and then refill the list.
#Region "Imports"
Imports LORVAVEX.ESPIRIT.CONTROL_MENU
#End Region

Namespace ESPIRIT.REPSUPERVISOR
Public Class BloqueoMasivoSupervisor

#Region "Varibles Archivo"
    Dim dtCOMPANIAS As DataTable
    Dim dtSUPERVISORES As DataTable
    ''' <summary>
    ''' Company key last read by FiltraPorEmpresa; the status handler reuses it and skips the reload
    ''' while it is still Nothing.
    ''' </summary>
    Dim _filtrocveempresa As String
    Private lContinua As Boolean = False
    Private dsTABLAS As DataSet = New DataSet
    Private conn As SqlClient.SqlConnection
    Private cmd As SqlClient.SqlCommand
    Dim var As String
#End Region

    ''' <summary>
    ''' Refills the list for the new status, then enables only the button that fits it: index 1
    ''' enables unblocking only, and any other index enables blocking only.
    ''' </summary>
    Private Sub cmbEstatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEstatus.SelectedIndexChanged
        If lContinua Then
            If _filtrocveempresa IsNot Nothing Then GetSupervisores(_filtrocveempresa.Trim, cmbEstatus.SelectedIndex)
            If cmbEstatus.SelectedIndex = 1 Then
                btnBloquear.Enabled = False
                btnDesbloquear.Enabled = True
            Else
                btnBloquear.Enabled = True
                btnDesbloquear.Enabled = False
            End If
        End If
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub BloqueoMasivoSupervisor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim solocopia As String = My.Application.Info.Copyright.ToString.Trim
        Dim Met As String = "19.10.30.1851"

        sbpMensaje.Text = Met.Trim

        ' Index 0 matches the button states set below, so the form opens in blocking mode.
        cmbEstatus.SelectedIndex = 0
        btnBloquear.Enabled = True
        btnDesbloquear.Enabled = False

        SetCatalogosGenerales_()

        ' Set only after the catalogs are loaded. Setting cmbEstatus.SelectedIndex and binding
        ' cmbEmpresa above both raise SelectedIndexChanged, and the handlers must not reload the
        ' list before the catalogs are loaded.
        lContinua = True
    End Sub

    ''' <summary>
    ''' Builds a filter fragment from the checked keys. For example, keys A1 and B2 give " AND
    ''' (clave_trabajador in ('A1','B2'))", which is passed with "I".
    ''' </summary>
    Private Sub btnBloquear_Click(sender As Object, e As EventArgs) Handles btnBloquear.Click
        Dim Seleccion = chkSupervisores.CheckedItems
        Dim clave As String

        Dim clave_trabajador As String = "clave_trabajador"


        If Seleccion.Count > 0 Then
            Dim qry As String = " AND (" & clave_trabajador & " in ("

            For I = 0 To Seleccion.Count - 1
                ' Making each checked item the selected one lets SelectedValue return its
                ' clave_trabajador through the ValueMember set in GetSupervisores.
                chkSupervisores.SelectedItem = Seleccion(I)
                clave = chkSupervisores.SelectedValue.ToString.Trim
                qry = qry & "'" & clave & "'"
                ' Adds a comma after every key except the last one.
                If I < (Seleccion.Count() - 1) Then
                    qry += ","
                End If
            Next
            qry = qry & "))"

            ZALBENO.REPSUPERVISOR.CLS_CATALOGOS.BloqueaSupervisores(qry, "I")
            ' The list is refilled before unchecking here, while unblocking does these two steps
            ' in the opposite order.
            FiltraPorEmpresa()
            MessageBox.Show("Supervisores Bloqueados Exitosamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            UnCheckListItems_(chkSupervisores)
        Else
            MessageBox.Show("Por favor seleccione los supervisores que desea bloquear", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Unlike blocking, passes only the quoted, comma-separated keys, such as 'A1','B2', with no
    ''' AND or IN wrapper.
    ''' </summary>
    Private Sub btnDesbloquear_Click(sender As Object, e As EventArgs) Handles btnDesbloquear.Click
        Dim Seleccion = chkSupervisores.CheckedItems
        Dim clave As String
        If Seleccion.Count > 0 Then
            Dim qry As String = ""

            For I = 0 To Seleccion.Count - 1
                chkSupervisores.SelectedItem = Seleccion(I)
                clave = chkSupervisores.SelectedValue.ToString.Trim
                qry = qry & "'" & clave & "'"
                If I < (Seleccion.Count() - 1) Then
                    qry += ","
                End If
            Next
            ZALBENO.REPSUPERVISOR.CLS_CATALOGOS.DesbloqueaSupervisores(qry)
            UnCheckListItems_(chkSupervisores)
            FiltraPorEmpresa()
            MessageBox.Show("Supervisores Desbloqueados Exitosamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Por favor seleccione los supervisores que desea desbloquear", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnSeleccionar_Click(sender As Object, e As EventArgs) Handles btnSeleccionar.Click
        ' Toggles between checking and unchecking every supervisor, based on the button's caption.
        selecdeselec(chkSupervisores, btnSeleccionar, 1)
    End Sub

#Region "Metodos"
    Private Sub SetCatalogosGenerales_()
        ' The companies depend on the login of gUSUARIO. If none come back, the company combo
        ' stays unbound and no supervisors are loaded.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This raises cmbEmpresa_SelectedIndexChanged, but lContinua is still False at that
            ' point, so the list is filled by the explicit call below.
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub FiltraPorEmpresa()
        _filtrocveempresa = CStr(cmbEmpresa.SelectedValue)
        GetSupervisores(_filtrocveempresa.Trim, cmbEstatus.SelectedIndex)
    End Sub

    Private Sub GetSupervisores(ByVal CveEmp As String, ByVal Tipo As Integer)
        ' Tipo is the status combo's index. A Nothing or empty result clears the list, so rows
        ' from an earlier company or status are not left showing.
        dtSUPERVISORES = CLS_CATALOGOS.GetRelojSupervisoresByTipo(CveEmp.Trim, Tipo)
        If Not dtSUPERVISORES Is Nothing AndAlso dtSUPERVISORES.Rows.Count > 0 Then
            chkSupervisores.DataSource = dtSUPERVISORES
            chkSupervisores.DisplayMember = "Nombre"
            chkSupervisores.ValueMember = "clave_trabajador"
        Else
            chkSupervisores.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Decides by the caption's first letter. With nothing checked, or a caption starting with "S",
    ''' it checks every item and "Seleccionar" becomes "Deseleccionar". Otherwise it unchecks every
    ''' item and the caption changes back.
    ''' </summary>
    Private Sub selecdeselec(chkList As CheckedListBox, boton As Button, opcion As Integer)
        Dim texto As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or texto = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    ''' <summary>
    ''' Sets each item through both SetItemCheckState and SetItemChecked; UnCheckListItems_ below
    ''' mirrors this with the unchecked state.
    ''' </summary>
    Public Sub CheckListItems_(chkList As CheckedListBox)
        For i As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    Public Sub UnCheckListItems_(chkList As CheckedListBox)
        For i As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub
    Private Sub GetSupervisoresBloqueados()
        ' Calls BloqueaSupervisores with an empty fragment and "C", and binds the returned table
        ' the same way GetSupervisores does.
        dtSUPERVISORES = ZALBENO.REPSUPERVISOR.CLS_CATALOGOS.BloqueaSupervisores("", "C")
        If Not dtSUPERVISORES Is Nothing AndAlso dtSUPERVISORES.Rows.Count > 0 Then
            chkSupervisores.DataSource = dtSUPERVISORES
            chkSupervisores.DisplayMember = "Nombre"
            chkSupervisores.ValueMember = "clave_trabajador"
        Else
            chkSupervisores.DataSource = Nothing
        End If
    End Sub

#End Region


End Class
End Namespace
