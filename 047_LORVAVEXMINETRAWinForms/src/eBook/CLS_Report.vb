Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace eBook

    ''' <summary>Carga de los reportes (.rpt) que guardan los books.</summary>
    Public Class CLS_Report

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
