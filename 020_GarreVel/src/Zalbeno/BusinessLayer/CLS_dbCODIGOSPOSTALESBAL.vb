' Wraps the postal-code data-layer object: the constructor builds one CLS_dbCODIGOSPOSTALESDAL,
' and CreaEstructura passes structure creation to it and returns its Boolean result.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET
Imports LORVAVEX.Zalbeno.EntityObjects
Imports LORVAVEX.Zalbeno.DataLayer

Namespace Global.LORVAVEX.Zalbeno.BusinessLayer

    Public Class CLS_dbCODIGOSPOSTALESBAL
        Public Const BookName As String = ""
        Public Const SubSetName As String = ""
        Private m_EntityObjectDAL As CLS_dbCODIGOSPOSTALESDAL
        Public Const TemplateVersion As String = "4.4.7.5"

        ''' <summary>
        ''' Each instance owns one DAL object, created here and reused by every call.
        ''' </summary>
        Public Sub New()
            m_EntityObjectDAL = New CLS_dbCODIGOSPOSTALESDAL()
        End Sub

        Public Function CreaEstructura() As Boolean
            Try
                Return m_EntityObjectDAL.CreaEstructura()
            Catch __exception As Exception
                ' Failures are rethrown with the class and method name before the original
                ' message, and the original exception is kept as InnerException.
                Dim RaiseMessage As String = String.Format("CLS_dbCODIGOSPOSTALESBAL.CreaEstructura: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Function

    End Class

End Namespace
