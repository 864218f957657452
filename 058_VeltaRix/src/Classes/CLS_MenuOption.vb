' Maps a menu option key to an action: PerformOption normalizes the key and then opens a modal
' form, runs a business-layer operation after a Yes/No confirmation, or starts a separate
' executable with the current user's login, password and a key as command-line arguments. The
' CHKAUTO path runs without dialogs: it connects to a named pipe, streams progress and error text
' to the pipe server, and ends the process when done. Several import actions read m_ParameterList,
' whose first element picks a variant and sometimes carries a row count or file name. Any
' exception that reaches PerformOption's handler is shown and then terminates the application.
Imports System.IO
Imports System.IO.Pipes
Imports System.Text
Imports DevExpress.XtraSpreadsheet.Model
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.ModelLayer
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common
Imports VeltaRix.Forms

Namespace Classes

Public Class CLS_MenuOption
    Inherits BaseMenuOptions
    ''' <summary>
    ''' Pipe to the checking server, assigned only in ExecuteCHKAUTO and written by SendMessage, so
    ''' SendMessage needs ExecuteCHKAUTO to have created and connected it first.
    ''' </summary>
    Private ClientStream As NamedPipeClientStream
    ''' <summary>
    ''' Pipe name given to NamedPipeClientStream; with only a name, the client looks for the server
    ''' on the local machine.
    ''' </summary>
    Public Const Server As String = "ConnectionServer"
    Public Sub New(ByVal MenuOptionKeys As String)
        MyBase.New(MenuOptionKeys)
    End Sub
    Public Overrides Sub PerformOption()
        Try

            ' Credentials are read once per call from the global user and forwarded unchanged as
            ' the first two space-separated arguments to every external program started below.
            Dim Login = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
            Dim Password = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password

            ' Trim and ToUpper make the match ignore case and surrounding spaces, e.g. " aab "
            ' selects "AAB"; this same normalized key is what most external programs receive as
            ' their third argument.
            Select Case Me.OptionKeys.Trim.ToUpper
                Case "CHK_NORBERIA" '##IMPLEMENTADO
                    ExecuteVeltaRixCHK()

                    ' CreateFileMenu still runs when the user answers No inside
                    ' ExecuteVeltaRixCHK, but is skipped if the check throws, because the
                    ' exception jumps straight to the handler below.
                    CreateFileMenu()

                Case "CHK" '##IMPLEMENTADO
                    PruebaMenu()
                    CreateFileMenu()


                Case "CHKAUTO" '##IMPLEMENTADO
                    ' ExecuteCHKAUTO never returns normally; it ends the process in its Finally
                    ' block.
                    ExecuteCHKAUTO()
                Case "AAA" '##IMPLEMENTADO
                    Config()

                Case "AAB" '##IMPLEMENTADO
                    ' m_ParameterList is not declared in this class and is passed as is; each
                    ' helper below decides what Nothing or each element means.
                    Import(m_ParameterList)

                Case "AABAV" '##IMPLEMENTADO
                    Import_AV(m_ParameterList)


                Case "AABTEST"
                    Call New xINC120010back().ShowDialog()

                Case "AAC" '##IMPLEMENTADO
                    ClearTables()

                Case "AAD" '##IMPLEMENTADO
                    ActiveCargaInit()


                Case "AAE"
                    ImportCatAcum(m_ParameterList)

                Case "AAE2"
                    ImportCatAcumTXT(m_ParameterList)

                Case "AAE3"
                    ImportCatAcumTXT2(m_ParameterList)

                Case "AAF"
                    Config(1)

                Case "AAG" '##IMPLEMENTADO
                    Confronta()

                Case "AAH" '##IMPLEMENTADO
                    Acumulados()

                Case "AAI" '##IMPLEMENTADO
                    RecibosImportados(m_ParameterList)

                Case "AAJ" '##IMPLEMENTADO
                    ComplementoVisor()

                Case "AAK" '##IMPLEMENTADO
                    CalculaVNomina()


                Case "AAL" '##IMPLEMENTADO
                    ConfrontaVisor()

                Case "AAM" '##IMPLEMENTADO
                    ConsultaAnual()

                Case "AAN" '##IMPLEMENTADO
                    ConsultaMensual()

                Case "AAO" '##IMPLEMENTADO
                    ConsultaXML()

                Case "AAP" '##IMPLEMENTADO
                    ConsultaTotalesCatalogSat()

                Case "AAQ" '##IMPLEMENTADO
                    ConsultaSubsidioEmpleado()

                Case "AAR"
                    MigracionEspirit()

                Case "AAS"
                    Impuestos()

                Case "AAT"
                    ImportaAutomatic()

                Case "AAU"
                    ReporteCatalogoNominaORSat()

                Case "AEA"
                    ConceptosVisor()

                Case "AEB"
                    Duplicados()
                Case "AEC"

                    UpdateFileReglas(m_ParameterList)
                Case "AED"
                    GetOnlyImpuestos()
                Case "AEE"
                    ImportMax()
                Case "ABC"
                    ' Process.Start returns once the program is launched and does not wait for it,
                    ' so the menu stays usable; ABC passes only login and password, with no key.
                    Process.Start("CAPTURAS.exe", $"{Login} {Password}")
                'Inicia REP.MINETRA
                Case "PRO01"
                    'crear proceso
                    Process.Start("REPSUPERVISOR.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "P20"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "P21"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "00"
                    'crear proceso
                    Process.Start("FINIQUITOS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "01"
                    'crear proceso
                    Process.Start("FINIQUITOS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "02"
                    'crear proceso
                    Process.Start("FINIQUITOS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "03"
                    'crear proceso
                    Process.Start("FINIQUITOS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "04"
                    'crear proceso
                    Process.Start("FINIQUITOS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "05"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "05A"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "09"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "9F"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "9Z"
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "9W"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "10"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "13"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")

                Case "16"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "17A"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "20"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "20B"

                    ' 20B, 30R, 60HI, 70IM and 89AC each send a shorter base key instead of their
                    ' own, e.g. 30R starts RESPALDO.exe with "login password 30".
                    Process.Start("RESPALDO.exe", $"{Login} {Password} {"20"}")

                Case "30"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "30R"

                    Process.Start("RESPALDO.exe", $"{Login} {Password} {"30"}")

                Case "40"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "50"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "51"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "52"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "53"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "54"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "55"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "56"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "57"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "58"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "59"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "60"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "60HI"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {"60"}")
                Case "61"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "62"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "63"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "64"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "65"
                    'crear proceso
                    Process.Start("FINIQUITOS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "66"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "67"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "68"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "69"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "70"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "70IM"
                    'crear proceso
                    Process.Start("REPRH.exe", $"{Login} {Password} {"70"}")
                Case "72"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "76"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "78"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "83"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "84"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")

                Case "86B"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "88"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "87"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "89"
                    'crear proceso
                    Process.Start("CAPTURAS.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "89AC"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {"89"}")
                Case "90"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "92"
                    'crear proceso
                    Process.Start("MELRETIX.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "93"
                    'crear proceso
                    Process.Start("MELRETIX.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "97"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "98"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "873"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "874"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "995"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")
                Case "997"
                    'crear proceso
                    Process.Start("REPNOM.exe", $"{Login} {Password} {Me.OptionKeys.Trim.ToUpper}")

                Case "NR16"

                    ' Same launch as the others but built through ProcessStartInfo; the key is
                    ' written literally as NR16, which equals the normalized key in this branch.
                    Process.Start(New ProcessStartInfo() With {
                        .FileName = "REPRH.exe",
                        .Arguments = $"{Login} {Password} NR16"
                    })

                Case "AAV"
                    ' These last three keys open their forms directly rather than through a helper
                    ' method.
                    Call New xINC370010().ShowDialog
                Case "AAW"
                    Call New xINC380011().ShowDialog
                Case "AAX"
                    Call New NC610010().ShowDialog
                Case Else
                    ' Unknown keys only show a notice; nothing else runs.
                    MessageBox.Show("PerformOption: Opción seleccionada no existe.", "", MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
            End Select
            Return
        Catch ex As Exception
            ' Every exception arriving here, including ones rethrown by ExecuteVeltaRixCHK or
            ' raised by list indexing in the import helpers, is shown with the key, and End then
            ' stops the whole application at once.
            MessageBox.Show($"PerformOption: {ex.Message}: {Me.OptionKeys.Trim.ToUpper}")
            End
        End Try
    End Sub


    ''' <summary>
    ''' Declared without a return type and never assigns a result, so callers get Nothing; CHK calls
    ''' it only for the side effect of MenuNorberia before the parameter file is written.
    ''' </summary>
    Public Function PruebaMenu()
        Dim CLS_VeltaRix_BAL = New GarreVel.BusinessLayer.CLS_CHKVeltaRixBAL
        CLS_VeltaRix_BAL.MenuNorberia()

    End Function


    ''' <summary>
    ''' The pipe is connected before the progress handler is attached, so every ProgressPercent
    ''' event has an open stream to write to. Exit(0) in Finally ends the process with code 0 on
    ''' success and failure alike, so a failure shows only through the [ERROR] message.
    ''' </summary>
    Private Sub ExecuteCHKAUTO()
        Dim CHK_VeltaRixBAL As GarreVel.BusinessLayer.CLS_CHKVeltaRixBAL
        Try
            ClientStream = New NamedPipeClientStream(Server)
            CHK_VeltaRixBAL = New GarreVel.BusinessLayer.CLS_CHKVeltaRixBAL
            ' Connect without a timeout waits until the server named by Server accepts the
            ' connection.
            ClientStream.Connect()
            CHK_VeltaRixBAL.ApplicationPath = Application.StartupPath
            ' Attached before ExecuteAssemblyBookStructure starts, so progress from the whole run
            ' is forwarded.
            AddHandler CHK_VeltaRixBAL.ProgressPercent, AddressOf ProgressPercent
            CHK_VeltaRixBAL.ExecuteAssemblyBookStructure()

        Catch ex As Exception
            SendMessage($"[ERROR]:{ex.Message}")
        Finally
            System.Environment.Exit(0)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for CHK_VeltaRixBAL.ProgressPercent; e.g. percent 45 is sent as the text
    ''' "[PROGRESS]45".
    ''' </summary>
    Private Sub ProgressPercent(ByVal percent As Short)
        SendMessage("[PROGRESS]" & percent.ToString)
    End Sub
    Private Sub SendMessage(ByVal Message As String)
        ' ASCII encoding turns characters outside 0–127 into '?', so accented text in exception
        ' messages arrives with question marks; no separator or length prefix is added, so
        ' consecutive messages reach the stream back to back.
        Dim _message = ASCIIEncoding.ASCII.GetBytes(Message)
        ClientStream.Write(_message, 0, _message.Length)
    End Sub

    ''' <summary>
    ''' Type is copied into TypeCHK, and PerformOption uses the default 0; ReturnValue stays
    ''' Nothing, which converts to False on return.
    ''' </summary>
    Private Function ExecuteVeltaRixCHK(Optional Type As Integer = 0) As Boolean
        Dim ReturnValue = Nothing
        Dim xFrmProgress As xFrmProgress = Nothing

        Try

            ' Answering No skips the check entirely and returns without error.
            If MessageBox.Show("Con este proceso verificará la estructura de las tablas que usa el Módulo de VeltaRix. El proceso puede tardar un par de minutos. ¿Confirma que desea ejecutar el proceso de verificación de tablas?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim CHK_VeltaRixBAL = New GarreVel.BusinessLayer.CLS_CHKVeltaRixBAL
                CHK_VeltaRixBAL.TypeCHK = Type
                ' The progress form is bound to the business object's ProgressTable and shown
                ' modeless before the check starts, so it can display progress during the call.
                xFrmProgress = New xFrmProgress(CHK_VeltaRixBAL.ProgressTable)
                xFrmProgress.Show()

                ' The completion message appears only when the result is greater than 0; zero or
                ' negative results end silently.
                If CHK_VeltaRixBAL.ExecuteAssemblyBookStructure > 0 Then
                    MessageBox.Show("Proceso terminado.", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch ex As Exception
            ' Only the message is kept; the original exception type and stack trace are replaced
            ' before PerformOption's handler shows it.
            Throw New Exception(ex.Message)

        Finally
            ' Disposing in Finally closes the progress form whether the check succeeded, returned
            ' 0 or threw.
            If Not xFrmProgress Is Nothing Then
                xFrmProgress.Dispose()
            End If
        End Try

        Return ReturnValue
    End Function


    ''' <summary>
    ''' 0 (the default, used by key AAA) opens xINC100010; any other value, such as 1 from key AAF,
    ''' opens xINC100011.
    ''' </summary>
    Private Sub Config(Optional Type As Integer = 0)
        If Type = 0 Then
            Call New xINC100010().ShowDialog()
        Else
            Call New xINC100011().ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Dispatch on the list: Nothing opens xINC120010 with 1500 rows per page; first element "1"
    ''' opens xINC300010 with element 1 as rows per page and, after it closes, xINC120010 with its
    ''' own default; "2" opens xINC120010 with element 1 as rows per page, e.g. {"2","500"} gives
    ''' 500. Any other first value opens nothing.
    ''' </summary>
    Private Sub Import(m_ParameterList As List(Of String))

        Try
            If m_ParameterList Is Nothing Then
                Call New xINC120010 With {.RowsPerPage = 1500}.ShowDialog()
            End If

            If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = "1" Then
                Call New xINC300010() With {.RowsPerPage = Integer.Parse(m_ParameterList(1))}.ShowDialog()
                Call New xINC120010().ShowDialog()
            End If

            If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = "2" Then
                Call New xINC120010() With {.RowsPerPage = Integer.Parse(m_ParameterList(1))}.ShowDialog()

            End If
        Catch ex As Exception
            ' An empty list, a missing second element or a non-numeric row count rejected by
            ' Integer.Parse lands here as a warning, so Import never reaches PerformOption's
            ' handler.
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub
    ''' <summary>
    ''' Only null-ness matters: any list, even an empty one, opens xINC300011, and no list opens
    ''' xINC120010.
    ''' </summary>
    Private Sub Import_AV(m_ParameterList As List(Of String))

        If Not m_ParameterList Is Nothing Then
            Call New xINC300011().ShowDialog()
        Else
            Call New xINC120010().ShowDialog()
        End If
    End Sub

    Private Sub ImportCatAcum(m_ParameterList As List(Of String))
        Dim frm = New xINC140010
        ' The String element is compared with the number 0, so VB converts it numerically: "0" or
        ' "00" clears ByRFC, other numbers keep the form's default, and non-numeric text throws
        ' InvalidCastException, which PerformOption's handler turns into an application exit; an
        ' empty list also throws here.
        If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
            frm.ByRFC = False
        End If

        frm.ShowDialog()

    End Sub

    Private Sub ImportCatAcumTXT(m_ParameterList As List(Of String))
        Dim frm = New xINC140011
        ' Same parameter rule as ImportCatAcum, applied to xINC140011.
        If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
            frm.ByRFC = False
        End If

        frm.ShowDialog()

    End Sub

    Private Sub ImportCatAcumTXT2(m_ParameterList As List(Of String))
        Dim frm = New xINC140012
        ' Same parameter rule as ImportCatAcum, applied to xINC140012.
        If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
            frm.ByRFC = False
        End If

        frm.ShowDialog()

    End Sub


    ''' <summary>
    ''' LimpiaTablas runs only after Yes; the success message appears whenever LimpiaTablas returns
    ''' without throwing.
    ''' </summary>
    Private Sub ClearTables()
        If MessageBox.Show("Este proceso eliminara todo la información de VeltaRix. ¿Desea continuar?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            Dim CLS_ImportNomiva_BAL = New GarreVel.BusinessLayer.CLS_ImportNomiva_BAL()
            CLS_ImportNomiva_BAL.LimpiaTablas()

            MessageBox.Show("Se Borro registro Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Same confirm-then-act pattern, calling CLS_BitacoraImportacion_BAL.ActiveCargaInit;
    ''' answering No leaves everything unchanged.
    ''' </summary>
    Private Sub ActiveCargaInit()
        If MessageBox.Show("Este proceso activa cargar inicial, si tu tienes informacion anterior puede correr el riesgo de perderlo. ¿Desea continuar?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            Dim BitacoraImportacion_BAL = New GarreVel.BusinessLayer.CLS_BitacoraImportacion_BAL()
            BitacoraImportacion_BAL.ActiveCargaInit()

            MessageBox.Show("Carga Inicial Activa", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    Private Sub Confronta()

        Call New xINC150010().ShowDialog()

    End Sub

    Private Sub Acumulados()

        Call New xINC160010().ShowDialog()

    End Sub


    ''' <summary>
    ''' Writes the embedded ParametrosVeltaRix resource to ParametrosVeltaRix.xml in the current
    ''' working directory, which need not be the executable's folder, replacing any existing file.
    ''' </summary>
    Private Sub CreateFileMenu()

        Dim txtContents As String = My.Resources.ParametrosVeltaRix
        ' Removes whitespace-only runs between a closing and an opening angle bracket, e.g.
        ' "</a>\n  <b>" becomes "</a><b>"; text containing other characters between tags is left
        ' as is.
        txtContents = System.Text.RegularExpressions.Regex.Replace(txtContents, ">\s+<", "><")
        ' A StreamWriter built from a path overwrites the file and writes UTF-8.
        Dim writetext = New StreamWriter(Path.Combine(Environment.CurrentDirectory, String.Format("ParametrosVeltaRix.xml")))
        writetext.Write(txtContents)
        writetext.Close()

    End Sub

    Private Sub RecibosImportados(m_ParameterList As List(Of String))
        Dim frm = New xINC170010
        ' Origen is assigned only when the first element compares numerically equal to 0, so it
        ' only ever receives zero-valued text and otherwise keeps the form's default; non-numeric
        ' text throws as in ImportCatAcum.
        If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
            frm.Origen = m_ParameterList(0)
        End If
        frm.ShowDialog()



    End Sub

    Private Sub ComplementoVisor()

        Call New xINC180010().ShowDialog()

    End Sub
    Private Sub CalculaVNomina()
        Call New xINC190010().ShowDialog()
    End Sub

    Private Sub ConfrontaVisor()

        Call New xINC200010().ShowDialog()

    End Sub
    Private Sub ConsultaAnual()

        Call New xINC210010().ShowDialog()

    End Sub

    Private Sub ConsultaMensual()

        Call New xINC220010().ShowDialog()

    End Sub

    Private Sub ConsultaXML()

        Call New xINC230010().ShowDialog()

    End Sub

    Private Sub ConsultaTotalesCatalogSat()

        Call New xINC250010().ShowDialog()

    End Sub


    Private Sub MigracionEspirit()

        Call New xINC260010().ShowDialog()

    End Sub
    Private Sub ConsultaSubsidioEmpleado()

        Call New xINC270010().ShowDialog()

    End Sub


    Private Sub Impuestos()

        Call New xINC290010().ShowDialog()

    End Sub

    Private Sub ImportaAutomatic()

        ' Unlike the other actions this uses Application.Run, which starts a message loop with the
        ' form as main form and returns when the form closes; it throws InvalidOperationException
        ' if a loop is already running on this thread.
        Application.Run(New xINC300010())

    End Sub


    Private Sub ReporteCatalogoNominaORSat()

        Call New xINC310010().ShowDialog()

    End Sub
    Private Sub ConceptosVisor()

        Call New xINC320010().ShowDialog()

    End Sub

    Private Sub Duplicados()

        Call New xINC340010().ShowDialog()


    End Sub

    Private Sub GetOnlyImpuestos()

        Call New xINC350010().ShowDialog()

    End Sub
    Private Sub ImportMax()
        Call New xINC360010().ShowDialog()
    End Sub
    Private Sub UpdateFileReglas(m_ParameterList As List(Of String))
        ' Nothing or an empty first element skips the update silently; an empty list throws on
        ' index 0 and reaches PerformOption's handler.
        If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0).Length > 0 Then

            ' The first element is taken as the file name passed to UpDateCatConceptVisorSAt; the
            ' confirmation appears only if that call returns without throwing.
            Dim fileName = m_ParameterList(0)
            Dim CLS_ReglasConcepVisor_BAL = New GarreVel.BusinessLayer.ReglasConceptosVisor_BAL
            CLS_ReglasConcepVisor_BAL.UpDateCatConceptVisorSAt(fileName)
            MessageBox.Show("Importación actualizada", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Class
End Namespace
