' Supplies, through FieldNames.Header, the column texts for a payroll viewer: Concepto, Total, one
' column per month from Enero to Diciembre, and RFC, Periodo, Bitacora, Clave and Dependencia. The
' class itself holds no data.
Namespace EntityObjects
Public Class CLS_VISORSATNOMINA_INFO
    Public Class FieldNames

        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const Concepto As String = "Concepto"
            ''' <summary>
            ''' Total is a column of its own; nothing here computes it from the month columns. The
            ''' month texts match the month constants of CLS_Acum_M_Zalbeno_INFO.
            ''' </summary>
            Public Const Total As String = "Total"
            Public Const Enero As String = "Enero"
            Public Const Febrero As String = "Febrero"
            Public Const Marzo As String = "Marzo"
            Public Const Abril As String = "Abril"
            Public Const Mayo As String = "Mayo"
            Public Const Junio As String = "Junio"
            Public Const Julio As String = "Julio"
            Public Const Agosto As String = "Agosto"
            Public Const Septiembre As String = "Septiembre"
            Public Const Octubre As String = "Octubre"
            Public Const Noviembre As String = "Noviembre"
            Public Const Diciembre As String = "Diciembre"
            Public Const RFC As String = "RFC"
            Public Const Periodo As String = "Periodo"
            Public Const Bitacora As String = "Bitacora"
            Public Const Clave As String = "Clave"
            Public Const Dependencia As String = "Dependencia"
        End Class
    End Class
End Class
End Namespace
