' Form that prints a receipt for one finiquito record. The record id is set through the
' one-argument constructor or IdFiniquito. The print button passes that id and the date picker's
' value as the @ID and @fecha parameters of a Crystal report, then shows it in a modal viewer.
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class RecibosFiniquitos
    
    ''' <summary>
    ''' Declared without a type, so it holds an Object; the one-argument constructor stores whatever
    ''' it receives, and the IdFiniquito getter converts it back with CInt.
    ''' </summary>
    Private _ID_FINIQUITO
    Private _modo_operacion As String = ""

    Public Property ModoOperacion() As String
        Get
            Return _modo_operacion
        End Get
        Set(ByVal Value As String)
            _modo_operacion = Value
        End Set
    End Property

    Public Property IdFiniquito() As Integer
        Get
            Return CInt(_ID_FINIQUITO)
        End Get
        Set(ByVal value As Integer)
            _ID_FINIQUITO = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _ID_FINIQUITO = 0
    End Sub

    Public Sub New(ByVal IdFiniquito)
        MyBase.New()
        'Required by the Windows form Designer
        InitializeComponent()
        _ID_FINIQUITO = IdFiniquito
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose()

    End Sub

    Private Sub btnImprimir1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir1.Click

        Dim crReporte As CrystalDecisions.CrystalReports.Engine.ReportDocument
        crReporte = New LORVAVEX.reciboESTOriginalFiniquitos
        crReporte.SetParameterValue("@ID", _ID_FINIQUITO)
        crReporte.SetParameterValue("@fecha", Me.dtpFiniquito.Value)

        ' ShowDialog blocks until the viewer closes, so the viewer and then the report are
        ' disposed only after the user has finished with them.
        Dim visorReporte As New CR_VISOR
        visorReporte.ReporteLogon(crReporte)
        visorReporte.crvVisor.ReportSource = crReporte
        visorReporte.ShowDialog()
        visorReporte.Dispose()
        crReporte.Dispose()

    End Sub

End Class
End Namespace
