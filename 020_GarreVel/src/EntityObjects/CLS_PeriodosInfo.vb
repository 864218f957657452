' Describes one period record with auto-implemented properties: an integer key, start and end
' dates, year, month and bimester bounds kept as text, further text fields and a Double day count.
' The nested FieldNames class gives, under each property's own name, the storage column it maps
' to.
Namespace EntityObjects

    Public Class CLS_PeriodosInfo
#Region " Propiedades "

        Public Property Id() As Integer

        Public Property Descripcion() As String


        Public Property Status() As String

        ''' <summary>
        ''' Both dates are DateTime, so an object whose dates were never set holds
        ''' DateTime.MinValue, not Nothing.
        ''' </summary>
        Public Property FechaInicio() As DateTime

        Public Property FechaFinal() As DateTime


        ''' <summary>
        ''' Years, months and bimesters are strings, so comparing or adding them needs parsing
        ''' first; as text, "10" sorts before "9".
        ''' </summary>
        Public Property AnoInicio() As String

        Public Property AnoFinal() As String


        Public Property MesInicio() As String

        Public Property MesFinal() As String

        Public Property MesAcumulacion() As String

        Public Property BimestreInicio() As String

        Public Property BimestreFinal() As String


        Public Property Especial1() As String

        Public Property Especial2() As String


        Public Property Descanso1() As String


        Public Property Descanso2() As String


        Public Property TipoNomina() As String

        Public Property Periodo() As String

        ''' <summary>
        ''' Dias is the only numeric property besides Id and reads 0 when unset.
        ''' </summary>
        Public Property Dias() As Double
#End Region

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"

            Public Const Descripcion As String = "txt270"
            Public Const Status As String = "txt270"


            Public Const FechaInicio As String = "fha272"
            Public Const FechaFinal As String = "fha273"

            Public Const AnoInicio As String = "txt274"
            Public Const AnoFinal As String = "txt275"

            Public Const MesInicio As String = "txt276"
            Public Const MesFinal As String = "txt277"
            Public Const MesAcumulacion As String = "txt278"
            Public Const BimestreInicio As String = "txt279"
            Public Const BimestreFinal As String = "txt280"

            Public Const Especial1 As String = "txt281"
            Public Const Especial2 As String = "txt282"

            Public Const Descanso1 As String = "txt283"
            Public Const Descanso2 As String = "txt284"

            Public Const TipoNomina As String = "cve170"
            Public Const Periodo As String = "cve174"
            Public Const Dias As String = "num130"
        End Class


    End Class

End Namespace
