' Lists, under FieldNames.Header, the column texts for employee subsidy rows: emitter and receiver
' RFC, Ejercicio, Periodo and MontosPe, keyed by "NUM_DOC". The class has no data members.
Namespace EntityObjects
Public Class CLS_EmpleadosSubsidio_INFO
    Public Class FieldNames

        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const RFCEmisor As String = "RFCEmisor"
            Public Const RFCReceptor As String = "RFCReceptor"
            Public Const Ejercicio As String = "Ejercicio"
            Public Const Periodo As String = "Periodo"
            Public Const MontosPe As String = "MontosPe"
        End Class
    End Class
End Class
End Namespace
