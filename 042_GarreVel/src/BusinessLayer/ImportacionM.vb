' Runs an import of period data in the background and keeps an import-log record (BitacoraINFO)
' for each run. VerifyBitacora reads the latest log row for the configured origin and project and
' decides which year and month to import next. InitImport saves that record, then either fetches
' receipts or imports XML. It then validates, runs a stored procedure and saves the final status.
' ImportXML first moves the XML files into numbered batch folders and then calls InitImport once
' per folder. All methods report through CallBack, which callers must assign first, and
' CanceThread reads the state InitImport leaves in IdBitacora, EstatusBitacora and BitacoraINFO.
Imports GarreVel.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.IO
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
Public Class ImportacionM
    Private ImportNomina As BusinessLayer.CLS_ImportNomiva_BAL
    ''' <summary>
    ''' Nothing in this class assigns CallBack, so the caller must set it before calling any method
    ''' here; every method dereferences it.
    ''' </summary>
    Public CallBack As CLS_BackgroundCallBack
    Private ConfigNorberiaInfo As CLS_NorberiaConfig_INFO

    Private ConfigNorberiaBAL As CLS_NorberiaConfig_BAL
    Private BitacoraINFO As CLS_BitacoraImportacion_INFO
    Private BitacoraBAL As BusinessLayer.CLS_BitacoraImportacion_BAL
    ''' <summary>
    ''' A value of -1 means no log row has been saved in the current InitImport run; a successful
    ''' Save replaces it with the returned Id, and CanceThread writes it back as the record Id.
    ''' </summary>
    Private IdBitacora As Integer = -1
    ''' <summary>
    ''' Declared without a type, it holds a Boolean that marks the period as already moved away from
    ''' the logged one; it is reset only when no log rows exist.
    ''' </summary>
    Private ValidateFecha = False
    ''' <summary>
    ''' Holds the final status of the last completed run; CanceThread records a cancellation
    ''' whenever it is not "OK".
    ''' </summary>
    Private EstatusBitacora As String = String.Empty
    Private MesActual = False
    Private ImportNominaBAL As BusinessLayer.CLS_ImportNomiva_BAL
    ''' <summary>
    ''' The configuration is loaded once here; VerifyBitacora loads it again only if this call
    ''' returned Nothing.
    ''' </summary>
    Public Sub New()
        ImportNomina = New BusinessLayer.CLS_ImportNomiva_BAL
        ConfigNorberiaBAL = New CLS_NorberiaConfig_BAL
        ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig()
        BitacoraBAL = New CLS_BitacoraImportacion_BAL
        ImportNominaBAL = New CLS_ImportNomiva_BAL
    End Sub

    Private Sub VerifyBitacora()
        Try
            ' Tells the listener to disable its controls; CanceThread sends the same step with
            ' False to enable them again.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = True})
            If CallBack.CancellationPending = False Then
                If IsNothing(ConfigNorberiaInfo) Then
                    ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig()
                End If
                BitacoraINFO = New CLS_BitacoraImportacion_INFO

                Dim TableResult As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigNorberiaInfo.Origin, ConfigNorberiaInfo.IdProject)
                Dim RowResult As DataRow
                If TableResult IsNot Nothing AndAlso TableResult.Rows.Count > 0 Then
                    ' Picks the first log row for the configured origin and project; the origin
                    ' value is placed inside quotes in the filter text.
                    RowResult = TableResult.Select(String.Format("OrigenDato = '{0}' AND  IdProyecto = {1}", ConfigNorberiaInfo.Origin, ConfigNorberiaInfo.IdProject)).FirstOrDefault()
                    ' An XML origin with no matching row starts a fresh record with Id 0 and
                    ' leaves the year and month unset.
                    If RowResult Is Nothing AndAlso ConfigNorberiaInfo.Origin.Equals("XML") Then
                        BitacoraINFO.Id = 0
                        BitacoraINFO.UsuarioLogin = [GLOBAL].gUsuario.Login
                        BitacoraINFO.Origen = ConfigNorberiaInfo.Origin
                        BitacoraINFO.Fecha = DateTime.Now
                        BitacoraINFO.Proceso = "Automatico"

                    Else

                        ' Copies the last logged row, replacing DBNull with 0 or an empty string;
                        ' keeping NUM_DOC as the Id means a later Save targets that same row
                        ' unless the Id is reset to 0.
                        BitacoraINFO.Id = IIf(IsDBNull(RowResult("NUM_DOC")), 0, RowResult("NUM_DOC"))
                        BitacoraINFO.Idproyecto = IIf(IsDBNull(RowResult("IdProyecto")), "", RowResult("IdProyecto"))
                        BitacoraINFO.Anio = IIf(IsDBNull(RowResult("anio")), "", RowResult("anio"))
                        BitacoraINFO.Meses = IIf(IsDBNull(RowResult("Meses")), "", RowResult("Meses"))
                        BitacoraINFO.Estatus = IIf(IsDBNull(RowResult("Estatus")), "", RowResult("Estatus"))
                        BitacoraINFO.Origen = IIf(IsDBNull(RowResult("OrigenDato")), "", RowResult("OrigenDato"))
                        BitacoraINFO.DiaImportMesActual = IIf(IsDBNull(RowResult("DiasImportacion")), 0, RowResult("DiasImportacion"))
                        BitacoraINFO.UsuarioLogin = [GLOBAL].gUsuario.Login
                        BitacoraINFO.Proceso = "Automatico"
                        BitacoraINFO.Fecha = Now


                        ' The flag is raised only when neither the configured year nor the logged
                        ' year is the current year.
                        If ConfigNorberiaInfo.ProcessYear <> Now.Year AndAlso BitacoraINFO.Anio <> Now.Year Then
                            ValidateFecha = True
                        End If


                        ' A finished run ("OK"), or an XML run left "En proceso", moves on to a
                        ' new record; any other status keeps the old Id so the same row and period
                        ' are processed again.
                        If BitacoraINFO.Estatus.Equals("OK") OrElse (BitacoraINFO.Estatus.Equals("En proceso") AndAlso BitacoraINFO.Origen.Equals("XML")) Then
                            Dim MES As Integer = 0
                            If Not BitacoraINFO.Origen.Equals("XML") Then
                                ' If the configured year is earlier than the logged one, the run
                                ' restarts at the configured year and month, with an empty or zero
                                ' month becoming 1; otherwise the logged month advances by one.
                                If (Not ValidateFecha) AndAlso ConfigNorberiaInfo.ProcessYear < BitacoraINFO.Anio Then
                                    BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear), ConfigNorberiaInfo.ProcessYear, Now.Year)
                                    BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse ConfigNorberiaInfo.processMonth = 0, 1, ConfigNorberiaInfo.processMonth)
                                    ValidateFecha = True
                                Else
                                    MES = BitacoraINFO.Meses
                                    BitacoraINFO.Meses = Convert.ToInt32(BitacoraINFO.Meses) + 1
                                End If

                                ' This rolls the month over into the next year: Meses 12 with Anio
                                ' Y becomes 13 and then 1 with Anio Y + 1.
                                If BitacoraINFO.Meses > 12 Then
                                    BitacoraINFO.Meses = 1
                                    BitacoraINFO.Anio = Convert.ToInt32(BitacoraINFO.Anio) + 1
                                End If
                            End If

                            ' Id 0 makes the later Save create a new log row for the advanced
                            ' period.
                            BitacoraINFO.Id = 0
                        Else
                            BitacoraINFO.Estatus = "1._Procesando XML"
                        End If


                    End If

                Else
                    ' With no log rows at all, a new record is built, and for a non-XML origin its
                    ' period comes from the configuration, falling back to the current year and
                    ' month 1.
                    BitacoraINFO.Id = 0
                    BitacoraINFO.UsuarioLogin = [GLOBAL].gUsuario.Login
                    BitacoraINFO.Origen = ConfigNorberiaInfo.Origin

                    BitacoraINFO.Fecha = DateTime.Now
                    BitacoraINFO.Proceso = "Automatico"
                    If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                        BitacoraINFO.Idproyecto = ConfigNorberiaInfo.IdProject
                        BitacoraINFO.Anio = If(Not String.IsNullOrEmpty(ConfigNorberiaInfo.ProcessYear), ConfigNorberiaInfo.ProcessYear, Now.Year)
                        BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigNorberiaInfo.processMonth) OrElse ConfigNorberiaInfo.processMonth = 0, 1, ConfigNorberiaInfo.processMonth)
                        ValidateFecha = False
                    End If

                End If

            Else
                CallBack.Abort()
            End If
        Catch ex As Exception
            ' The message gets the method name as a prefix and goes to InitImport's Catch, which
            ' reports it as an ERROR event.
            Throw New Exception($"VerifyBitacora:{ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' This acts only while a worker thread exists. It re-enables the controls and cancels the
    ''' task, then saves BitacoraINFO under IdBitacora with a cancelled status unless the last run
    ''' ended "OK".
    ''' </summary>
    Public Sub CanceThread()
        If CallBack.ThreadToRun IsNot Nothing Then
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "DisableControl", .BoolValue = False})
            CallBack.CancelTask()

            If (IdBitacora = -1 AndAlso String.IsNullOrEmpty(EstatusBitacora)) OrElse Not EstatusBitacora.Equals("OK") Then
                BitacoraINFO.Id = IdBitacora
                BitacoraINFO.Estatus = "Proceso cancelado por el usuario"
                BitacoraBAL.Save(BitacoraINFO)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The steps run in order: VerifyBitacora, saving the log, fetching or importing data,
    ''' unique-receipt validation, the final stored procedure, saving the status and truncation. A
    ''' cancellation check comes between the stages.
    ''' </summary>
    Public Sub InitImport(ByVal DirectoryPath As String, ByVal KeyDirectory As String)
        Try
            VerifyBitacora()

            If CallBack.CancellationPending = False Then

                ' This local instance hides the field of the same name and shares CallBack, so its
                ' progress goes to the same listener.
                Dim ImportNomina As New BusinessLayer.CLS_ImportNomiva_BAL
                ImportNomina.CallBack = CallBack
                ' Clearing these before any save means a cancellation during this run is always
                ' recorded on the log row.
                EstatusBitacora = String.Empty
                IdBitacora = -1

                ' When the period being imported is the current month, today's day is stored so
                ' the final status can tell a partial month from a complete one.
                If Not ConfigNorberiaInfo.Origin.Equals("XML") AndAlso Not MesActual AndAlso Now.Year <= BitacoraINFO.Anio AndAlso Now.Month = BitacoraINFO.Meses Then
                    BitacoraINFO.DiaImportMesActual = Now.Day
                Else
                    If BitacoraINFO.Anio = DateTime.Now.Year AndAlso BitacoraINFO.Meses = Now.Month Then
                        BitacoraINFO.DiaImportMesActual = Now.Day
                    End If
                    MesActual = False
                End If


                ' An XML source folder with no subfolders and no files cancels the run and records
                ' it as cancelled.
                If ConfigNorberiaInfo.Origin.Equals("XML") AndAlso Directory.GetDirectories(DirectoryPath).Count = 0 AndAlso Directory.GetFiles(DirectoryPath).Length = 0 Then
                    CanceThread()
                    Exit Sub
                End If

                ' If GetBitacoraCI returns True the import type is "CO"; otherwise it is "CI" and
                ' the XML tables are cleared first.
                If BitacoraBAL.GetBitacoraCI() = True Then
                    BitacoraINFO.TipoImportacion = "CO"
                Else
                    BitacoraINFO.TipoImportacion = "CI"
                    ImportNomina.LimpiarTablasXML()
                End If

                ' For a non-XML origin the receipts for the chosen year and month are fetched; XML
                ' runs instead import the files in DirectoryPath.
                If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                    ' The returned Id is kept so that a cancellation or the final Save updates
                    ' this row.
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    Dim dtbitacora As DataTable = BitacoraBAL.GetBitacoraALL()
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA", .TableValue = dtbitacora})
                    Dim repository_gmaestra As New CLS_gMaestra_BAL
                    repository_gmaestra.CallBack = CallBack
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    repository_gmaestra.InitGetReceipt(BitacoraINFO.Anio, BitacoraINFO.Meses, False)

                Else


                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id

                    Dim dtbitacora As DataTable = BitacoraBAL.GetBitacoraALL()
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADBITACORA", .TableValue = dtbitacora})

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    ImportNomina.ImportXMl(DirectoryPath, KeyDirectory)

                End If



            Else
                CallBack.Abort()
            End If


            If CallBack.CancellationPending = False Then

                If Not BitacoraINFO.TipoImportacion = "CI" Then

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Validando Recibos Unico."})

                End If

                ' The validation runs for both import types; only its progress message depends on
                ' the type.
                ImportNominaBAL.ValidaReciboUNICO()
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Finalizacion validación"})

            Else
                CallBack.Abort()
            End If
            If CallBack.CancellationPending = False Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = "Realizando la importación"})


                Dim RESULT As String
                ' The procedure's timeout argument is 9999, and only the "Res" column of its first
                ' row is read, where "1" means success.
                RESULT = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTNOMINAMAX", Nothing, [GLOBAL].CONFIG.SystemConnectionString, 9999).Rows(0).Item("Res")
                If RESULT.Equals("1") Then
                    ' DateSerial with day 0 of the next month gives the last day of the current
                    ' one, and month 13 rolls into January. In a 30-day month, an import on day 12
                    ' is marked "En proceso" and one on day 30 is marked "OK".
                    If (BitacoraINFO.Anio = DateTime.Now.Year AndAlso BitacoraINFO.Meses = DateTime.Now.Month) AndAlso BitacoraINFO.DiaImportMesActual <> DateSerial(DateTime.Now.Year, DateTime.Now.Month + 1, 0).Day Then
                        BitacoraINFO.Estatus = "En proceso"
                    Else
                        BitacoraINFO.Estatus = "OK"
                    End If
                Else
                    BitacoraINFO.Estatus = "ERROR"
                End If
                ' This is stored before saving so that a later CanceThread does not overwrite a
                ' finished "OK" record.
                EstatusBitacora = BitacoraINFO.Estatus
                BitacoraBAL.Save(BitacoraINFO)
                ImportNominaBAL.TruncateBooks()
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .MssgGral = BitacoraINFO.Estatus})

            Else
                CallBack.Abort()
            End If

        Catch ex As Exception
            ' A failure caused by cancellation is shown as a generic finishing message instead of
            ' the exception text.
            If CallBack.CancellationPending = True Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = "Proceso Finalizando"})
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Each batch folder goes through the whole InitImport pipeline, including its own
    ''' VerifyBitacora and log save. "END" is fired even when no batch folder exists.
    ''' </summary>
    Public Sub ImportXML(ByVal InputPath As String, ByVal keyDirectorio As String)

        Try


            Segmentar(InputPath, keyDirectorio)

            If Directory.Exists(Path.Combine(ConfigNorberiaInfo.OutputPath, keyDirectorio)) Then
                Dim arr4 As String() = Directory.GetDirectories(Path.Combine(ConfigNorberiaInfo.OutputPath, keyDirectorio))
                ' Listeners receive the batch total first and then a 1-based batch number before
                ' each InitImport call.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "TOTALLOTES", .IntValue = arr4.Length})
                Dim num As Integer = 1

                For Each carpeta As String In arr4

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SETLOTES", .IntValue = num})
                    InitImport(carpeta, keyDirectorio)
                    num += 1
                Next
            End If

            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "END", .MssgDet = "Proceso Finalizando"})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERRORFIN", .MssgError = ex.Message})

        End Try

    End Sub


    ''' <summary>
    ''' Files are moved, not copied, so the input tree loses its XML files. Subfolders are
    ''' flattened, so two files with the same name in one batch make File.Move throw.
    ''' </summary>
    Sub Segmentar(ByVal InputPath As String, ByVal keyDirectorio As String)
        Try


            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SEGMENTARXML", .MssgGral = "Preparando recibos Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            Dim fileInfos = New DirectoryInfo(InputPath).GetFiles("*.xml", SearchOption.AllDirectories).ToArray()
            Dim num As Integer = 1

            Dim Directorio As String = Path.Combine(ConfigNorberiaInfo.OutputPath, keyDirectorio)
            ' With no XML files no folder is created, and ImportXML only finds batch folders if
            ' some already exist.
            If fileInfos.Length > 0 Then
                Directory.CreateDirectory(Directorio)
                ' Path.Combine receives the Integer as text, so batches are named "1", "2" and so
                ' on.
                Directory.CreateDirectory(Path.Combine(Directorio, 1))
                Directorio = Path.Combine(Directorio, num)

            End If
            For i = 0 To fileInfos.Count - 1
                File.Move(fileInfos(i).FullName, Path.Combine(Directorio, fileInfos(i).Name))
                ' A new batch folder is opened after every 2000th file that is not the last one:
                ' at i = 1999, (i + 1) Mod 2000 = 0, so file 2001 goes to folder 2. 4500 files give
                ' folders 1, 2 and 3 with 2000, 2000 and 500 files; exactly 4000 files give only
                ' folders 1 and 2.
                If i > 0 AndAlso (i + 1) Mod 2000 = 0 AndAlso i < fileInfos.Count - 1 Then
                    num += 1
                    Directory.CreateDirectory(Path.Combine(Path.Combine(ConfigNorberiaInfo.OutputPath, keyDirectorio), num))
                    Directorio = Path.Combine(Path.Combine(ConfigNorberiaInfo.OutputPath, keyDirectorio), num)

                End If
            Next i

            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LoadXMLBASEHIDE"})

        Catch ex As Exception
            ' In automatic mode the error is rethrown, so ImportXML reports ERRORFIN and stops.
            ' Otherwise an ERROR event is fired and ImportXML goes on to process any batch folders
            ' that exist.
            If ConfigNorberiaInfo.ProcessAutomatic Then
                Throw New Exception($"ImportXMl:{ex.Message}")
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            End If

        End Try


    End Sub

End Class
End Namespace
