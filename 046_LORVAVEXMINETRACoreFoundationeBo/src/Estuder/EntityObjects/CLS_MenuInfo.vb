Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

    ''' <summary>
    ''' Un renglón del menú de los programas (dbMENU, base Estuder): un submenú (CreateMenuItem) o
    ''' una opción que abre un programa o un book (CreateMenuOption). Como filtro de
    ''' CLS_MENU.FindBy: ParentId siempre, ProgramCode y OptionName cuando traen texto.
    ''' </summary>
    Public Class CLS_MenuInfo

        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property OptionName As String = ""
        Public Property Description As String = ""
        Public Property ProgramCode As String = ""

    End Class

End Namespace
