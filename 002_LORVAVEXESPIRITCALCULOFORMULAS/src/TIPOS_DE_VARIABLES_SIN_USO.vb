' Tipos que algunas fórmulas sólo usan para declarar
' variables locales que nunca leen ni asignan (ningún miembro suyo se llama):
' CLS_SALDO_F (CLS_CRYSTAL), DataInsert (CLS_CRYSTAL_B2B), CLS_PROMEDIOS (CLS_DRYCLEAN),
' CLS_INCENTIVO_COLLECTION (CLS_RENBERO), CLS_PARAMS11 (CLS_TALVIVEL), CLS_APP (CLS_PM_NF),
' CLS_SUBSIDIO (CLS_SYTETIX), CLS_IMPUESTOS_BASICO (CLS_BRISATIX_fin), CLS_PERIODO_ANUAL (CLS_SOLTANEX).
Public Class CLS_SALDO_F
End Class

Public Class DataInsert
End Class

Public Class CLS_PROMEDIOS
End Class

Public Class CLS_INCENTIVO_COLLECTION
End Class

Public Class CLS_PARAMS11
End Class

Public Class CLS_APP
End Class

Public Class CLS_SUBSIDIO
End Class

Public Class CLS_IMPUESTOS_BASICO
End Class

Public Class CLS_PERIODO_ANUAL
End Class
