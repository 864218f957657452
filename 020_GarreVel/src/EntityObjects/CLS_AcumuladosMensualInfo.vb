' Holds a worker's yearly accumulated figures as a header object with a list of detail records in
' Detalle, and keeps name strings in the nested FieldNames class. FieldNames lists more names than
' the header has properties, including one per month from Enero to Diciembre plus ClaveConcepto,
' Tipo and clave_sat, none of which has a matching property on this class.
Option Strict On
Imports Gallalin.Minetra.Conta.Data.Framework
Imports System.Data.SqlClient
Imports Gallalin.Minetra.Conta.Core.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework


Namespace EntityObjects
    Public Class CLS_AcumuladosMensualInfo
        Public Property Id As Integer
        Public Property ClaveTrabajador As String
        Public Property Ano As Double
        Public Property Detalle As List(Of CLS_AcumuladosMensualDETInfo)

        ''' <summary>
        ''' Only Id and ClaveTrabajador share an identifier with a header property; the constant for
        ''' the year is named Anio while the property is Ano.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
            Public Const ClaveEmpresa As String = "clave_empresa"
            Public Const Anio As String = "anio"
            Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
            Public Const TIPO As String = "Tipo"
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
            Public Const Clave_SAT As String = "clave_sat"
        End Class
    End Class
End Namespace
