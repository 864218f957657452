Namespace DataAccess
    ''' <summary>
    ''' Los formularios de reportes (027, 057, 067, 068, ...) declaran un campo de este tipo que no
    ''' usan (sus métodos trabajan con SqlDataAdapter locales del mismo nombre); sólo el tipo hace falta.
    ''' </summary>
    Public Class DataHelper
    End Class
End Namespace
