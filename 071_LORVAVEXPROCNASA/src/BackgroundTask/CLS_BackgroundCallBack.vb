Imports System.Threading

Namespace BackgroundTask
    ''' <summary>Lo que un proceso en segundo plano avisa a su formulario en cada paso.</summary>
    Public Class CLS_BackgroundResponseInfo
        Public Property StepCustom As String = ""
        Public Property MssgGral As String = ""
        Public Property MssgDet As String = ""
        Public Property MssgError As String = ""
        Public Property IntValue As Integer
        Public Property StrValue As String = ""
        Public Property BoolValue As Boolean
        Public Property TableValue As DataTable
        Public Property DictionaryList As List(Of DictionaryEntry)
        Public Property Obj As Object
    End Class

    Public Class CLS_BackgroundResponse
        Inherits EventArgs

        Public ReadOnly Property Response As CLS_BackgroundResponseInfo

        Public Sub New(ByVal info As CLS_BackgroundResponseInfo)
            Response = info
        End Sub
    End Class

    ''' <summary>
    ''' Corre un proceso en un hilo aparte y le pasa al formulario sus avisos (GralCallBack) en el
    ''' hilo de la ventana que creó este objeto, así el manejador puede tocar los controles.
    ''' </summary>
    Public Class CLS_BackgroundCallBack

        Public Event GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)

        Private ReadOnly mContexto As SynchronizationContext = SynchronizationContext.Current

        Public Property ThreadToRun As Thread
        Public Property CancellationPending As Boolean

        ''' <summary>Arranca el hilo dado (en segundo plano) y lo guarda en ThreadToRun.</summary>
        Public Sub RunMethod(ByVal hilo As Thread)
            CancellationPending = False
            ThreadToRun = hilo
            hilo.IsBackground = True
            hilo.Start()
        End Sub

        ''' <summary>Avisa un paso al formulario; espera a que el manejador termine.</summary>
        Public Sub FireEvent(ByVal info As CLS_BackgroundResponseInfo)
            Dim e As New CLS_BackgroundResponse(info)
            If mContexto IsNot Nothing AndAlso SynchronizationContext.Current IsNot mContexto Then
                mContexto.Send(Sub(o) RaiseEvent GralCallBack(Me, e), Nothing)
            Else
                RaiseEvent GralCallBack(Me, e)
            End If
        End Sub

        ''' <summary>Pide al proceso que se detenga; él revisa CancellationPending.</summary>
        Public Sub CancelTask()
            CancellationPending = True
        End Sub

        ''' <summary>Detiene el hilo si sigue vivo.</summary>
        Public Sub Abort()
            CancellationPending = True
            If ThreadToRun IsNot Nothing AndAlso ThreadToRun.IsAlive AndAlso ThreadToRun IsNot Thread.CurrentThread Then
                ThreadToRun.Abort()
            End If
        End Sub

    End Class
End Namespace
