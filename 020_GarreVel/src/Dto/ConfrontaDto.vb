' GarreVel.Dto: la versión 042 de CLS_AcumuladosMensualBAL (ConfrontaInvertvsNominaList) convierte con ConvertTo/getObject
' las filas de CLS_AcumuladosMensualDAL.ConfrontaInvertvsNomina en estas clases; cada propiedad se llama como la columna
' que la llena (getObject compara sin distinguir mayúsculas) y los importes son Nullable porque getObject les quita "$" y ",".
Namespace Dto

    ''' <summary>
    ''' Una fila de la confronta por clave SAT (BySat = True): gravado, exento e importe de lo importado (NORBERIA)
    ''' y de la nómina, con la diferencia de importes, el nombre del trabajador y el total de trabajadores (tottrab).
    ''' </summary>
    Public Class ConfrontaSATDto
        Public Property CLAVE_TRABAJADOR As String
        Public Property CLAVE_CONCEPTO As String
        Public Property DESCRIPCION As String
        Public Property TIPO As String
        Public Property GRAVADO_NORBERIA As Decimal?
        Public Property EXENTO_NORBERIA As Decimal?
        Public Property IMPORTE_NORBERIA As Decimal?
        Public Property GRAVADO_NOMINA As Decimal?
        Public Property EXENTO_NOMINA As Decimal?
        Public Property IMPORTE_NOMINA As Decimal?
        Public Property DIFERENCIA As Decimal?
        Public Property Nombre As String
        Public Property tottrab As Decimal?
    End Class

    ''' <summary>
    ''' Una fila de la confronta por concepto de nómina (BySat = False): importe importado (NORBERIA), importe de la
    ''' nómina, diferencia, y en NOEXISTEEN "N"/"I" cuando el concepto falta en uno de los dos lados.
    ''' </summary>
    Public Class ConfrontaNominaDto
        Public Property CLAVE_TRABAJADOR As String
        Public Property CLAVE_CONCEPTO As String
        Public Property txt79 As String
        Public Property NORBERIA As Decimal?
        Public Property NOMINA As Decimal?
        Public Property DIFERENCIA As Decimal?
        Public Property TIPO As String
        Public Property NOEXISTEEN As String
        Public Property Nombre As String
        Public Property tottrab As Decimal?
    End Class

End Namespace
