' Plain data holders for a worker's payroll accumulations per concept and year, at monthly,
' two-month and annual granularity, with no behaviour of their own. Each class pairs a nested
' FieldNames class of string constants naming storage columns with properties of matching names
' that hold one row's values. The bimestral and annual shapes are split into a header, keyed by
' document number, worker and year, whose Detalle list holds one detail object per concept. Column
' names exist only in these constants, so changing one changes the column addressed by any code
' that uses it.
Namespace EntityObjects

#Region "Acumulados mensuales"

    ''' <summary>
    ''' One flat row per worker, concept and year that holds all twelve monthly totals, the six
    ''' bimestre totals and the annual total side by side, unlike the header-plus-detail shapes
    ''' further down.
    ''' </summary>
    Public Class CLS_AcumuladosInfo

#Region "Propiedades y tipos"
        ''' <summary>
        ''' Column codes run consecutively: num162 through num173 for the twelve months in calendar
        ''' order, num174 through num179 for the six bimestres, and num180 for the annual figure.
        ''' </summary>
        Public Class FieldNames
            ''' <summary>
            ''' Every FieldNames class in this file maps Id to the same Num_Doc column.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "cve189"
            Public Const ClaveConcepto As String = "txt354"
            Public Const Ano As String = "txt355"
            Public Const AcumEnero As String = "num162"
            Public Const AcumFebreo As String = "num163"
            Public Const AcumMarzo As String = "num164"
            Public Const AcumAbril As String = "num165"
            Public Const AcumMayo As String = "num166"
            Public Const AcumJunio As String = "num167"
            Public Const AcumJulio As String = "num168"
            Public Const AcumAgosto As String = "num169"
            Public Const AcumSeptiembre As String = "num170"
            Public Const AcumOctubre As String = "num171"
            Public Const AcumNoviembre As String = "num172"
            Public Const AcumDiciembre As String = "num173"
            Public Const Bimestre1 As String = "num174"
            Public Const Bimestre2 As String = "num175"
            Public Const Bimestre3 As String = "num176"
            Public Const Bimestre4 As String = "num177"
            Public Const Bimestre5 As String = "num178"
            Public Const Bimestre6 As String = "num179"
            Public Const Anual As String = "num180"
        End Class

        Public Property Id As Integer
        Public Property ClaveTrabajador As String
        Public Property ClaveConcepto As String
        ''' <summary>
        ''' Ano is a String here but a Double in the bimestral and annual headers, so moving a year
        ''' between these shapes needs a conversion.
        ''' </summary>
        Public Property Ano As String
        ''' <summary>
        ''' Amounts are Double and start at 0 when nothing assigns them, so an unset month cannot be
        ''' told apart from a month that really totals zero.
        ''' </summary>
        Public Property AcumEnero As Double
        Public Property AcumFebreo As Double
        Public Property AcumMarzo As Double
        Public Property AcumAbril As Double
        Public Property AcumMayo As Double
        Public Property AcumJunio As Double
        Public Property AcumJulio As Double
        Public Property AcumAgosto As Double
        Public Property AcumSeptiembre As Double
        Public Property AcumOctubre As Double
        Public Property AcumNoviembre As Double
        Public Property AcumDiciembre As Double
        Public Property Bimestre1 As Double
        Public Property Bimestre2 As Double
        Public Property Bimestre3 As Double
        Public Property Bimestre4 As Double
        Public Property Bimestre5 As Double
        Public Property Bimestre6 As Double
        Public Property Anual As Double
#End Region

    End Class

#End Region

#Region "Acumulados bimestrales"

    ''' <summary>
    ''' Header for bimestral accumulations: identifies the document, worker and year, while the
    ''' amounts live in the Detalle items.
    ''' </summary>
    Public Class CLS_AcomuladosBimestralInfo
#Region "Propiedades y tipos"

        ''' <summary>
        ''' These are readable column names rather than the coded ones of the detail class, and
        ''' besides the header columns they list the six bimestres, Tipo, clave_empresa and
        ''' clave_sat, none of which has a property on this class.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
            Public Const Ano As String = "ANIO"
            Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
            Public Const Bimestre1 As String = "Bimestre_1"
            Public Const Bimestre2 As String = "Bimestre_2"
            Public Const Bimestre3 As String = "Bimestre_3"
            Public Const Bimestre4 As String = "Bimestre_4"
            Public Const Bimestre5 As String = "Bimestre_5"
            Public Const Bimestre6 As String = "Bimestre_6"
            Public Const Tipo As String = "Tipo"
            Public Const Empresa As String = "clave_empresa"
            Public Const Clave_SAT As String = "clave_sat"
        End Class

        Public Property Id As Integer
        Public Property ClaveTrabajador As String
        Public Property Ano As Double
        ''' <summary>
        ''' Detalle starts as Nothing, so a list must be assigned before rows are added; each item
        ''' carries its own concept key and six bimestre amounts.
        ''' </summary>
        Public Property Detalle As List(Of CLS_AcomuladosBimestralDETInfo)
#End Region

    End Class

    ''' <summary>
    ''' One concept's six bimestre amounts within a bimestral header, stored under coded columns
    ''' num202 through num207 in period order.
    ''' </summary>
    Public Class CLS_AcomuladosBimestralDETInfo

#Region "Propiedades y tipos"
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            ''' <summary>
            ''' The concept key is the only field that tells detail rows of the same header apart.
            ''' </summary>
            Public Const ClaveConsepto As String = "cve211"
            Public Const Bimestre1 As String = "num202"
            Public Const Bimestre2 As String = "num203"
            Public Const Bimestre3 As String = "num204"
            Public Const Bimestre4 As String = "num205"
            Public Const Bimestre5 As String = "num206"
            Public Const Bimestre6 As String = "num207"
        End Class

        Public Property Id As Integer
        Public Property ClaveConsepto As String
        Public Property Bimestre1 As Double
        Public Property Bimestre2 As Double
        Public Property Bimestre3 As Double
        Public Property Bimestre4 As Double
        Public Property Bimestre5 As Double
        Public Property Bimestre6 As Double
