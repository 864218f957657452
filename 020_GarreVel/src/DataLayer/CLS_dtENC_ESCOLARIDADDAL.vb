' Creates the dtENC_ESCOLARIDAD table structure by executing the SQL script held in
' My.Resources.dtENC_ESCOLARIDAD as a non-query against CONFIG.SystemConnectionString.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace DataLayer
    Public Class CLS_dtENC_ESCOLARIDADDAL

#Region "Declarations"

        ''' <summary>
        ''' Contants values for book
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BookName As String = ""
        Public Const SubSetName As String = ""
        ''' <summary>
        ''' Header Table
        ''' </summary>
        ''' <remarks></remarks>
        Public Const HeaderTableName As String = "dtENC_ESCOLARIDAD"
        ''' <summary>
        ''' Detail table
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DetailTableName As String = ""
#End Region 'Declarations

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

        ''' <summary>
        ''' Sets the result to True only after ExecuteNonQuery completes. Any failure is rethrown
        ''' with a "CLS_dtENC_ESCOLARIDADDAL.CreaEstructura:" prefix and the original exception as
        ''' InnerException, so the method returns True or throws and never returns False.
        ''' </summary>
        Public Function CreaEstructura() As Boolean

            Try
                Dim sSQL As String = My.Resources.dtENC_ESCOLARIDAD
                SqlHelper.ExecuteNonQuery(sSQL, CONFIG.SystemConnectionString)
                CreaEstructura = True

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_dtENC_ESCOLARIDADDAL.CreaEstructura: {0}", ex.Message)
                Throw New Exception(msg, ex)
            End Try

        End Function

    End Class
End Namespace
