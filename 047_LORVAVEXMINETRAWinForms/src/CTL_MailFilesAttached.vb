' Lets a user build a mail's attachment list as a row of tiles, one CTRL_MailFileAttach per file
' or report, each docked left inside this control. Files come from an open-file dialog or a given
' path and are tracked in FilesPath, with a parallel list of bare names. Reports are looked up
' through CLS_ReportBAL and tracked by Id in ReportAttached. Every tile's Delete event goes to
' DelteElement, which, once the user confirms, removes the stored attachment record, the
' mail-report relation row and the matching list entries. MailTemplateId must be set above zero
' before a report's relation row can be removed.
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA

Public Class CTL_MailFilesAttached

    ''' <summary>
    ''' Bare file names (the text after the last \ or /) of accepted files, kept beside m_FilesPath
    ''' and used for duplicate checks, so two files with the same name in different folders count as
    ''' one.
    ''' </summary>
    Private FilesName As List(Of String)
    Private m_FilesPath As List(Of String)
    ''' <summary>
    ''' Ids of attached reports; AddReport creates it lazily, so it stays Nothing until the first
    ''' report is added.
    ''' </summary>
    Private m_ReportAttached As List(Of Integer)
    Private m_MailTemplateId As Integer

    Public Property FilesPath() As List(Of String)
        Get
            Return m_FilesPath
        End Get
        Set(ByVal Value As List(Of String))
            m_FilesPath = Value
        End Set
    End Property

    Public Property ReportAttached() As List(Of Integer)
        Get
            Return m_ReportAttached
        End Get
        Set(ByVal Value As List(Of Integer))
            m_ReportAttached = Value
        End Set
    End Property

    Public Property MailTemplateId() As Integer
        Get
            Return m_MailTemplateId
        End Get
        Set(ByVal Value As Integer)
            m_MailTemplateId = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows a multi-select dialog and attaches each chosen file that passes the same name,
    ''' emptiness and size checks as AddFiles(String); the lists are created only after the user
    ''' presses OK.
    ''' </summary>
    Public Sub AddFiles()
        Dim FileDialog As OpenFileDialog = New OpenFileDialog

        FileDialog.Filter = "All files (*.*)|*.*"
        FileDialog.FilterIndex = 2
        FileDialog.Multiselect = True
        FileDialog.RestoreDirectory = True
        If FileDialog.ShowDialog() = DialogResult.OK Then

            If m_FilesPath Is Nothing Then
                m_FilesPath = New List(Of String)
            End If

            If FilesName Is Nothing Then
                FilesName = New List(Of String)
            End If

            For Each File As String In FileDialog.FileNames

                'if the file was nor already selected do nothing
                If Not FilesName.Contains(File.Split("\"c, "/"c).Last) Then

                    Dim info As FileInfo = New FileInfo(File)

                    'Verificar que no Exceda los 3 MB y Que no tenga (Length = 0)
                    If info.Length > 0 Then

                        ' The kilobyte count must be below 3072, i.e. under 3 MB: 3,145,727 bytes
                        ' gives about 3071.999 and passes, while 3,145,728 gives exactly 3072 and
                        ' is skipped; empty or oversized files are dropped with no message.
                        If info.Length / 1024 < 3 * 1024 Then
                            Dim ctl As New CTRL_MailFileAttach(File)
                            ctl.Dock = DockStyle.Left
                            AddHandler ctl.Delete, AddressOf DelteElement
                            Me.Controls.Add(ctl)
                            m_FilesPath.Add(File)
                            FilesName.Add(File.Split("\"c, "/"c).Last)
                        End If

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Attaches one known path without a dialog; FileInfo.Length throws if the file does not exist,
    ''' and nothing here catches it, unlike AddReport.
    ''' </summary>
    Public Sub AddFiles(ByVal FullFileName As String)
        If m_FilesPath Is Nothing Then
            m_FilesPath = New List(Of String)
        End If

        If FilesName Is Nothing Then
            FilesName = New List(Of String)
        End If
        'if the file was nor already selected do nothing
        If Not FilesName.Contains(FullFileName.Split("\"c, "/"c).Last) Then

            Dim info As FileInfo = New FileInfo(FullFileName)

            'Verificar que no Exceda los 3 MB y Que no tenga (Length = 0)
            If info.Length > 0 Then

                If info.Length / 1024 < 3 * 1024 Then
                    Dim ctl As New CTRL_MailFileAttach(FullFileName)
                    ctl.Dock = DockStyle.Left
                    AddHandler ctl.Delete, AddressOf DelteElement
                    Me.Controls.Add(ctl)
                    m_FilesPath.Add(FullFileName)
                    FilesName.Add(FullFileName.Split("\"c, "/"c).Last)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The help table from GetSimpleHelpTable is passed to Funciones.ayudaF4x_, and the "Id" of the
    ''' returned row is loaded through GetReport. Any exception, including one from a missing row,
    ''' is shown in a message box instead of propagating.
    ''' </summary>
    Public Sub AddReport()
        Try
            Dim oBusinessReport As CLS_ReportBAL
            Dim oReportInfo As CLS_ReportInfo
            Dim ds As DataTable
            Dim dr As DataRow

            oBusinessReport = New CLS_ReportBAL
            ds = oBusinessReport.GetSimpleHelpTable
            dr = Funciones.ayudaF4x_(ds, "", "Ayuda de reportes", "Id", "ID", "Nombre", "Nombre", "Descripcion", "Descripcion", "TipoReporte", "TipoReporte")
            oReportInfo = oBusinessReport.GetReport(CInt(dr("Id")))
            If Not oReportInfo Is Nothing Then
                ' Only reports with a positive Id are attached, and each Id gets at most one tile,
                ' which shows the report name.
                If oReportInfo.Id > 0 Then
                    If m_ReportAttached Is Nothing Then
                        m_ReportAttached = New List(Of Integer)
                    End If
                    If Not m_ReportAttached.Contains(oReportInfo.Id) Then
                        Dim ctl As New CTRL_MailFileAttach(oReportInfo.Name)
                        ctl.Dock = DockStyle.Left
                        AddHandler ctl.Delete, AddressOf DelteElement
                        Me.Controls.Add(ctl)
                        m_ReportAttached.Add(oReportInfo.Id)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Same attach path as AddReport() but for a known Id, with no help-table lookup.
    ''' </summary>
    Public Sub AddReport(ByVal ReportId As Integer)
        Try
            Dim oBusinessReport As CLS_ReportBAL
            Dim oReportInfo As CLS_ReportInfo

            oBusinessReport = New CLS_ReportBAL
            oReportInfo = oBusinessReport.GetReport(ReportId)
            If Not oReportInfo Is Nothing Then
                If oReportInfo.Id > 0 Then
                    If m_ReportAttached Is Nothing Then
                        m_ReportAttached = New List(Of Integer)
                    End If
                    If Not m_ReportAttached.Contains(oReportInfo.Id) Then
                        Dim ctl As New CTRL_MailFileAttach(oReportInfo.Name)
                        ctl.Dock = DockStyle.Left
                        AddHandler ctl.Delete, AddressOf DelteElement
                        Me.Controls.Add(ctl)
                        m_ReportAttached.Add(oReportInfo.Id)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' FileName is the tile's stored value, a full path for files or a report name for reports, so
    ''' both branches below run their lookups for every confirmed tile.
    ''' </summary>
    Private Sub DelteElement(ByVal Sender As Object, ByVal e As System.EventArgs, ByVal FileName As String)
        If MessageBox.Show("Confirma que desea eliminar este archivo?", "Informacion", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            Dim oBusinessFileAttach As CLS_FileAttach
            Dim LisFileAttach As List(Of CLS_FileAttachInfo)
            Dim FilterFileAttach As CLS_FileAttachInfo

            oBusinessFileAttach = New CLS_FileAttach

            FilterFileAttach = New CLS_FileAttachInfo
            ' Stored attachments are matched by bare name and the "MailAttach" section; only the
            ' first match is deleted.
            FilterFileAttach.FileName = FileName.Split("\"c, "/"c).Last
            FilterFileAttach.ProgramSec = "MailAttach"
            LisFileAttach = oBusinessFileAttach.FindBy(FilterFileAttach, False)

            If Not LisFileAttach Is Nothing Then
                If LisFileAttach.Count > 0 Then
                    oBusinessFileAttach.Delete(LisFileAttach(0).Id)
                End If
            End If


            If Not m_FilesPath Is Nothing Then
                If m_FilesPath.Contains(FileName) Then
                    ' m_FilesPath is matched on the full path and FilesName on the bare name,
                    ' which keeps the two lists in step.
                    m_FilesPath.Remove(FileName)
                    If Not FilesName Is Nothing Then
                        FilesName.Remove(FileName.Split("\"c, "/"c).Last)
                    End If
                End If
            End If

            If Not m_ReportAttached Is Nothing Then
                ' Relation rows are keyed by report and template, so nothing is removed while
                ' MailTemplateId is zero.
                If m_MailTemplateId > 0 Then
                    Dim oBusinessReport As CLS_ReportBAL
                    Dim oReportInfo As CLS_ReportInfo
                    Dim oReportMailRelBook As CLS_BookDataset

                    oBusinessReport = New CLS_ReportBAL
                    oReportInfo = oBusinessReport.GetReport(FileName)
                    If Not oReportInfo Is Nothing Then
                        If oReportInfo.Id > 0 Then
                            ' Loads relation rows filtered by ReportId and MailTemplateId;
                            ' deleting the first row and calling Update writes the removal back,
                            ' and the Id then leaves m_ReportAttached so the report can be
                            ' attached again.
                            oReportMailRelBook = New CLS_BookDataset("MailReportRelationBAL", "ReportId = " & oReportInfo.Id & " and  MailTemplateId = " & m_MailTemplateId)
                            If Not oReportMailRelBook Is Nothing Then
                                If oReportMailRelBook.HeaderTable.Rows.Count > 0 Then
                                    oReportMailRelBook.HeaderTable.Rows(0).Delete()
                                    oReportMailRelBook.Update()
                                    If m_ReportAttached.Contains(oReportInfo.Id) Then
                                        m_ReportAttached.Remove(oReportInfo.Id)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If


        End If
    End Sub

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

End Class
