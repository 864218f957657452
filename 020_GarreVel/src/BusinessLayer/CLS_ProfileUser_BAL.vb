' Forwards a user's login, and optionally a company key, to the profile data layer and returns the
' lists it produces. Every method uses the one data-layer instance in ProfileUserDal. Any failure
' is rewrapped in a new exception whose message carries the method name, except in
' GetTrabjadoresByBusinesAndUser, which keeps only the message.
Namespace BusinessLayer
    Public Class CLS_ProfileUser_BAL


#Region " Constantes "
        Public Const BookName As String = "Perfil Usuarios"
        Public Const HeaderTableName As String = "dbPERFILES_USUARIO"
#End Region


#Region "Variable Privada"
        Private ProfileUserDal As New GarreVel.DataLayer.CLS_ProfileUser_DAL
#End Region


#Region "Metodos del Objeto"

        Public Function GetBusiness(ByVal Login As String) As DataTable
            Try
                Return Me.ProfileUserDal.GetBusiness(Login)
            Catch ex As Exception
                Throw New Exception(String.Format("GetBusiness:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' An omitted Business arrives as an empty string and is passed on as such.
        ''' </summary>
        Public Function GetBranchOffice(ByVal Login As String, Optional ByVal Business As String = "") As DataTable
            Try
                Return Me.ProfileUserDal.GetBRANCHOFFICE(Login, Business)
            Catch ex As Exception
                Throw New Exception(String.Format("GetBranchOffice:{0}", ex.Message))
            End Try
        End Function

        Public Function GetDepartament(ByVal Login As String, Optional ByVal Business As String = "") As DataTable
            Try
                Return Me.ProfileUserDal.GetDepartament(Login, Business)
            Catch ex As Exception
                Throw New Exception(String.Format("GetDepartament:{0}", ex.Message))
            End Try
        End Function


        Public Function GetJob(ByVal Login As String, Optional ByVal Business As String = "") As DataTable
            Try
                Return Me.ProfileUserDal.GetJob(Login, Business)
            Catch ex As Exception
                Throw New Exception(String.Format("GetJob:{0}", ex.Message))
            End Try
        End Function

        Public Function GetTrabjadoresByBusinesAndUser(ByVal Login As String, ByVal Business As String) As Object
            Try
                ' Always passes False as the third argument, so callers cannot change it through
                ' this method.
                Return ProfileUserDal.GetTrabjadoresByBusinesAndUser(Login, Business, False)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}", ex.Message))
            End Try
        End Function


#End Region
    End Class
End Namespace
