' Business-layer access to the SAT perception and deduction catalogue. CreaEstructura delegates
' structure creation to the DAL object built in the constructor, while GetConcetpOfType queries
' through a separately created DAL.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET
Imports LORVAVEX.Zalbeno.EntityObjects
Imports LORVAVEX.Zalbeno.DataLayer

Namespace Global.LORVAVEX.Zalbeno.BusinessLayer

    Public Class CLS_dbPERCDEDUSATBAL
        Public Const BookName As String = ""
        Public Const SubSetName As String = ""
        Private m_EntityObjectDAL As CLS_dbPERCDEDUSATDAL
        Public Const TemplateVersion As String = "4.4.7.5"

        ''' <summary>
        ''' This DAL object is used only by CreaEstructura.
        ''' </summary>
        Public Sub New()
            m_EntityObjectDAL = New CLS_dbPERCDEDUSATDAL()
        End Sub

        Public Function CreaEstructura() As Boolean
            Try
                m_EntityObjectDAL.CreaEstructura()
            Catch __exception As Exception
                ' The error is rethrown with the class and method name, and the original is kept
                ' as InnerException.
                Dim RaiseMessage As String = String.Format("CLS_dbPERCDEDUSATBAL.CreaEstructura: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Function

        ''' <summary>Los conceptos del catálogo SAT de percepciones y deducciones de un tipo ("" = todos), por clave.</summary>
        Public Function GetConcetpOfType(ByVal Type As String) As DataTable
            ' Creates a new GarreVel.DataLayer DAL on each call instead of using
            ' m_EntityObjectDAL. With no Try, any error reaches the caller unwrapped, and the
            ' DataTable comes straight from that DAL.
            Return New GarreVel.DataLayer.CLS_dbPERCDEDUSATDAL().GetConcetpOfType(Type)
        End Function

    End Class

End Namespace
