' Windows form that lets the user pick an input folder, start an XML import on a background thread
' and follow its progress in a loading splash. The load handler creates the shared callback, the
' splash and the business-layer objects, and reads the configuration once. The import button
' passes that same callback to an ImportacionM instance, so every step the worker reports arrives
' in CallBack_GralCallBack, keyed on the step name. Totals from earlier steps are kept in
' CountLotes and CountRows and used to word later progress text, so TOTALLOTES should come before
' SETLOTES and Init before Process. VerifyBitacora builds the import log record in BitacoraINFO
' from the configured origin and project and the last stored log row.
Imports System.IO
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports System.Diagnostics
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace Forms
Public Class xINC360010
    Inherits eBookGeneralRibbonForm

    ''' <summary>
    ''' Controla los estados del proceso
    ''' </summary>
    ''' <remarks></remarks>
    Dim CallBack As CLS_BackgroundCallBack

    ''' <summary>
    ''' Controlador de la carga
    ''' </summary>
    ''' <remarks></remarks>
    Private Splash As CTRL_LoadingSplash

    ''' <summary>
    ''' Variable del objeto configuracion
    ''' </summary>
    ''' <remarks></remarks>
    Dim ConfigNorberiaInfo As CLS_NorberiaConfig_INFO

    ''' <summary>
    ''' Clase funcional para cargar la configuracion
    ''' </summary>
    ''' <remarks></remarks>
    Dim ConfigNorberiaBAL As CLS_NorberiaConfig_BAL

    ''' <summary>
    ''' Variable id de la bitacora
    ''' </summary>
    ''' <remarks></remarks>
    Dim IdBitacora As Integer = -1

    ''' <summary>
    ''' Bandera de validacion para la fecha de la bitacora
    ''' </summary>
    ''' <remarks></remarks>
    Dim ValidateFecha As Object = False


    ''' <summary>
    ''' Variable del estatus para el manejo de proceso 
    ''' </summary>
    ''' <remarks></remarks>
    Dim EstatusBitacora As String = String.Empty

    ''' <summary>
    ''' Objeto de la info de la bitacora
    ''' </summary>
    ''' <remarks></remarks>
    Dim BitacoraINFO As CLS_BitacoraImportacion_INFO

    ''' <summary>
    ''' ojeto para la generacion de bitacora
    ''' </summary>
    ''' <remarks></remarks>
    Dim BitacoraBAL As CLS_BitacoraImportacion_BAL

    ''' <summary>
    ''' Variable de la utilizar para la clase funcional principal
    ''' </summary>
    ''' <remarks></remarks>
    Dim ImportNominaBAL As CLS_ImportNomiva_BAL

    ''' <summary>
    ''' variable path in 
    ''' </summary>
    ''' <remarks></remarks>
    Dim InputPathIn As String = String.Empty


    ''' <summary>
    ''' variable path Out 
    ''' </summary>
    ''' <remarks></remarks>
    Dim InputPathOut As String = String.Empty

    ''' <summary>
    ''' Variable para manejar el mes actual 
    ''' </summary>
    ''' <remarks></remarks>
    Dim MesActual As Object = False

    ''' <summary>
    ''' Path de los archivos temporales
    ''' </summary>
    ''' <remarks></remarks>
    Dim PathTemp As String = String.Empty

    ''' <summary>
    ''' Contador para el rowcount
    ''' </summary>
    ''' <remarks></remarks>
    Dim CountRows As Integer = 0

    ''' <summary>
    ''' contador de lotes
    ''' </summary>
    ''' <remarks></remarks>
    Dim CountLotes As Integer = 0

    ''' <summary>
    ''' Metodo carga del formulario
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub xINC360010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.CallBack = New CLS_BackgroundCallBack
        ' The handler is attached before any import can start, because InitProcess gives this same
        ' callback object to the worker and all progress comes back through this event.
        AddHandler Me.CallBack.GralCallBack, AddressOf CallBack_GralCallBack
        Me.Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ConSubProceso, HorzAlignment.Default)
        ImportNominaBAL = New CLS_ImportNomiva_BAL()
        BitacoraBAL = New CLS_BitacoraImportacion_BAL()
        ConfigNorberiaBAL = New GarreVel.BusinessLayer.CLS_NorberiaConfig_BAL()
        ' The configuration is read only here; VerifyBitacora reads it again only if this left it
        ' as Nothing.
        ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig()

        Me.FormNameBarStaticItem.Caption = Me.Name
    End Sub

    ''' <summary>
    ''' Manejador de estados del proceso entrante
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            ' The worker names each step in StepCustom; any step not listed below, such as the
            ' DisableControl step fired by VerifyBitacora, falls through with no action.
            Dim State As String = e.Response.StepCustom
            Select Case State
                ' ERROR and ERRORFIN are handled the same way: the splash is closed and the
                ' worker's error text is shown.
                Case "ERROR"
                    Splash.Hide()
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                Case "ERRORFIN"
                    Splash.Hide()
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                Case "TOTALLOTES"
                    ' The batch total is stored so that later SETLOTES captions and the Init
                    ' branch can use it; it stays set for the life of the form.
                    CountLotes = e.Response.IntValue
                Case "SETLOTES"
                    Splash.SetCaption(String.Format("Procesado {0}/{1}", e.Response.IntValue, CountLotes))
                Case "Init"
                    bEnableEvents = False
                    Splash.SetProgressValue(0)
                    ' With no batch total yet, the splash opens with the general and detail text
                    ' from the response; once a total exists it opens without new text and the
                    ' batch count comes from the SETLOTES caption.
                    If CountLotes = 0 Then
                        Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Else
                        Splash.Show()
                    End If

                    ' The row total from Init becomes the denominator for every later Process
                    ' step.
                    CountRows = e.Response.IntValue
                Case "Process"
                    Splash.SetDescription(String.Format("Procesando {0}/{1}", e.Response.IntValue, CountRows))
                    ' Math.Max keeps the divisor at least 1, so a zero row total cannot divide by
                    ' zero. With 200 rows and step 25 this gives 12.5, which Math.Round rounds to
                    ' even, setting the bar to 12.
                    Dim PorAvance As Double = 100 * e.Response.IntValue / Math.Max(1, CountRows)
                    Splash.SetProgressValue(Convert.ToInt32(Math.Round(PorAvance)))
                Case "SEGMENTARXML"
                    ' Segmenting shows the splash without a progress reset and puts the detail
                    ' text in the description.
                    Splash.Show()
                    Splash.SetDescription(String.Format("Procesando {0}", e.Response.MssgDet))
                Case "END"
                    Splash.Hide()
                    MessageBox.Show("Proceso terminado")
            End Select


        Catch ex As Exception
            ' Any failure is rethrown with the method name prefixed to the message.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub


    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        Call InitProcess()
    End Sub

    Private Sub InitProcess()
        Dim importInfo = New ImportacionM()

        importInfo.CallBack = Me.CallBack
        ' A new key is made on every click, so each run passes a distinct key to ImportXML.
        Dim ejecucionKey As String = Guid.NewGuid().ToString()

        ' The folder is read from the editor when the button is clicked and stored in the field
        ' that the thread's lambda reads.
        InputPathIn = ButtonEditIn.Text


        ' ImportXML runs on a new thread through RunMethod, so the form stays responsive and
        ' learns of progress only through callback events.
        CallBack.RunMethod(New Thread(Sub() importInfo.ImportXML(InputPathIn, ejecucionKey)))
    End Sub


    Sub VerifyBitacora()
        Try

            ' Controls are told to disable before any check, even when the run has been cancelled
            ' and is aborted below.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "DisableControl", .BoolValue = True})

            If Not CallBack.CancellationPending Then


                ' The configuration is loaded again only if the load-time read left nothing.
                If ConfigNorberiaInfo Is Nothing Then
                    ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig()
                End If


                BitacoraINFO = New CLS_BitacoraImportacion_INFO()

                Dim BitacoraInfoDt = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaInfo.Origin, ConfigNorberiaInfo.IdProject)

                If BitacoraInfoDt IsNot Nothing AndAlso BitacoraInfoDt.Rows.Count > 0 Then

                    ' The months table is filtered again by origin and project, and only its first
                    ' matching row is used as the previous log entry.
                    Dim BitacoraInfDr = BitacoraInfoDt.Select(String.Format("OrigenDato = '{0}' AND  IdProyecto = {1}", ConfigNorberiaInfo.Origin, ConfigNorberiaInfo.IdProject)).FirstOrDefault()
                    ' With no previous row and an XML origin, a fresh record with Id 0 is built
                    ' from the configuration and the current user.
                    If BitacoraInfDr Is Nothing AndAlso ConfigNorberiaInfo.Origin.Equals("XML") Then
                        'cuando no hay bitacora previa
                        BitacoraINFO.Id = 0
                        BitacoraINFO.UsuarioLogin = gUsuario.Login
                        BitacoraINFO.Origen = ConfigNorberiaInfo.Origin
                        BitacoraINFO.Fecha = Date.Now
                        BitacoraINFO.Proceso = "Automatico"
                    Else
                        'cuando existe bitacora previa
                        BitacoraINFO.Id = IIf(IsDBNull(BitacoraInfDr("NUM_DOC")), 0, BitacoraInfDr("NUM_DOC"))
                        BitacoraINFO.Idproyecto = IIf(IsDBNull(BitacoraInfDr("IdProyecto")), "", BitacoraInfDr("IdProyecto"))
                        BitacoraINFO.Anio = IIf(IsDBNull(BitacoraInfDr("anio")), "", BitacoraInfDr("anio"))
                        BitacoraINFO.Meses = IIf(IsDBNull(BitacoraInfDr("Meses")), "", BitacoraInfDr("Meses"))
                        BitacoraINFO.Estatus = IIf(IsDBNull(BitacoraInfDr("Estatus")), "", BitacoraInfDr("Estatus"))
                        BitacoraINFO.Origen = IIf(IsDBNull(BitacoraInfDr("OrigenDato")), "", BitacoraInfDr("OrigenDato"))
                        BitacoraINFO.DiaImportMesActual = IIf(IsDBNull(BitacoraInfDr("DiasImportacion")), 0, BitacoraInfDr("DiasImportacion"))
                        BitacoraINFO.UsuarioLogin = gUsuario.Login
                        BitacoraINFO.Proceso = "Automatico"
                        BitacoraINFO.Fecha = Now

                        ' ValidateFecha turns True only when both the configured year and the
                        ' logged year differ from the current year. It is a form field and is set
                        ' back to False only in the empty-table branch, so once True it stays True
                        ' for later calls that take other branches.
                        If ConfigNorberiaInfo.ProcessYear <> Now.Year Then
                            If BitacoraINFO.Anio <> Now.Year Then
                                ValidateFecha = True
                            End If
                        End If

                        ' A finished or running previous entry leads to a new period; any other
                        ' status keeps the stored Id and marks the record as processing XML.
                        If BitacoraINFO.Estatus.Equals("OK") OrElse BitacoraINFO.Estatus.Equals("En proceso") Then
                            Dim MesIntBitacora As Integer = 0
                            If Not BitacoraINFO.Origen.Equals("XML") Then
                                ' For non-XML origins, a configured year earlier than the logged
                                ' year resets the period to the configured year and month, with
                                ' month 1 when the month is empty or 0; otherwise the logged month
                                ' moves on by one.
                                If Not ValidateFecha AndAlso ConfigNorberiaInfo.ProcessYear < BitacoraINFO.Anio Then
                                    BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear), ConfigNorberiaInfo.ProcessYear, Now.Year)
                                    BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse ConfigNorberiaInfo.processMonth = 0, 1, ConfigNorberiaInfo.processMonth)
                                    ValidateFecha = True

                                Else
                                    MesIntBitacora = BitacoraINFO.Meses
                                    BitacoraINFO.Meses = Convert.ToInt32(BitacoraINFO.Meses) + 1
                                End If

                                ' Month rollover: logged month 12 becomes 13, then month 1 of the
                                ' logged year plus one.
                                If BitacoraINFO.Meses > 12 Then
                                    BitacoraINFO.Meses = 1
                                    BitacoraINFO.Anio = Convert.ToInt32(BitacoraINFO.Anio) + 1
                                End If

                            End If

                            ' Id 0 makes the record a new entry rather than the previous row.
                            BitacoraINFO.Id = 0

                        Else
                            BitacoraINFO.Estatus = "1._Procesando XML"
                        End If

                    End If
                Else
                    ' An empty or missing months table gets a brand-new record; only non-XML
                    ' origins also get project, year and month, using the current year and month 1
                    ' when the configuration leaves them empty.
                    BitacoraINFO.Id = 0
                    BitacoraINFO.UsuarioLogin = gUsuario.Login
                    BitacoraINFO.Origen = ConfigNorberiaInfo.Origin
                    BitacoraINFO.Fecha = Date.Now
                    BitacoraINFO.Proceso = "Automatico"
                    If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                        BitacoraINFO.Idproyecto = ConfigNorberiaInfo.IdProject
                        BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear), ConfigNorberiaInfo.ProcessYear, Now.Year)
                        BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse ConfigNorberiaInfo.processMonth = 0, 1, ConfigNorberiaInfo.processMonth)
                        ValidateFecha = False
                    End If

                End If


            Else
                ' A pending cancellation aborts the run instead of building a record.
                CallBack.Abort()
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("VerifyBitacora:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            Dim buttoeinFNE As ButtonEdit = CType(sender, ButtonEdit)
            ' The chosen folder is written to the editor that raised the event; cancelling the
            ' dialog leaves its text unchanged.
            Using fbd As New FolderBrowserDialog
                If fbd.ShowDialog = DialogResult.OK Then
                    buttoeinFNE.Text = fbd.SelectedPath
                End If
            End Using
        Catch ex As Exception
            ' Errors here are shown to the user with the method name as a prefix, not rethrown.
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try

    End Sub
End Class
End Namespace
