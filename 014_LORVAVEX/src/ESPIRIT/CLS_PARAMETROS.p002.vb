Namespace ESPIRIT
' Lo que las fórmulas de 002 piden a CLS_PARAMETROS.
Partial Public Class CLS_PARAMETROS

    ''' <summary>
    ''' Valores de ISPTProyectaPeriodo (columna ispt_proyecta): las fórmulas que escriben 1, 2 y 3 llaman con ellos
    ''' d_51_ISPT_, d_51_ISPT_Proyecta y d_51_ISPT_ProyectaSUBSMen.
    ''' </summary>
    Public Enum eISPTProyectaPeriodo
        ESPIRIT = 1
        PROYECTA = 2
        PROYECTA_SUBSIDIO = 3
    End Enum

End Class
End Namespace
