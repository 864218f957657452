' Part of a Windows Forms form that holds four DataTables created empty at construction, a Boolean
' flag starting False, and two string properties that read and write their backing fields.
' Construction runs the designer's InitializeComponent, and disposal releases the components
' container before the base form cleans up.
Imports MinetraPresentation
Imports LORVAVEX.ESPIRIT.Genesis
Imports LORVAVEX.ESPIRIT.RouterFunctions
Imports LORVAVEX.ESPIRIT.Procnasa
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports DevExpress.XtraGrid

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form

    Dim dtCONCEPTOS As New DataTable
    Dim dtRENGLONESDEM As New DataTable
    Dim dtREFERENCIASAT As New DataTable
    Dim dtrefneg As New DataTable
    Dim lcontinua As Boolean = False

    ''' <summary>
    ''' The setter has no checks, so Nothing or empty values are stored as given.
    ''' </summary>
    Public Property cve_concepto() As String
        Get
            Return _cve_concepto
        End Get
        Set(ByVal value As String)
            _cve_concepto = value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The components container can be Nothing when the designer created no components,
            ' which is why it is checked first.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' This runs whether or not disposing is True, so the base form always releases its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

#End Region
End Class
End Namespace
