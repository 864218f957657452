' Dialog for editing one report-schema field's order, alias and text-format flag. The caller sets
' Id, Orden, Campo, Alais and FrmTxt before showing it, because Load trims the strings and copies
' them into the controls. The export button sends the edited values back through CLS_CATALOGOS,
' along with the order that was captured at load.
Imports CrystalDecisions.CrystalReports.Engine
Namespace ESPIRIT.REPRH
Public Class NR160014
    Inherits System.Windows.Forms.Form
#Region "Variables"
    Private _id As Integer
    Private _orden As Integer
    ''' <summary>
    ''' Order as it was when the form loaded, passed alongside the edited order so the update
    ''' receives both the old and new positions.
    ''' </summary>
    Private _ordenOriginal As Integer
    Private _campo As String
    Private _alias As String
    Private _frmtxt As String
#End Region

#Region "Propiedades"
    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Property Orden() As Integer
        Get
            Return _orden
        End Get
        Set(ByVal value As Integer)
            _orden = value
        End Set
    End Property

    Public Property Campo() As String
        Get
            Return _campo
        End Get
        Set(ByVal value As String)
            _campo = value
        End Set
    End Property

    Public Property Alais() As String
        Get
            Return _alias
        End Get
        Set(ByVal value As String)
            _alias = value
        End Set
    End Property

    Public Property FrmTxt() As String
        Get
            Return _frmtxt
        End Get
        Set(ByVal value As String)
            _frmtxt = value
        End Set
    End Property
#End Region

#Region "Funcionalidad"
    Private Sub NR160014_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Trim on a Nothing string throws, so Campo, Alais and FrmTxt must be assigned before the
        ' form loads.
        txtCampo.Text = _campo.Trim()
        txtOrden.Text = _orden.ToString
        _ordenOriginal = _orden
        txtAlias.Text = _alias.Trim()
        ' Only "SI" after trimming checks the box; "si", "NO" or blank all leave it unchecked.
        chkFrmTxt.Checked = IIf(_frmtxt.Trim = "SI", True, False)
    End Sub

    Private Sub NR160014_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Writes the flag back as "SI" or "NO", matching the test used in Load.
        Dim _formato As String = IIf(chkFrmTxt.Checked, "SI", "NO")

        Call CLS_CATALOGOS.ActualizaEsquemasPropiedadesCampos(Id, txtOrden.Text.Trim(), _ordenOriginal, txtAlias.Text.Trim(), _formato.Trim())
    End Sub

    Private Sub txtOrden_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOrden.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        ' A return of 0 means rejected: typing "a" (97) yields 0 and the key is swallowed, while
        ' "5" (53) passes through unchanged.
        Keyascii = CShort(SoloNumeros(Keyascii, CType(sender, TextBox).Text))

        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Backspace (8) is always let through so digits can still be deleted.
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        ' InStr returns 0 when the character is not one of the ten digits.
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function
#End Region
End Class
End Namespace
