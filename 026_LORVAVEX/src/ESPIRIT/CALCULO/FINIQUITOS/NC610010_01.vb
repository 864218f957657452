' Edits one separation-cause record, a key and a description held in the CAUSAS table of a
' DataSet, and inserts, updates or deletes it before writing the change back through the data
' adapter. The caller supplies the adapter and DataSet through DataAdapterCausas and
' DataSetCausas, or GetCausasSeparacion_ fills them from dbENC200. Either must happen before the
' form loads with a key or a button is pressed. Opening with a key fills the text boxes from the
' matching row; opening without one starts a new record. Saving or deleting pushes the change to
' the database, accepts it locally and disposes the form.
Option Explicit On 
Option Strict On
Imports Procnasa.Espirit.Conn.ComandoEmb

Namespace ESPIRIT.CALCULO.FINIQUITOS
    Public Class NC610010_01

#Region "Declaraciones"

        ''' <summary>
        ''' Key of the cause to edit; the parameterless constructor leaves it empty, so the form
        ''' opens blank for a new cause.
        ''' </summary>
        Private _CLAVE_CAUSA As String = String.Empty
        Private daCAUSAS As PROCNASA.DataAccess.CLS_DATA
        Private dsCAUSAS As DataSet

        Private lContinua As Boolean = True
#End Region

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

            'Agregar cualquier inicialización después de la llamada a InitializeComponent()

        End Sub

        ''' <summary>
        ''' Only stores the key; the row is looked up when the form loads, so the DataSet must be
        ''' assigned before then.
        ''' </summary>
        Public Sub New(ByVal ClaveCausa As String)
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

            'Agregar cualquier inicialización después de la llamada a InitializeComponent()
            _CLAVE_CAUSA = ClaveCausa

        End Sub

#Region "Propiedades"

        ''' <summary>
        ''' Save and delete call Update on this adapter, so it must have commands that match the
        ''' CAUSAS query.
        ''' </summary>
        Public Property DataAdapterCausas() As PROCNASA.DataAccess.CLS_DATA
            'propiedad de lectura y escritura, esta propiedad permite transferir los datos obtenidos por el Companía
            'y que son utilizados en esta forma
            Get
                Return daCAUSAS
            End Get
            Set(ByVal Value As PROCNASA.DataAccess.CLS_DATA)
                daCAUSAS = Value
            End Set
        End Property

        ''' <summary>
        ''' Must hold a CAUSAS table with the NUM_DOC, CLAVE_CAUSA and descripcion columns. Rows are
        ''' changed in place, so the caller's DataSet sees the edits.
        ''' </summary>
        Public Property DataSetCausas() As DataSet
            'propiedad de lectura y escritura, esta propiedad permite transferir los datos obtenidos por el Companía
            'y que son utilizados en esta forma
            Get
                Return dsCAUSAS
            End Get
            Set(ByVal Value As DataSet)
                dsCAUSAS = Value
            End Set
        End Property

#End Region

