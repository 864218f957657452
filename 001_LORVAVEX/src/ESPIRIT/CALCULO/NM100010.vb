' Acts as an entry form that reads database settings from an XML file, tests both configured SQL
' Server connections, signs the user in and then opens the NC510011 dialog. Load first calls
' getConfig_. It then either shows the interactive login through Funciones.login_ or checks the
' credentials passed to the second constructor, and it refuses any user whose Nivel is not 1. The
' signed-in user is kept in the shared gUSUARIO, which the status bar, the tool forms and the
' error log all read. When no credentials were passed, closing runs the login again, so the form
' can stay open for the next user.
Imports LORVAVEX.PROCNASA
Imports System.IO
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.Forms

Namespace ESPIRIT.CALCULO
Public Class NM100010
    ''' <summary>
    ''' Credentials from the second constructor. The parameterless constructor leaves them empty,
    ''' which makes Load and Closing use the interactive login instead.
    ''' </summary>
    Private cUSR As String = ""
    Private cPASS As String = ""
    ''' <summary>
    ''' Dialog opened at the end of a successful Load; it is shown modally, so Load does not finish
    ''' until it is closed.
    ''' </summary>
    Private Calc As NC510011

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Used when the caller already has a login and password, so Load checks them with
    ''' CLS_USUARIO.ExistUsuario_ instead of prompting.
    ''' </summary>
    Public Sub New(ByVal cUSUARIO As String, ByVal cPASSWORD As String)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        cUSR = cUSUARIO
        cPASS = cPASSWORD

    End Sub

    Private Sub NM100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' getConfig_ can dispose the form after a failed connection test and still return
            ' True, so IsDisposed is checked as well before going on.
            If Not getConfig_() OrElse Me.IsDisposed Then
                Me.Dispose()
                Return
            End If
            ' Both values blank selects the interactive login; if only one of them is filled, the
            ' stored-credential branch runs and ExistUsuario_ decides.
            If cUSR.Trim() = "" And cPASS.Trim = "" Then
                If Not Funciones.login_(gUSUARIO) Then
                    Me.Dispose()
                    Return
                Else
                    ' Only users whose Nivel equals 1 may use the module; any other level disposes
                    ' the form.
                    If CType(gUSUARIO, CLS_USUARIO).Nivel <> 1 Then
                        MessageBox.Show("No tiene privilegios para utilizar este módulo. Consulte con su administrador de Sistemas", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Dispose()
                        Return
                    End If
                End If
            Else
                If CLS_USUARIO.ExistUsuario_(cUSR, cPASS) Then
                    ' gUSUARIO is shared, so it is replaced only after the credentials are
                    ' confirmed to exist.
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(cUSR)
                    If CType(gUSUARIO, CLS_USUARIO).Nivel <> 1 Then
                        MessageBox.Show("No tiene privilegios para utilizar este módulo. Consulte con su administrador de Sistemas", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Dispose()
                        Return
                    End If
                Else
                    MessageBox.Show("Usuario no registrado")
                    Me.Dispose()
                    Return
                End If
            End If
            configuraBarraEstado_()
            Calc = New NC510011()
            Calc.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("NM100010_Load: " & ex.Message)
            ' The error is logged against whatever gUSUARIO holds at that moment.
            Funciones.push_error_(gUSUARIO, ex)
            Me.Dispose()
        End Try
    End Sub

    Private Sub NM100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = Keys.Space) Then
            ' Space sends Alt+I, the same keystroke as the first tbAcceso button, so both trigger
            ' whichever control owns that access key.
            SendKeys.Send("%{I}")
        End If
    End Sub

    Private Sub NM100010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' With no stored credentials, closing prompts for a new login. A successful login with
        ' Nivel 1 cancels the close and refreshes the status bar, so the form stays open for that
        ' user. A failed or cancelled login lets the form close.
        If cUSR.Trim() = "" And cPASS.Trim = "" Then
            If Funciones.login_(gUSUARIO) Then
                If CType(gUSUARIO, CLS_USUARIO).Nivel <> 1 Then
                    MessageBox.Show("No tiene privilegios para utilizar este módulo. Consulte con su administrador de Sistemas", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Dispose()
                    Return
                End If
                configuraBarraEstado_()
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads TABGRL01.xml from the folder that Funciones.mod_path_ derives from the startup path.
    ''' Row 0 describes the system database and row 1 the password database, each through SERVER01,
    ''' LOGBD01, PASBD01 and DB01. PASBD01 passes through Funciones.Decodifica_ before it goes into
    ''' the connection string. Both strings are copied to gCONFIG and [GLOBAL].CONFIG, then each
    ''' connection is opened and closed once as a reachability test. When the file is absent nothing
    ''' is set and the function ends without returning True.
    ''' </summary>
    Private Function getConfig_() As Boolean
        Dim cCONN As SqlConnection
        Dim cFILE As String = Funciones.mod_path_(Application.StartupPath)
        Dim ds As New DataSet("ds")
        Dim dr As DataRow
        Dim inFILE_XML As FileInfo
        'Nivel 01
        inFILE_XML = New FileInfo(cFILE & "TABGRL01.xml")
        Try
            If inFILE_XML.Exists() Then
                ds.ReadXml(cFILE & "TABGRL01.xml")
                '-----------------------------------------------------------------------------------------
                dr = ds.Tables("TABGRL01").Rows(0) 'BASE DE DATOS DEL SISTEMA Y PASSWORD
                gCONFIG.CONN_STRING_SIST = "server=" + dr("SERVER01") + ";uid=" + dr("LOGBD01") + ";pwd=" + Funciones.Decodifica_(CType(dr("PASBD01"), String)) + ";database=" + dr("DB01")
                dr = ds.Tables("TABGRL01").Rows(1) 'BASE DE DATOS DE PASSWORDS
                gCONFIG.CONN_STRING_PASS = "server=" & dr("SERVER01") & ";uid=" & dr("LOGBD01") & ";pwd=" & Funciones.Decodifica_(CType(dr("PASBD01"), String)) & ";database=" & dr("DB01")
                [GLOBAL].CONFIG.CONN_STRING_SIST = gCONFIG.CONN_STRING_SIST
                [GLOBAL].CONFIG.CONN_STRING_PASS = gCONFIG.CONN_STRING_PASS
                '-----------------------------------------------------------------------------------------
                Try
                    ' A failed open disposes the form, but execution continues to the next test
                    ' and to Return True; Load relies on IsDisposed to stop.
                    cCONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    cCONN.Open()
                    cCONN.Close()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la base de datos del sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Dispose()
                End Try
                '-----------------------------------------------------------------------------------------
                Try
                    cCONN = New SqlConnection(gCONFIG.CONN_STRING_PASS)
                    cCONN.Open()
                    cCONN.Close()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la base de datos de passwords. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Dispose()
                End Try
                '-----------------------------------------------------------------------------------------
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show("GetConfig_: " & ex.Message)
        Finally
            If Not cCONN Is Nothing Then
                cCONN.Dispose()
            End If
        End Try
    End Function

    Private Sub tbAcceso_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbAcceso.ButtonClick
        ' Buttons are matched by position, so reordering tbAcceso changes which case runs; index 2
        ' has no action.
        Select Case tbAcceso.Buttons.IndexOf(e.Button)
            Case 0
                SendKeys.Send("%{I}")
            Case 2
        End Select
    End Sub

    Private Sub mnuZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZ.Click
        ' Close raises NM100010_Closing, which can cancel it by signing a new user in.
        Close()
    End Sub

    Private Sub tbTools_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbTools.ButtonClick
        Dim frmTOOL As Form
        Try
            ' Each tool form is shown modally and disposed in Finally. Index 0 does nothing, and
            ' index 6 changes the current user's password without a form.
            Select Case tbTools.Buttons.IndexOf(e.Button)
                Case 0 'Acerca de...
                Case 1 'Calculadora
                    frmTOOL = New Calculadora()
                    frmTOOL.ShowDialog()
                Case 2 'Calendario
                    frmTOOL = New Calendario()
                    frmTOOL.ShowDialog()
                Case 3 'Mensajes
                    frmTOOL = New Mensajes(gUSUARIO)
                    frmTOOL.ShowDialog()
                Case 4 'Agenda
                    frmTOOL = New Agenda()
                    frmTOOL.ShowDialog()
                Case 5 'Preguntas
                    frmTOOL = New Preguntas()
                    frmTOOL.ShowDialog()
                Case 6 'PassWord
                    Funciones.ChPass_(gUSUARIO)
                Case 7 'Salir
                    Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("toolHerramientas_ButtonClick: " & ex.Message)
        Finally
            If Not frmTOOL Is Nothing Then
                frmTOOL.Dispose()
                frmTOOL = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the three status panels with the form name, the application version and the user's
    ''' Nombre. It runs after each successful login, so the bar shows the current user.
    ''' </summary>
    Private Sub configuraBarraEstado_()
        Try
            staBar.Panels(0).Text = Me.Name
            staBar.Panels(1).Text = Application.ProductVersion
            staBar.Panels(2).Text = gUSUARIO.Nombre
        Catch ex As Exception
            MessageBox.Show("configuraBarraEstado_: " & ex.Message)
        End Try
    End Sub


    Private Sub mnuBB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBB.Click
        ' Opens a new NC510011, separate from the Calc instance created in Load, and disposes it
        ' once the modal dialog closes.
        Dim frmNm39 As NC510011
        Try
            frmNm39 = New NC510011()
            frmNm39.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("mnuBB_Click: " & ex.Message)
        Finally
            If Not frmNm39 Is Nothing Then
                frmNm39.Dispose()
            End If
        End Try
    End Sub

    Private Sub pnlCenter_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlCenter.Paint

    End Sub
End Class
End Namespace