#End Region

    End Class


#End Region

#Region "Acumulados Anuales"

    ''' <summary>
    ''' Header for annual accumulations, shaped like the bimestral header but with a Detalle list of
    ''' annual detail rows.
    ''' </summary>
    Public Class CLS_AcumuladosAnualInfo
#Region "Propiedades y tipos"

        ''' <summary>
        ''' Beside the header columns these names cover the annual, Ptu, Aguinaldo, Finiquito,
        ''' ESPECIAL and FondoAhorro amounts plus company, type and SAT key, none of which is a
        ''' property of this class.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
            Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
            Public Const Ano As String = "ANIO"
            Public Const Anual As String = "Anual"
            Public Const PTU As String = "Ptu"
            Public Const Aguinaldo As String = "Aguinaldo"
            Public Const Finiquito As String = "Finiquito"
            Public Const Especial As String = "ESPECIAL"
            Public Const Ahorro As String = "FondoAhorro"
            Public Const Empresa As String = "clave_empresa"
            Public Const TIPO As String = "Tipo"
            Public Const Clave_SAT As String = "clave_sat"

        End Class

        Public Property Id As Integer
        Public Property ClaveTrabajador As String
        Public Property Ano As Double
        ''' <summary>
        ''' As with the bimestral header, Detalle is Nothing until a list is assigned.
        ''' </summary>
        Public Property Detalle As List(Of CLS_AcumuladosAnualDETInfo)
#End Region

    End Class

    ''' <summary>
    ''' One concept's yearly figures split by kind of payment: the total plus PTU, Aguinaldo,
    ''' Finiquito and Especial amounts.
    ''' </summary>
    Public Class CLS_AcumuladosAnualDETInfo

#Region "Propiedades y tipos"
        ''' <summary>
        ''' Five amount columns map here, num209 through num213; the header's FondoAhorro name has
        ''' no counterpart among them.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveConcepto As String = "cve213"
            Public Const Anual As String = "num209"
            Public Const PTU As String = "num210"
            Public Const Aguinaldo As String = "num211"
            Public Const Finiquito As String = "num212"
            Public Const Especial As String = "num213"
        End Class

        Public Property Id As Integer
        Public Property ClaveConcepto As String
        Public Property Anual As Double
        Public Property PTU As Double
        Public Property Aguinaldo As Double
        Public Property Finiquito As Double
        Public Property Especial As Double

#End Region

    End Class

#End Region

#Region "Acumulados Mensuales"

    ''' <summary>
    ''' One concept's twelve monthly amounts together with its description, which none of the
    ''' bimestral or annual detail rows carry.
    ''' </summary>
    Public Class CLS_AcumuladosMensualDETInfo

#Region "Propiedades y tipos"
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            ''' <summary>
            ''' Month columns follow in calendar order, num189 for Enero through num200 for
            ''' Diciembre.
            ''' </summary>
            Public Const ClaveConcepto As String = "cve209"
            Public Const Descripcion As String = "txt562"
            Public Const Enero As String = "num189"
            Public Const Febrero As String = "num190"
            Public Const Marzo As String = "num191"
            Public Const Abril As String = "num192"
            Public Const Mayo As String = "num193"
            Public Const Junio As String = "num194"
            Public Const Julio As String = "num195"
            Public Const Agosto As String = "num196"
            Public Const Septiembre As String = "num197"
            Public Const Octubre As String = "num198"
            Public Const Noviembre As String = "num199"
            Public Const Diciembre As String = "num200"
        End Class

        Public Property Id As Integer
        Public Property ClaveConcepto As String
        Public Property Descripcion As String
        Public Property Enero As Double
        Public Property Febrero As Double
        Public Property Marzo As Double
        Public Property Abril As Double
        Public Property Mayo As Double
        Public Property Junio As Double
        Public Property Julio As Double
        Public Property Agosto As Double
        Public Property Septiembre As Double
        Public Property Octubre As Double
        Public Property Noviembre As Double
        Public Property Diciembre As Double

#End Region

    End Class

#End Region

End Namespace
