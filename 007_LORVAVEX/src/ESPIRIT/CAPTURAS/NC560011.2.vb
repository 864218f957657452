' Part of a Windows Forms form that holds eight DataTables as fields and exposes four string
' properties that read and write their underscore-prefixed fields directly. The constructor builds
' the controls, and Dispose frees the components container before passing control to the base
' form.
Imports System.Drawing.Printing
Imports System.Xml.Serialization
Imports LORVAVEX.ESPIRIT.Reportes
Imports Procnasa.Librerias.Presentacion.Controles
Imports System.Data.OleDb

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each table is created when the form is constructed, so these fields are never Nothing even
    ''' before anything fills them.
    ''' </summary>
    Dim dtEMPRESAS As DataTable = New DataTable
    Dim dtEMPRESAS2 As DataTable = New DataTable
    Dim dtPERFILES As DataTable = New DataTable
    Dim dtBANCOS As DataTable = New DataTable
    Dim dtBANCOSFA As DataTable = New DataTable
    Dim dtGRUPOS As DataTable = New DataTable
    Dim dtREGIMENSAT As DataTable = New DataTable
    Dim dtORIGENRECURSOS As DataTable = New DataTable

    ''' <summary>
    ''' These properties do no validation, so values pass straight through to their fields.
    ''' </summary>
    Public Property usuario() As String
        Get
            Return Me._usuario
        End Get
        Set(ByVal value As String)
            Me._usuario = value
        End Set
    End Property
    Public Property Operacion() As String
        Get
            Return Me._operacion
        End Get
        Set(ByVal value As String)
            Me._operacion = value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return Me._cveempresa
        End Get
        Set(ByVal value As String)
            Me._cveempresa = value
        End Set
    End Property
    Public Property CveGrupo() As String
        Get
            Return Me._cvegrupo
        End Get
        Set(ByVal value As String)
            Me._cvegrupo = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when disposing is True, and only if the container exists.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs in every case.
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
