' Prefiltro por empresa y tipo de nómina de BANCOMER Depósitos (NL9E0010): es el
' CTRL_PREFILTRO2EMP_TN de REPNOM (067); la clave del tipo de nómina elegido, que allá se llama campoNominaActual,
' se lee aquí como campoCveTipoNomina.
Namespace ESPIRIT.LAYOUTS
Public Class CTRL_PREFILTROEMP_TN
    Inherits Global.LORVAVEX.ESPIRIT.REPNOM.CTRL_PREFILTRO2EMP_TN

    Public ReadOnly Property campoCveTipoNomina As String
        Get
            Return campoNominaActual
        End Get
    End Property
End Class
End Namespace
