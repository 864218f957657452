' Passes each tax and subsidy request unchanged to the one CLS_ImpuestosDAL created with this
' object, so ISPT reads back what the last calculation on that same instance left in its fields.
Imports GarreVel.DataLayer

Namespace BusinessLayer
Public Class CLS_ImpuestosBAL
    Dim ImpuestosDAL As New CLS_ImpuestosDAL
    ''' <summary>
    ''' Returns the DAL's stored ISPT, which CalculoReglamento141AplicaCRED sets, so call that first
    ''' on this same object or the value read is 0.
    ''' </summary>
    Function ISPT()
        Return ImpuestosDAL.ISPT
    End Function

    Function CalculoImpuestosSegunTabla(TablaIspt As String, BaseGravable As Double) As Double
        Return ImpuestosDAL.CalculoImpuestoSegunTabla(TablaIspt, BaseGravable)
    End Function

    Function CalculoSubsidioSegunTabla(TablaIspt As String, BaseGravable As Double) As Double
        Return ImpuestosDAL.CalculoSubsidioSegunTabla(TablaIspt, BaseGravable)
    End Function

    Function CalculoReglamento141AplicaCRED(BaseGravable As Double, AplicaCred As String, ImporteCRED As Double) As Double
        Return ImpuestosDAL.CalculoReglamento141AplicaCRED(BaseGravable, AplicaCred, ImporteCRED)
    End Function
End Class
End Namespace
