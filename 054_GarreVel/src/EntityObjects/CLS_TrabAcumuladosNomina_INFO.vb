' Holds string constants in the FieldNames.Header layout. Unlike its sibling classes, it has no
' empty Variables, Propiedades or Metodos regions, only the nested constants.
Namespace EntityObjects
Public Class CLS_TrabAcumuladosNomina_INFO

#Region "FieldNames"
    Public Class FieldNames


#Region "Campos Header"
        Public Class Header
            ''' <summary>
            ''' Only Id differs from its text, giving "NUM_DOC". All other names are upper case and
            ''' match their values exactly.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const CLAVE_TRABAJADOR As String = "CLAVE_TRABAJADOR"
            Public Const RFC_TRABAJADOR As String = "RFC_TRABAJADOR"
            Public Const CLAVE_SAT As String = "CLAVE_SAT"
            Public Const EMPRESA As String = "EMPRESA"
            Public Const ANIO As String = "ANIO"
            Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO"
            Public Const TIPO As String = "TIPO"
            ''' <summary>
            ''' Twelve month constants follow in calendar order, from ENERO through DICIEMBRE, and
            ''' each one's text is identical to its name.
            ''' </summary>
            Public Const ENERO As String = "ENERO"
            Public Const FEBRERO As String = "FEBRERO"
            Public Const MARZO As String = "MARZO"
            Public Const ABRIL As String = "ABRIL"
            Public Const MAYO As String = "MAYO"
            Public Const JUNIO As String = "JUNIO"
            Public Const JULIO As String = "JULIO"
            Public Const AGOSTO As String = "AGOSTO"
            Public Const SEPTIEMBRE As String = "SEPTIEMBRE"
            Public Const OCTUBRE As String = "OCTUBRE"
            Public Const NOVIEMBRE As String = "NOVIEMBRE"
            Public Const DICIEMBRE As String = "DICIEMBRE"

        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
