' Models worker absences as a header, CLS_AusentismoTrabajadorInfo, holding the worker's names and
' keys, plus a Detalle list of CLS_AusentismoTrabajadorDETInfo entries. Each class carries its own
' nested FieldNames with one string per property under the same identifier. Both map Id to
' Num_Doc, so refer to the names through the right class, since an unqualified FieldNames.Id reads
' the same in each.
Option Strict On
Imports Gallalin.Minetra.Conta.Data.Framework
Imports System.Data.SqlClient
Imports Gallalin.Minetra.Conta.Core.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework


Namespace EntityObjects
    ''' <summary>
    ''' A single absence entry: Fecha and FechaFinal dates, the type and cause keys with their
    ''' descriptions, a Double Tiempo, a branch key, and Anticipadas, Periodo and an integer Idinca.
    ''' </summary>
    Public Class CLS_AusentismoTrabajadorDETInfo
        Public Property Id As Integer
        Public Property Fecha As Date
        Public Property TipoAusentismo As String
        Public Property CausaAusentismo As String
        Public Property Tiempo As Double
        Public Property DescripcionAusentismo As String
        Public Property DescripcionCausa As String
        Public Property FechaFinal As Date
        Public Property ClaveRama As String
        Public Property Anticipadas As String
        Public Property Periodo As String
        Public Property Idinca As Integer
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Fecha As String = "fha194"
            Public Const TipoAusentismo As String = "cve147"
            Public Const CausaAusentismo As String = "cve148"
            Public Const Tiempo As String = "num106"
            Public Const DescripcionAusentismo As String = "txt195"
            Public Const DescripcionCausa As String = "txt196"
            Public Const FechaFinal As String = "fha326"
            Public Const ClaveRama As String = "cve356"
            ''' <summary>
            ''' These last three names are plain lower-case words, unlike the coded names above
            ''' them.
            ''' </summary>
            Public Const Anticipadas As String = "anticipadas"
            Public Const Periodo As String = "periodo"
            Public Const Idinca As String = "idinca"

        End Class
    End Class

    Public Class CLS_AusentismoTrabajadorInfo
        Public Property Id As Integer
        Public Property Paterno As String
        Public Property Materno As String
        Public Property Nombre As String
        Public Property ClaveTrabajador As String
        Public Property ClaveEmpresa As String
        Public Property Detalle As List(Of CLS_AusentismoTrabajadorDETInfo)


        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Paterno As String = "txt191"
            Public Const Materno As String = "txt192"
            Public Const Nombre As String = "txt193"
            Public Const ClaveTrabajador As String = "cve146"
            Public Const ClaveEmpresa As String = "clave_empresa"
        End Class
    End Class
End Namespace
