' Passes two requests on to other business libraries and rethrows any failure as a new exception
' whose message is prefixed with the method name. The original exception is kept as the inner one.
' One request sends group data and a list of strings to the Facturak group component. The other
' picks a project by id to obtain a connection string for the receipt component.
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer

Namespace Zalbeno.BusinessLayer
    Public Class CLS_GruposComprobantesBAL

        Public Sub New()

        End Sub


        Public Function GetIDGruposUUID(ByVal IdGrupo As Integer, ByVal NombreGrupo As String, ByVal DescripcionGrupo As String, _
                                         ByVal cadenaFacturas As List(Of String), ByVal IdGuardataProject As Integer) As String

            Try
                ' The full namespace is required because this class has the same name as the class
                ' it creates.
                Dim objGruposBE As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_GruposComprobantesBAL

                Return objGruposBE.ObtenerGrupoUUIDByUUID(IdGrupo, NombreGrupo, DescripcionGrupo, cadenaFacturas, IdGuardataProject)

            Catch ex As Exception
                Dim RaiseMessage As String = String.Format("GetIDGruposUUID : {0}", ex.Message)
                Throw New System.Exception(RaiseMessage, ex)
            End Try

        End Function

        Public Function GetRecibosIdGuardata(ByVal IDReciboNet As Integer) As Integer

            Try
                Dim objChkNet As New CLS_Project
                Dim Proyects As List(Of LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo) = objChkNet.DeserializeProjects
                Dim ConnectionStrings As CLS_Config99

                For Each item As LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo In Proyects
                    If item.Id = IDReciboNet Then
                        ConnectionStrings = objChkNet.GetConnectionStringsObject(item)
                        ' Exits at the first match, so later projects with the same id are
                        ' ignored.
                        Exit For
                    End If
                Next

                Dim objReciboBAL As New LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer.CLS_ReciboBAL With {.ConnectionString = ConnectionStrings.SystemConnectionString}
                Return objReciboBAL.GetRecibosIdGuardata

            Catch ex As Exception
                Dim RaiseMessage As String = String.Format("GetRecibosIdGuardata : {0}", ex.Message)
                Throw New System.Exception(RaiseMessage, ex)
            End Try

        End Function

    End Class

End Namespace
