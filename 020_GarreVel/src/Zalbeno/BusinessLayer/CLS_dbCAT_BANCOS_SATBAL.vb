Imports GarreVel.DataLayer

Namespace Global.LORVAVEX.Zalbeno.BusinessLayer

    ''' <summary>
    ''' Crea la tabla fija con CLS_dbCAT_BANCOS_SATDAL (los instaladores CLS_CHKEspiritBAL y CLS_CHKVeltaRixBAL la llaman),
    ''' como los demás CLS_db*BAL.
    ''' </summary>
    Public Class CLS_dbCAT_BANCOS_SATBAL
        Private m_EntityObjectDAL As CLS_dbCAT_BANCOS_SATDAL

        Public Sub New()
            m_EntityObjectDAL = New CLS_dbCAT_BANCOS_SATDAL()
        End Sub

        Public Function CreaEstructura() As Boolean
            Try
                Return m_EntityObjectDAL.CreaEstructura()
            Catch __exception As Exception
                Dim RaiseMessage As String = String.Format("CLS_dbCAT_BANCOS_SATBAL.CreaEstructura: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Function

    End Class

End Namespace
