' Shows payroll totals for the year in Anio and the month in Mes in a grid. A double-click on a
' grid cell or the BarButtonItem2 click starts ReciboBAL.getTotNom on a new thread through
' CallBack.RunMethod. The business layer reports progress back as GralCallBack events.
' CallBack_GralCallBack reads each event's StepCustom string to drive the loading splash and
' message boxes, and on "OPENTOTNOM" opens xINC460010 with the returned table.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports GarreVel.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.ExceptionHandler

Public Class xINC450010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
#Region "Declaraciones"
        ''' <summary>
        ''' Replaced with a new instance before each background request.
        ''' </summary>
        Dim ReciboBAL As CLS_ReciboNomina_BAL
        ''' <summary>
        ''' Created in Load. It is passed into getTotNom, and its GralCallBack event feeds
        ''' CallBack_GralCallBack.
        ''' </summary>
        Dim CallBack As CLS_BackgroundCallBack
        Dim Splash As CTRL_LoadingSplash
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' The caller should set Anio and Mes before the form loads, because Load reads them for
        ''' the title and combos. Both are also forwarded to getTotNom and xINC460010.
        ''' </summary>
        Public Property Anio As Integer
        Public Property Mes As Integer
        ''' <summary>
        ''' Bound to the grid only when it is not Nothing and has at least one row.
        ''' </summary>
        Public Property dtRes As DataTable
#End Region

#Region "Eventos"
        ''' <summary>
        ''' Dispatches on StepCustom, and unknown steps are ignored. For example, "PROCESWS" sets
        ''' the splash description from MssgDet and the progress bar from IntValue, and
        ''' "PROCESWSFIN" hides the splash and reports completion.
        ''' </summary>
        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
            Try
                Select Case e.Response.StepCustom
                    Case "ERROR"
                        MessageBox.Show($"{e.Response.MssgError}")
                        Splash.SetProgressValue(0)
                        Splash.Show("Procesando", "Cargando...")
                        Splash.Hide()
                    Case "Load"
                        Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                    Case "MESAGGE"
                        Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Case "CLOSE"
                        Splash.Hide()
                        MessageBox.Show("XML Exportados")
                    Case "FINISHED"
                        Splash.Hide()
                    Case "OPENTOTNOM"
                        Splash.Hide()
                        ' Opened modally with the response table and the same year and month, then
                        ' disposed once the dialog closes.
                        Dim Forma As New xINC460010
                        Forma.dtRes = e.Response.TableValue
                        Forma.Anio = Anio
                        Forma.Mes = Mes
                        Forma.ShowDialog()
                        Forma.Dispose()
                    Case "INITWS"
                        Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                    Case "PROCESWS"
                        Splash.SetDescription(e.Response.MssgDet)
                        Splash.SetProgressValue(e.Response.IntValue)
                    Case "PROCESWSFIN"
                        Splash.Hide()
                        MessageBox.Show("Proceso terminado")
                End Select
            Catch ex As Exception
                ' Prefixes the method name so the failing handler can be identified.
                Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
            End Try
        End Sub

        Private Sub xINC450010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Try
                ' The "0#" format pads the month to two digits, so Mes 3 appears as "03".
                Text = $"Totales nóminas [{Anio}-{Mes.ToString("0#")}]"
                FormNameBarStaticItem.Caption = "xINC450010"
                'Crea invocadores de procesos asincronos
                CallBack = New CLS_BackgroundCallBack
                ' Attached before any request can run, so progress events reach the handler.
                AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
                'Crea pantalla de carga
                Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Default, HorzAlignment.Default)
                'Pasar datos al grid 
                If Not (dtRes Is Nothing) Then
                    If dtRes.Rows.Count > 0 Then
                        GridControlTOTReg.DataSource = dtRes
                    End If
                End If
                'Titulo
                ComboBoxEditAnio.EditValue = Anio
                ' MonthName(Mes, False) returns the full month name in the current culture, which
                ' is then title-cased, so a Spanish culture turns 3 into "Marzo".
                ComboBoxEditMes.EditValue = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(MonthName(Mes, False))
            Catch ex As Exception
            End Try
        End Sub

        Private Sub GridViewTOTReg_DoubleClick(sender As Object, e As EventArgs) Handles GridViewTOTReg.DoubleClick
            Dim aMouseEventArgs As DXMouseEventArgs = CType(e, DXMouseEventArgs)
            Dim grid As GridView = CType(sender, GridView)
            Dim info As GridHitInfo = grid.CalcHitInfo(aMouseEventArgs.Location)
            ' Only hits on a data cell continue. Headers and empty areas are ignored, and a
            ' negative focused row handle is rejected.
            If info.InRowCell Then
                If info.Column.FieldName IsNot Nothing AndAlso GridViewTOTReg.FocusedRowHandle >= 0 Then
                    ReciboBAL = New CLS_ReciboNomina_BAL
                    ' The request does not depend on the clicked row. It sends the same arguments
                    ' as the toolbar button.
                    CallBack.RunMethod(New Thread(Sub() ReciboBAL.getTotNom(CallBack, Anio, Mes, 0, False)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Repeats the double-click request for the form's year and month.
        ''' </summary>
        Private Sub BarButtonItem2_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem2.ItemClick
            ReciboBAL = New CLS_ReciboNomina_BAL
            CallBack.RunMethod(New Thread(Sub() ReciboBAL.getTotNom(CallBack, Anio, Mes, 0, False)))
        End Sub
#End Region

#Region "Métodos"

#End Region
    End Class
