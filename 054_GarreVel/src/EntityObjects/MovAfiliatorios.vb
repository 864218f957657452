' Models a worker's affiliation movements as a header with detail rows. CLS_MovAfiliatoriosInfo
' holds the worker key, name parts and company key, and its Detalle list holds
' CLS_MovAfiliatoriosDETInfo rows. Each row is one dated movement with its wage amounts, period
' and batch data. Each class's nested FieldNames gives the column name for every scalar property.
Imports GarreVel.Listas
Imports Procesos.ProcesosClass
Imports MinetraDAL.DAC
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_MovAfiliatoriosDETInfo
    Public Property Id As Integer
    Public Property Fecha As Date
    Public Property FechaIMSS As Date
    Public Property Movimiento As String
    Public Property Baja As String
    Public Property DescripcionBaja As String
    Public Property Diario As Double
    Public Property Variable As Double
    Public Property Integrado As Double
    Public Property IntegradoReal As Double
    Public Property DiarioIntegradoInfonavit As Double
    Public Property Periodo As String
    Public Property ClasificacionBaja As String
    Public Property TipoMovimiento As String
    ''' <summary>
    ''' Apart from Id, TipoSueldo is the only Integer in the detail row, while the wage amounts
    ''' above it are Double.
    ''' </summary>
    Public Property TipoSueldo As Integer
    Public Property RegPat As String
    Public Property GEN_IDSE As String
    Public Property Lote As String
    ''' <summary>
    ''' FechaLote is a String, unlike the Date-typed Fecha and FechaIMSS, so a batch date must be
    ''' parsed before any date arithmetic.
    ''' </summary>
    Public Property FechaLote As String

    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Fecha = "fha188"
        Public Const FechaIMSS = "fha189"
        Public Const Movimiento = "cve144"
        Public Const Baja = "cve145"
        Public Const DescripcionBaja = "txt190"
        Public Const Diario = "num102"
        Public Const Variable = "num103"
        Public Const Integrado = "num104"
        Public Const IntegradoReal = "num105" 'Integrado Real
        Public Const DiarioIntegradoInfonavit = "num272"
        Public Const Periodo = "cve347"
        Public Const ClasificacionBaja = "cve352"
        Public Const TipoMovimiento = "cve355"
        ''' <summary>
        ''' The last five constants use readable names rather than the numbered pattern of the
        ''' others, so they match columns by these exact strings.
        ''' </summary>
        Public Const TipoSueldo = "tipo_sueldo"
        Public Const RegPat = "reg_pat"
        Public Const GEN_IDSE = "GEN_IDSE"
        Public Const Lote = "LOTE"
        Public Const FechaLote = "FECHA_LOTE"
    End Class
End Class
Public Class CLS_MovAfiliatoriosInfo
    Public Property Id As Integer
    Public Property Nombre As String
    Public Property ClaveTrabajador As String
    Public Property ApellidoPaterno As String
    Public Property ApellidoMaterno As String
    Public Property ClaveEmpresa As String
    ''' <summary>
    ''' Detalle defaults to Nothing and has no FieldNames entry, so detail rows are filled
    ''' separately from the header columns.
    ''' </summary>
    Public Property Detalle As List(Of CLS_MovAfiliatoriosDETInfo)

    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Nombre = "txt170"
        Public Const ClaveTrabajador = "cve139"
        Public Const ApellidoPaterno = "txt230"
        Public Const ApellidoMaterno = "txt231"
        Public Const ClaveEmpresa = "clave_empresa"
    End Class

End Class
End Namespace
