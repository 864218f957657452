' Módulo que los archivos de CONTABILIDAD importan (CONTABILIDAD.ZALBENO.CONTABILIDAD.MOD_GENERAL):
' solo el tipo de póliza que NI900010 elige (Nómina, Finiquito, Sindicalizados) y que los generadores
' de CLS_CONTABILIDADb reciben y mandan a los procedimientos como @TIPOPOLIZA.
Namespace ZALBENO.CONTABILIDAD
Public Module MOD_GENERAL

    Public Enum PolizaContableType
        vbNominaActual = 0
        vbFiniquito = 1
        vbSindicalizados = 2
    End Enum

End Module
End Namespace
