Namespace ESPIRIT
''' <summary>
''' Las variables del cálculo (002) que leen los cargadores de conceptos que viven con su clase en esta
''' biblioteca (CLS_CONCEPTO.2.vb: GetTrabajadorConceptosToCalculo / GetTrabajadorAnualesToCalculo;
''' CLS_COLLECTION_CONCEPTOS.2.vb: Update). Se declaran una vez, aquí; el cálculo las llena.
''' </summary>
Public Module MOD_CALCULO_CONCEPTOS
    ''' <summary>Clave del periodo que se calcula (la asignan las pantallas de cálculo antes de calcular).</summary>
    Public g_PERIODO_ACTUAL As String
    ''' <summary>Capturas de los trabajadores del cálculo (MOD_TABLAS de 002 la llena).</summary>
    Public gdtPERcDEDUC As DataTable
    ''' <summary>Acumulados de los trabajadores del cálculo (MOD_TABLAS de 002 la llena).</summary>
    Public gdtACUMULADOS As DataTable
End Module
End Namespace
