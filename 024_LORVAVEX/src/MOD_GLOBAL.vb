''' <summary>
''' Holds one configuration object in a public module field, shared project-wide.
''' </summary>
Module MOD_GLOBAL
    Public gCONFIG As PROCNASA.BusinessLayer.CLS_Config99
End Module
