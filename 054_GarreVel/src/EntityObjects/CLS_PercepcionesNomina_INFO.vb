' Holds ten string constants in the FieldNames.Header layout, with no instance members of its own.
Namespace EntityObjects
Public Class CLS_PercepcionesNomina_INFO
#Region "Variables"
#End Region

#Region "Propiedades"
#End Region

#Region "Propiedades sólo lectura"
#End Region

#Region "Metodos"
#End Region

#Region "FieldNames"
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            ''' <summary>
            ''' Id gives "NUM_DOC"; every other constant's text equals its name.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const IdComplementoNomina As String = "IdComplementoNomina"
            Public Const TipoPercepcion As String = "TipoPercepcion"
            Public Const Clave As String = "Clave"
            Public Const Concepto As String = "Concepto"
            ''' <summary>
            ''' The per-item amounts ImporteGravado and ImporteExento share one flat list with
            ''' TotalSueldos, TotalGravado and TotalExento. The constants themselves record no link
            ''' between per-item and total fields.
            ''' </summary>
            Public Const ImporteGravado As String = "ImporteGravado"
            Public Const ImporteExento As String = "ImporteExento"
            Public Const TotalSueldos As String = "TotalSueldos"
            Public Const TotalGravado As String = "TotalGravado"
            Public Const TotalExento As String = "TotalExento"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
