' Hands every request unchanged to the one CLS_NETOSDAL created with this object and returns
' whatever that call returns, without checking or altering any argument. None of these functions
' declares a return type, so callers receive Object and must convert it themselves.
Imports GarreVel.DataLayer

Namespace BusinessLayer
Public Class CLS_NETOSBAL
    ''' <summary>
    ''' Created once per business object, so any state the DAL keeps between calls is shared by
    ''' every call made through the same CLS_NETOSBAL.
    ''' </summary>
    Dim NetosDAL As New CLS_NETOSDAL
    ''' <summary>
    ''' Takes the same arguments as AjusteAnual plus Mes, and forwards them in the order the DAL
    ''' signature expects.
    ''' </summary>
    Function AjusteMensual(Anio As Integer, DiasMayor As Integer, IngresoMayor As Double, TipoNomina As String, CveEmpresa As String, Prevision As String, NominaActual As String, AplicaCred As String, Mes As Integer)
        Return NetosDAL.AjusteMensual(Anio, DiasMayor, IngresoMayor, TipoNomina, CveEmpresa, Prevision, NominaActual, AplicaCred, Mes)
    End Function
    Function GetAjusteAnual()
        Return NetosDAL.GetAjusteAnual
    End Function

    Function AjusteAnual(Anio As Integer, DiasMayor As Integer, IngresoMayor As Double, TipoNomina As String, CveEmpresa As String, Prevision As String, NominaActual As String, AplicaCred As String)
        Return NetosDAL.AjusteAnual(Anio, DiasMayor, IngresoMayor, TipoNomina, CveEmpresa, Prevision, NominaActual, AplicaCred)
    End Function

    Function UpdateTrabajadorAjuste(ClaveTrabajador As String, Ajuste As Double)
        Return NetosDAL.UpdateTrabajadorAjuste(ClaveTrabajador, Ajuste)
    End Function

    Function AfectaAjusteAnualEnNomina(CveEmpresa As String, TipoNomina As String)
        Return NetosDAL.AfectaAjusteAnualEnNomina(CveEmpresa, TipoNomina)
    End Function


End Class
End Namespace
