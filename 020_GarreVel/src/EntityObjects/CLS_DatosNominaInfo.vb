' Holds one record of per-document data as auto-properties, with a nested FieldNames class whose
' constants give the column name behind each property. Most members are strings, so values such as
' the account and card numbers keep their stored text, including any leading zeros.
Namespace EntityObjects
    Public Class CLS_DatosNominaInfo
        ''' <summary>
        ''' Id maps to "Num_Doc", the same column name as CLS_DatosExtrasInfo.FieldNames.Id, so both
        ''' classes read their Id from the same column.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const RFC As String = "txt123"
            Public Const PromComisiones As String = "txt124"
            Public Const CuentaBancaria As String = "txt125"
            Public Const ControlInterno As String = "txt126"
            Public Const Extra1 As String = "txt127"
            Public Const Extra2 As String = "txt128"
            Public Const Extra3 As String = "txt129"
            Public Const Descanso1 As String = "txt130"
            Public Const Descanso2 As String = "txt131"
            Public Const TipoNomina As String = "cve116"
            Public Const Turno As String = "cve117"
            Public Const TipoPago As String = "cve118"
            Public Const DerechosAPTU As String = "cve119"
            Public Const CuotaSindical As String = "cve120"
            Public Const Banco As String = "banco"
            Public Const NumeroTarjeta As String = "numero_tarjeta"
            ''' <summary>
            ''' The member name Clave differs from its column "CLABE", so a lookup by column must
            ''' use this constant rather than the property's name.
            ''' </summary>
            Public Const Clave As String = "CLABE"
            Public Const RegimenCont As String = "REGIMEN_CONT"
            Public Const TurnoActual As String = "TURNO_ACTUAL"
            Public Const Clave_Esquema As String = "Clave_Esquema"
        End Class

        ''' <summary>
        ''' String properties default to Nothing, not an empty string, so code reading a field that
        ''' was never assigned must allow for Nothing.
        ''' </summary>
        Public Property Id As Integer
        Public Property RFC As String
        Public Property PromComisiones As String
        Public Property CuentaBancaria As String
        Public Property ControlInterno As String
        Public Property Extra1 As String
        Public Property Extra2 As String
        Public Property Extra3 As String
        Public Property Descanso1 As String
        Public Property Descanso2 As String
        Public Property TipoNomina As String
        Public Property Turno As String
        Public Property TipoPago As String
        Public Property DerechosAPTU As String
        Public Property CuotaSindical As String
        Public Property Banco As String
        Public Property NumeroTarjeta As String
        Public Property Clave As String
        ''' <summary>
        ''' RegimenCont is the only Integer here besides Id, so its column value must convert to a
        ''' whole number. If unassigned, it reads 0.
        ''' </summary>
        Public Property RegimenCont As Integer
        Public Property TurnoActual As String
    End Class
End Namespace
