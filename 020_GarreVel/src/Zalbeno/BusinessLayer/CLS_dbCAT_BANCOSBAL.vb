Imports GarreVel.DataLayer

Namespace Global.LORVAVEX.Zalbeno.BusinessLayer

    ''' <summary>
    ''' Crea la tabla fija con CLS_dbCAT_BANCOSDAL (los instaladores CLS_CHKEspiritBAL y CLS_CHKVeltaRixBAL la llaman),
    ''' como los demás CLS_db*BAL.
    ''' </summary>
    Public Class CLS_dbCAT_BANCOSBAL
        Private m_EntityObjectDAL As CLS_dbCAT_BANCOSDAL

        Public Sub New()
            m_EntityObjectDAL = New CLS_dbCAT_BANCOSDAL()
        End Sub

        Public Function CreaEstructura() As Boolean
            Try
                Return m_EntityObjectDAL.CreaEstructura()
            Catch __exception As Exception
                Dim RaiseMessage As String = String.Format("CLS_dbCAT_BANCOSBAL.CreaEstructura: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Function

    End Class

End Namespace
