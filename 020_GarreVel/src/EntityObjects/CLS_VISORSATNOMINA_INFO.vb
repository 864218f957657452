' Supplies only column-name constants under FieldNames.Header for report rows that give each
' concept a Total column, twelve month columns and identifying columns such as RFC, period and
' key; the class declares no properties, so callers read the rows through these strings.
Namespace EntityObjects
Public Class CLS_VISORSATNOMINA_INFO

#Region " Field Names "

  Public Class FieldNames

    Public Class Header

      Public Const Id As String = "NUM_DOC"
      Public Const Concepto As String = "Concepto"
      ''' <summary>
      ''' Total is its own column, and nothing here computes it from the month columns.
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


      ''' <summary>
      ''' The constants from here on name identifying columns, not amounts.
      ''' </summary>
      Public Const RFC As String = "RFC"
      Public Const Periodo As String = "Periodo"
      Public Const Bitacora As String = "Bitacora"
      Public Const Clave As String = "Clave"
      Public Const Dependencia As String = "Dependencia"


    End Class


  End Class

#End Region

#Region " Properties "


#End Region

End Class
End Namespace
