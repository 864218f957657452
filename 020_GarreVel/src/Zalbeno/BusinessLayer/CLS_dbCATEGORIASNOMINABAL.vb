Imports GarreVel.DataLayer

Namespace Global.LORVAVEX.Zalbeno.BusinessLayer

    ''' <summary>
    ''' Crea la tabla fija con CLS_dbCATEGORIASNOMINADAL (los instaladores CLS_CHKEspiritBAL y CLS_CHKVeltaRixBAL la llaman),
    ''' como los demás CLS_db*BAL.
    ''' </summary>
    Public Class CLS_dbCATEGORIASNOMINABAL
        Private m_EntityObjectDAL As CLS_dbCATEGORIASNOMINADAL

        Public Sub New()
            m_EntityObjectDAL = New CLS_dbCATEGORIASNOMINADAL()
        End Sub

        Public Function CreaEstructura() As Boolean
            Try
                Return m_EntityObjectDAL.CreaEstructura()
            Catch __exception As Exception
                Dim RaiseMessage As String = String.Format("CLS_dbCATEGORIASNOMINABAL.CreaEstructura: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Function

        ''' <summary>Libro "PERIODICIDADPAGO" sobre la tabla fija dbCATEGORIASNOMINA (campos de CLS_dbCATEGORIASNOMINA_INFO.FieldNames).</summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Return GarreVel.BusinessLayer.ModLibros.Estructura(AssemblyName, CLS_dbCATEGORIASNOMINADAL.BookName, CLS_dbCATEGORIASNOMINADAL.HeaderTableName,
                                                      CLS_dbCATEGORIASNOMINADAL.DetailTableName, "1.0.0.1", Campos)
        End Function

        Private Shared ReadOnly Campos(,) As String = {
            {"CLAVE", "TEXTO", "E"},
            {"DESCRIPCION", "TEXTO", "E"},
            {"DIAS", "TEXTO", "E"}}

    End Class

End Namespace