#Region "Eventos CONTROLES"

        Private Sub NC610010_01_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' An empty key means a new record, so no row is looked up.
            If Not _CLAVE_CAUSA = String.Empty Then
                LoadCausasSeparacion_()
            End If

        End Sub

        Private Sub NC610010_01_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

            If e.KeyCode = Keys.Enter Then
                ' Enter moves focus to the next control in tab order, as Tab would.
                ProcessTabKey(True)
            End If

        End Sub

        Private Sub NC610010_01_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        End Sub

        Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

            Try

                ' Single quotes in the key are doubled for the Select filter, so O'Neil becomes
                ' CLAVE_CAUSA='O''Neil'. A match updates that row; otherwise a new row is added.
                If Me.ValidaCampos_ Then

                    Dim drCAUSAS As DataRow
                    'Se busca el renglon que se desea actualizar
                    Dim drfound() As DataRow = dsCAUSAS.Tables("CAUSAS").Select("CLAVE_CAUSA='" & Me.txtClave.Text.Replace("'", "''") & "'")

                    If drfound.Length > 0 Then
                        drCAUSAS = drfound(0)
                        'se asignan los nuevos valores
                        drCAUSAS("CLAVE_CAUSA") = Me.txtClave.Text
                        drCAUSAS("descripcion") = Me.txtDescripcion.Text
                    Else
                        drCAUSAS = dsCAUSAS.Tables("CAUSAS").NewRow
                        ' The folio comes from the block-200 counter through CShort, so a value
                        ' above 32767 throws OverflowException and the save stops in the catch.
                        ' After the row is added, the counter is set one higher (folio 15 stores
                        ' 16), even though the database Update has not run yet.
                        Dim iFolioCausaSeparacion As Int16

                        'Se inserta un nuevo renglon
                        iFolioCausaSeparacion = CShort(GetNextFolioBloque_(200))

                        drCAUSAS("NUM_DOC") = iFolioCausaSeparacion
                        drCAUSAS("CLAVE_CAUSA") = Me.txtClave.Text
                        drCAUSAS("descripcion") = Me.txtDescripcion.Text

                        dsCAUSAS.Tables("CAUSAS").Rows.Add(drCAUSAS)

                        SetNextFolioBloque_(200, iFolioCausaSeparacion + 1)

                    End If

                    ' Update sends the pending insert or change to the database. AcceptChanges
                    ' then marks the rows Unchanged, so a later Update does not resend them.
                    daCAUSAS.DataAdapter.Update(dsCAUSAS.Tables("CAUSAS"))
                    dsCAUSAS.Tables("CAUSAS").AcceptChanges()

                    MessageBox.Show("Información actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' Disposing closes the form; it is reached only after a successful save,
                    ' because an exception jumps to the catch.
                    Me.Dispose(True)

                End If

            Catch Ex As Exception
                MessageBox.Show("btnGrabar_Click : " & Ex.Message)
            End Try

        End Sub

        Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

            Try
                ' Trim rejects a key of only spaces here, while ValidaCampos_ checks only for an
                ' exactly empty string.
                If Not Me.txtClave.Text.Trim = String.Empty Then
                    If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                        Dim drCAUSAS As DataRow
                        'Se busca el renglon que se desea borrar
                        Dim drfound() As DataRow = dsCAUSAS.Tables("CAUSAS").Select("CLAVE_CAUSA='" & Me.txtClave.Text.Replace("'", "''") & "'")

                        If drfound.Length > 0 Then
                            drCAUSAS = drfound(0)
                            ' Delete only marks the row as Deleted; the adapter's Update removes
                            ' it from the database.
                            drCAUSAS.Delete()

                            daCAUSAS.DataAdapter.Update(dsCAUSAS.Tables("CAUSAS"))
                            dsCAUSAS.Tables("CAUSAS").AcceptChanges()

                            MessageBox.Show("Registro borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                        ' The form closes once the user confirms, whether or not a row matched the
                        ' key.
                        Me.Dispose(True)

                    End If
                End If

            Catch Ex As Exception
                MessageBox.Show("btnBorrar_Click : " & Ex.Message)
            End Try

        End Sub

        Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click

            Me.Dispose(True)

        End Sub

        Private Sub txtClave_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown

        End Sub

        Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus

        End Sub

#End Region

#Region "Métodos"

        Private Sub GetCausasSeparacion_()
            'Trae de la BD las causas de separación

            Try

                Dim psSQL As String
                ' The key and description columns are aliased to CLAVE_CAUSA and descripcion, the
                ' names that every filter and row access in this form uses.
                psSQL = "SELECT CVE_ENC, NUM_DOC, cve332 AS CLAVE_CAUSA, txt547 AS descripcion FROM dbENC200"
                daCAUSAS = New PROCNASA.DataAccess.CLS_DATA
                daCAUSAS.SetConnection_(gCONFIG.CONN_STRING_BOOK)
                daCAUSAS.SetDataAdapter_(psSQL)
                dsCAUSAS = New DataSet
                daCAUSAS.DataAdapter.Fill(dsCAUSAS, "CAUSAS")

            Catch Ex As Exception
                MessageBox.Show("GetCausasSeparacion_ : " & Ex.Message)
            End Try

        End Sub

        Private Sub LoadCausasSeparacion_()
            Try

                Dim drCAUSAS As DataRow
                'Se busca el renglon que se desea actualizar
                Dim drfound() As DataRow = dsCAUSAS.Tables("CAUSAS").Select("CLAVE_CAUSA='" & Replace(_CLAVE_CAUSA, "'", "''") & "'")

                If drfound.Length > 0 Then
                    drCAUSAS = drfound(0)
                    ' The key is locked while an existing row is shown, so a save finds this same
                    ' row and updates it rather than inserting a new one.
                    Me.txtClave.ReadOnly = True
                    Me.txtClave.Text = Trim(CStr(drCAUSAS("CLAVE_CAUSA")))
                    Me.txtDescripcion.Text = CStr(drCAUSAS("descripcion"))
                End If

            Catch Ex As Exception
                MessageBox.Show("LoadTipoFiniquito_ : " & Ex.Message)
            End Try

        End Sub

        Private Function ValidaCampos_() As Boolean

            ' Only the key is required. When it is empty, this returns False and puts focus on the
            ' key box, so the save does not proceed.
            If Me.txtClave.Text = String.Empty Then
                MessageBox.Show("Ingrese clave causa separación", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.txtClave.Focus()
                Return False
            End If

            Return True

        End Function

#End Region

    End Class
End Namespace
