' Carries one union-dues record of Id, Clave and Descripcion as plain properties.
Imports GarreVel.BaseObject
Imports System.Xml.Serialization
Namespace EntityObjects
    Public Class CLS_CuotaSindicalInfo

#Region "Properties"
        Public Property Id() As Integer
        Public Property Clave() As String
        Public Property Descripcion() As String
#End Region
        ''' <summary>
        ''' Each constant shares its property's identifier, so FieldNames.Clave yields the field
        ''' name for Clave.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve192"
            Public Const Descripcion As String = "txt356"
        End Class
    End Class
End Namespace
