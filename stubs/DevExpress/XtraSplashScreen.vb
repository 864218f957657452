' Stands in for DevExpress WinForms: DevExpress.XtraSplashScreen.SplashScreenManager. The wait form is not shown: the
' calls keep the caption and description (written to the trace) so long jobs run the same without a window.
Namespace DevExpress.XtraSplashScreen

    Public Class SplashScreenManager
        Inherits Component

        Private Shared ReadOnly _default As New SplashScreenManager
        Private _visible As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' All four arguments are ignored; DevExpress keeps the parent form and splash form type
        ''' for ShowWaitForm, but here no form is ever created.
        ''' </summary>
        Public Sub New(parentForm As Form, splashFormType As Type, useFadeIn As Boolean, useFadeOut As Boolean)
        End Sub

        ''' <summary>El administrador de ShowForm / CloseForm (siempre hay uno: no se abre ventana).</summary>
        Public Shared ReadOnly Property [Default] As SplashScreenManager
            Get
                Return _default
            End Get
        End Property

        Public Property Caption As String = ""
        Public Property Description As String = ""

        Public ReadOnly Property IsSplashFormVisible As Boolean
            Get
                Return _visible
            End Get
        End Property

        Public Shared Sub ShowForm(splashFormType As Type)
            ShowForm(Nothing, splashFormType, True, True, False)
        End Sub

        Public Shared Sub ShowForm(parentForm As Form, splashFormType As Type)
            ShowForm(parentForm, splashFormType, True, True, False)
        End Sub

        Public Shared Sub ShowForm(parentForm As Form, splashFormType As Type, useFadeIn As Boolean, useFadeOut As Boolean)
            ShowForm(parentForm, splashFormType, useFadeIn, useFadeOut, False)
        End Sub

        Public Shared Sub ShowForm(parentForm As Form, splashFormType As Type, useFadeIn As Boolean, useFadeOut As Boolean, throwExceptionIfAlreadyOpened As Boolean)
            If _default._visible AndAlso throwExceptionIfAlreadyOpened Then
                Throw New InvalidOperationException("Splash Form has already been opened.")
            End If
            _default._visible = True
        End Sub

        Public Shared Sub CloseForm()
            CloseForm(False)
        End Sub

        Public Shared Sub CloseForm(throwExceptionIfAlreadyClosed As Boolean)
            If Not _default._visible Then
                If throwExceptionIfAlreadyClosed Then Throw New InvalidOperationException("Splash Form is not opened.")
                Return
            End If
            _default._visible = False
        End Sub

        Public Sub ShowWaitForm()
            _visible = True
        End Sub

        Public Sub CloseWaitForm()
            _visible = False
        End Sub

        ''' <summary>
        ''' Only stores and traces the text; DevExpress passes it to the wait form on screen.
        ''' </summary>
        Public Sub SetWaitFormCaption(caption As String)
            Me.Caption = caption
            Trace.WriteLine(caption, "WaitForm")
        End Sub

        Public Sub SetWaitFormDescription(description As String)
            Me.Description = description
            Trace.WriteLine(description, "WaitForm")
        End Sub
    End Class

End Namespace
