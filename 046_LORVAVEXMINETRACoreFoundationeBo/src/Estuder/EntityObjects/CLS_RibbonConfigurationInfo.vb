Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

    ''' <summary>Nivel de un elemento del ribbon: grupo (pestaña), menú dentro del grupo u opción del menú.</summary>
    Public Enum enumMenuItemType
        Group = 0
        Menu = 1
        OptionMenu = 2
    End Enum

    ''' <summary>
    ''' Un elemento del ribbon de un programa (dbRIBBON, base Estuder). Los grupos (ItemType 0,
    ''' ParentId 0) y menús (ItemType 1) se agregan con InsertParent; las opciones (ItemType 2)
    ''' con InsertChild y apuntan a su opción de menú (MenuOptionId = dbMENU.ID).
    ''' </summary>
    Public Class CLS_RibbonConfigurationInfo

        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property Descripcion As String = ""
        Public Property Order As Integer
        Public Property ItemType As Integer
        Public Property MenuOptionId As Integer
        Public Property ProgramCode As String = ""

    End Class

End Namespace
