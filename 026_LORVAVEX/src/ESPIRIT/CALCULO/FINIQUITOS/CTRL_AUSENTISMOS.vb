' CTRL_AUSENTISMOS: la pestaña de ausentismos del trabajador en NC620010_01, que la crea con
' New(Trabajador) y llama a EnableControles. Solo consulta.
Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class CTRL_AUSENTISMOS
    Inherits System.Windows.Forms.UserControl

    Dim mTRABAJADOR As LORVAVEX.ESPIRIT.CLS_TRABAJADOR
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Private m_enable As Boolean

    ''' <summary>
    ''' The grid is built here in code, read-only and filling the control. The data is loaded later,
    ''' in the Load event, from the worker passed in.
    ''' </summary>
    Public Sub New(ByVal Trabajador As LORVAVEX.ESPIRIT.CLS_TRABAJADOR)
        MyBase.New()
        mTRABAJADOR = Trabajador
        dgDatos = New System.Windows.Forms.DataGrid
        dgDatos.Dock = DockStyle.Fill
        dgDatos.ReadOnly = True
        dgDatos.CaptionText = "AUSENTISMOS"
        Me.Dock = DockStyle.Fill
        Me.Controls.Add(dgDatos)
    End Sub

    ''' <summary>
    ''' The value is only stored. Nothing in this class reads it.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal value As Boolean)
            m_enable = value
        End Set
    End Property

    Private Sub CTRL_AUSENTISMOS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos()
            If Not dtAUSENTISMOS Is Nothing Then
                ' AllowNew is turned off on the view so the grid offers no blank row for new
                ' entries. A table that is Nothing leaves the grid empty.
                dtAUSENTISMOS.DefaultView.AllowNew = False
                dgDatos.DataSource = dtAUSENTISMOS
            End If
        Catch ex As Exception
            MessageBox.Show("CTRL_AUSENTISMOS_Load : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
