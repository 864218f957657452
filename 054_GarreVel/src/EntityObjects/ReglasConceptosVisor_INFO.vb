Namespace EntityObjects
Public Class ReglasConceptosVisor_INFO

#Region "Propiedades"
    ''' <summary>
    ''' Id is the only Integer property and defaults to 0. Every other property is a String that
    ''' stays Nothing until set, including Importe, which is held as text rather than as a number.
    ''' </summary>
    Public Property Id As Integer
    Public Property Clave As String
    Public Property Concepto As String
    Public Property Branch As String
    Public Property Clase As String
    Public Property Tipo As String
    Public Property Importe As String
    Public Property Activo As String
    Public Property TipoRegimen As String
    Public Property Condicion As String
    Public Property Titulo As String
    Public Property DEPENDENCIAIMPORTE As String
    Public Property Periodo As String
#End Region

#Region "FieldNames"
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const Clave As String = "Clave"
            Public Const Concepto As String = "Concepto"
            ''' <summary>
            ''' Branch pairs with the text "Padre", and Id pairs with "NUM_DOC"; every other
            ''' constant matches its property name.
            ''' </summary>
            Public Const Branch As String = "Padre"
            Public Const Clase As String = "Clase"
            Public Const Tipo As String = "Tipo"
            Public Const Importe As String = "Importe"
            Public Const Activo As String = "Activo"
            Public Const TipoRegimen As String = "TipoRegimen"
            Public Const Condicion As String = "Condicion"
            Public Const Titulo As String = "Titulo"
            Public Const Periodo As String = "Periodo"
            Public Const DEPENDENCIAIMPORTE As String = "DEPENDENCIAIMPORTE"

        End Class
#End Region


    End Class
#End Region

End Class
End Namespace
