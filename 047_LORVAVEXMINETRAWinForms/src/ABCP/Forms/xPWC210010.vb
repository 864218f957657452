' Shows one notice at a time from the list's BindingSource that the caller assigns through
' FlagsBindingSource, so this form and the list share one current position. The property setter
' subscribes Muestra to CurrentChanged, so Anterior and Siguiente only move the shared source and
' the labels repaint from that event, which also moves the list's selected row. Assigning the
' property repaints at once. Dispose only unsubscribes, because the BindingSource belongs to the
' caller.
Namespace ABCP.Forms

    ''' <summary>
    ''' Detalle de los avisos (lo abre xPWR100010 con doble clic o con el asunto): recibe la misma BindingSource de la
    ''' lista, muestra el aviso actual (asunto, fecha y hora de creación, agenda y actividad) y Anterior / Siguiente
    ''' recorren la lista, moviendo también el renglón de la lista.
    ''' </summary>
    Public Class xPWC210010
        Inherits eBookGeneralRibbonForm

        ''' <summary>
        ''' Shared with the list that opened the form; Nothing until FlagsBindingSource is assigned.
        ''' </summary>
        Private m_FlagsBindingSource As BindingSource

        Private ReadOnly EtiquetaAsunto As New Label With {.Location = New Point(12, 12), .Size = New Size(420, 26), .Font = New Font("Tahoma", 12, FontStyle.Bold)}
        Private ReadOnly EtiquetaFecha As New Label With {.Location = New Point(12, 44), .Size = New Size(420, 20)}
        Private ReadOnly EtiquetaAgenda As New Label With {.Location = New Point(12, 68), .Size = New Size(420, 20)}
        Private ReadOnly EtiquetaPosicion As New Label With {.Location = New Point(12, 104), .Size = New Size(120, 20)}
        Private WithEvents BotonAnterior As New Button With {.Text = "Anterior", .Location = New Point(166, 100), .Width = 85}
        Private WithEvents BotonSiguiente As New Button With {.Text = "Siguiente", .Location = New Point(257, 100), .Width = 85}
        Private WithEvents BotonCerrar As New Button With {.Text = "Cerrar", .Location = New Point(348, 100), .Width = 85, .DialogResult = DialogResult.Cancel}

        Public Sub New()
            MyBase.New()
            Name = "xPWC210010"
            Text = "AVISO"
            FormNameBarStaticItem.Caption = Name
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(450, 190)
            ClientPanel.Controls.AddRange(New Control() {EtiquetaAsunto, EtiquetaFecha, EtiquetaAgenda, EtiquetaPosicion, BotonAnterior, BotonSiguiente, BotonCerrar})
            ' Cerrar carries DialogResult Cancel and is the CancelButton, so both Esc and the
            ' button close the form when it is shown modally.
            CancelButton = BotonCerrar
        End Sub

        Public Property FlagsBindingSource As BindingSource
            Get
                Return m_FlagsBindingSource
            End Get
            Set(value As BindingSource)
                ' Unhooks the previous source before replacing it, so an old list no longer
                ' repaints this form.
                If m_FlagsBindingSource IsNot Nothing Then RemoveHandler m_FlagsBindingSource.CurrentChanged, AddressOf Muestra
                m_FlagsBindingSource = value
                If m_FlagsBindingSource IsNot Nothing Then AddHandler m_FlagsBindingSource.CurrentChanged, AddressOf Muestra
                ' Paints immediately, because CurrentChanged fires only on a later move; assigning
                ' Nothing clears the labels.
                Muestra(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Pinta el aviso actual de la lista.</summary>
        Private Sub Muestra(sender As Object, e As EventArgs)
            ' The null-conditional access plus TryCast give Nothing both when no source is set and
            ' when the current item is not a CLS_MessageInfo, such as in an empty list; that case
            ' blanks every label.
            Dim Aviso = TryCast(m_FlagsBindingSource?.Current, CoreFoundation.ABCP.EntityObjects.CLS_MessageInfo)
            If Aviso Is Nothing Then
                EtiquetaAsunto.Text = "" : EtiquetaFecha.Text = "" : EtiquetaAgenda.Text = "" : EtiquetaPosicion.Text = ""
                Exit Sub
            End If
            EtiquetaAsunto.Text = Aviso.Asunto
            EtiquetaFecha.Text = String.Format("{0}, {1}", Aviso.CreationHour, Aviso.InitialDate.ToLongDateString)
            ' The schedule line appears only for notices that carry a ScheduleCode.
            EtiquetaAgenda.Text = If(String.IsNullOrEmpty(Aviso.ScheduleCode), "", String.Format("Agenda {0}, actividad {1}", Aviso.ScheduleCode, Aviso.ActivityId))
            ' Position is zero-based, so the third of five notices shows "3 de 5".
            EtiquetaPosicion.Text = String.Format("{0} de {1}", m_FlagsBindingSource.Position + 1, m_FlagsBindingSource.Count)
        End Sub

        Private Sub BotonAnterior_Click(sender As Object, e As EventArgs) Handles BotonAnterior.Click
            ' Only moves the shared source, and Muestra repaints through CurrentChanged;
            ' FlagsBindingSource must already be assigned.
            m_FlagsBindingSource.MovePrevious()
        End Sub

        Private Sub BotonSiguiente_Click(sender As Object, e As EventArgs) Handles BotonSiguiente.Click
            m_FlagsBindingSource.MoveNext()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' La BindingSource es de la lista: sólo se le quita el manejador.
            If disposing AndAlso m_FlagsBindingSource IsNot Nothing Then RemoveHandler m_FlagsBindingSource.CurrentChanged, AddressOf Muestra
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
