' Holds one record with an integer Id, a text key and a description, plus an enumeration of seven
' integer-valued kinds.
Namespace EntityObjects
    Public Class CLS_TipoCalculoInfo
#Region "Enumeradores"

        ''' <summary>
        ''' Every member has an explicit value from 0 to 6, so reordering members leaves the stored
        ''' integers unchanged.
        ''' </summary>
        Public Enum eTipoCalculo
            Nome = 0
            Nomina = 1
            Aguinaldo = 2
            FondoDeAhorro = 3
            PeriodoEspecial = 4
            Finiquito = 5
            PTU = 6
        End Enum

#End Region

#Region "Propiedades"

        Public Property Id As Integer

        Public Property Clave As String

        Public Property Descripcion As String

#End Region

        ''' <summary>
        ''' Unlike the coded strings in the other classes, these constants use readable names and a
        ''' lowercase num_doc.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"
        End Class

    End Class
End Namespace
