' Lo global del satélite Facturak.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak

    Public Module MOD_General

        ''' <summary>La configuración de facturación cargada (Nothing hasta que alguien la carga con CLS_GeneralConfigBAL).</summary>
        Public gGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo

    End Module

End Namespace
