Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook

    ''' <summary>Carga de los reportes (.rpt) que guardan los books.</summary>
    Public Class CLS_Report

        ''' <summary>Conexión de los datos del reporte ("" = la del sistema).</summary>
        Public Property connectionString As String = ""

        ''' <summary>
        ''' Corre el reporte guardado ReportId: su .rpt (el adjunto del reporte), los valores de sus
        ''' preguntas en el orden de Params y, si el reporte tiene procedimiento almacenado, sus datos.
        ''' Destino 0 (el que usan los programas) lo muestra en pantalla en el visor.
        ''' </summary>
        Public Sub PerformReport(ByVal ReportId As Integer, ByVal Params As ArrayList, ByVal Destino As Integer)
            Dim Negocio As New CLS_ReportBAL With {.ConnectionString = connectionString}
            Dim Info As CLS_ReportInfo = Negocio.GetReportById(ReportId)
            If Info Is Nothing Then Throw New Exception(String.Format("PerformReport: no existe el reporte {0}.", ReportId))

            Dim Archivo As String = CLS_ReportBAL.GetRPTFilePath(IO.Path.Combine(IO.Path.GetTempPath(), "Reportes"), ReportId)
            If String.IsNullOrEmpty(Archivo) Then Throw New Exception(String.Format("PerformReport: el reporte {0} no tiene su archivo .rpt.", Info.Name))

            ' Cada pregunta toma el valor de Params en su misma posición (o su valor por omisión).
            Dim Valores As New Hashtable
            Dim Preguntas As List(Of CLS_ReportQuestionInfo) = Negocio.GetQuestions(ReportId)
            For i As Integer = 0 To Preguntas.Count - 1
                Dim Valor As Object = If(Params IsNot Nothing AndAlso i < Params.Count, Params(i), Preguntas(i).DefaultValue)
                Valores(Preguntas(i).FilterName) = Valor
            Next

            Dim Reporte As ReportDocument = LoadRPT(Archivo, Valores, connectionString)
            If Not String.IsNullOrEmpty(Info.StoredProcedure) Then
                Reporte.SetDataSource(Negocio.GetReportTableFromStoredProcedure(Info, Valores))
            End If

            Dim Visor As New Form With {.Text = If(String.IsNullOrEmpty(Info.Description), Info.Name, Info.Description),
                                        .WindowState = FormWindowState.Maximized, .StartPosition = FormStartPosition.CenterScreen}
            Visor.Controls.Add(New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill, .ReportSource = Reporte})
            Visor.ShowDialog()
        End Sub

        ''' <summary>
        ''' Carga el .rpt, le pasa los parámetros (nombre -> valor) y, si se da la cadena de
        ''' conexión, la conexión de cada tabla.
        ''' </summary>
        Public Shared Function LoadRPT(ByVal FileName As String, ByVal Params As Hashtable, Optional ByVal ConnectionString As String = "") As ReportDocument
            Dim Reporte As New ReportDocument
            Reporte.Load(FileName, OpenReportMethod.OpenReportByTempCopy)
            If Not String.IsNullOrEmpty(ConnectionString) Then
                Dim Cadena As New SqlConnectionStringBuilder(ConnectionString)
                Dim Info As New TableLogOnInfo
                Info.ConnectionInfo.ServerName = Cadena.DataSource
                Info.ConnectionInfo.DatabaseName = Cadena.InitialCatalog
                Info.ConnectionInfo.UserID = Cadena.UserID
                Info.ConnectionInfo.Password = Cadena.Password
                For Each Tabla As Table In Reporte.Database.Tables
                    Tabla.ApplyLogOnInfo(Info)
                Next
            End If
            If Params IsNot Nothing Then
                For Each Llave As Object In Params.Keys
                    Reporte.SetParameterValue(CStr(Llave), Params(Llave))
                Next
            End If
            Return Reporte
        End Function

    End Class

End Namespace
