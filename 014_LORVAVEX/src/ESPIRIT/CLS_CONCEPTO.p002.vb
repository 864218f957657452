Namespace ESPIRIT
' Lo que las fórmulas de 002 piden a CLS_CONCEPTO.
Partial Public Class CLS_CONCEPTO

    ''' <summary>
    ''' La forma de 15 argumentos con que llaman 47 fórmulas de 002: los 13 de siempre, un importe adicional (todas lo
    ''' pasan en 0) y el total del concepto NOGR. El procedimiento sp_CAL_CalculaPensionesAlimenticias_ recibe solo
    ''' los 13 parámetros de la otra forma, así que la llamada es la misma y los dos últimos no se le envían.
    ''' </summary>
    Public Shared Function CalculaPensionAlimenticia(CveEmp As String, CveTra As String, CveNom As String, CvePer As String, Perc As Double, Con51 As Double, Con51A As Double, Con52 As Double,
                Con45 As Double, Con42 As Double, Con53A As Double, Con59 As Double, Con51B As Double, Adicional As Double, NoGravado As Double) As Double
        Return CalculaPensionAlimenticia(CveEmp, CveTra, CveNom, CvePer, Perc, Con51, Con51A, Con52, Con45, Con42, Con53A, Con59, Con51B)
    End Function

End Class
End Namespace
