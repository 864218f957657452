Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

Namespace [GLOBAL]
    ''' <summary>
    ''' Lo global del suite: la configuración vigente y el usuario que inició sesión.
    ''' Los programas lo leen como LORVAVEX.PROCNASA.GLOBAL.CONFIG / .gUsuario (los miembros del
    ''' módulo quedan visibles en el espacio de nombres GLOBAL) y los SUB_MAIN lo reemplazan con su
    ''' gCONFIG ([GLOBAL].CONFIG = gCONFIG).
    ''' </summary>
    Public Module MOD_CONFIG

        ''' <summary>
        ''' Empieza con lo leído del archivo de configuración junto a los programas, así las clases
        ''' que sólo leen CONFIG.SystemConnectionString funcionan aunque ningún SUB_MAIN lo asigne.
        ''' </summary>
        Public CONFIG As CLS_Config99 = New CLS_Config99("Lorvavex").Read()

        Public gUsuario As CLS_USUARIO

    End Module
End Namespace
