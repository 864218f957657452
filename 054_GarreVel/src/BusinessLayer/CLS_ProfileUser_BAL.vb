' Provides lookups keyed by a user login for businesses, branch offices, departments, jobs and
' workers, each passed straight to one shared profile data-access object. Every method turns a
' failure into a new exception whose message starts with the method name, except the worker
' lookup, which keeps only the message text; none attaches the original exception as inner.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.ApplicationFoundation.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP
Imports LORVAVEX.MINETRA.CoreFoundation.OCRM.EntityObjects


Namespace BusinessLayer
    Public Class CLS_ProfileUser_BAL
        Public Const BookName = "Perfil Usuarios"

        Public Const HeaderTableName = "dbPERFILES_USUARIO"

        ''' <summary>
        ''' Created with each instance and shared by every lookup below.
        ''' </summary>
        Dim ProfileUserDal As New CLS_ProfileUser_DAL

        Function GetBusiness(Login As String) As DataTable
            Try
                Return ProfileUserDal.GetBusiness(Login)
            Catch ex As Exception
                Throw New Exception(String.Format("GetBusiness:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' When the caller omits Business, an empty string is passed to the data layer rather than
        ''' Nothing. GetDepartament and GetJob below work the same way.
        ''' </summary>
        Function GetBranchOffice(Login As String, Optional Business As String = "") As DataTable
            Try
                Return ProfileUserDal.GetBRANCHOFFICE(Login, Business)
            Catch ex As Exception
                Throw New Exception(String.Format("GetBranchOffice:{0}", ex.Message))
            End Try
        End Function

        Function GetDepartament(Login As String, Optional Business As String = "") As DataTable
            Try
                Return ProfileUserDal.GetDepartament(Login, Business)
            Catch ex As Exception
                Throw New Exception(String.Format("GetDepartament:{0}", ex.Message))
            End Try
        End Function

        Function GetJob(Login As String, Optional Business As String = "") As DataTable
            Try
                Return ProfileUserDal.GetJob(Login, Business)
            Catch ex As Exception
                Throw New Exception(String.Format("GetJob:{0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Declared without a return type, so it returns Object and callers must cast the result.
        ''' It always passes False as the data layer's third argument.
        ''' </summary>
        Function GetTrabjadoresByBusinesAndUser(Login As String, Business As String)
            Try
                Return ProfileUserDal.GetTrabjadoresByBusinesAndUser(Login, Business, False)


            Catch ex As Exception
                Throw New Exception(String.Format("{0}", ex.Message))
            End Try
        End Function



    End Class

End Namespace
