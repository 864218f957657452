''' <summary>
''' A worker as the clock sees him: filled by CLS_RelojDataObject.GetTrabajadoresActivos
''' and CLS_TrabajadorDataObject.GetTrabajador, or by the punch loaders (030, HandPunchBusinessObject) with Clave,
''' ClaveCompania and ClaveTurno only. 014's LORVAVEX.ESPIRIT.Layers.Interfases.CLS_TrabajadorInfo is another, empty class.
''' </summary>
Public Class CLS_TrabajadorInfo

    Public Property Clave As String = ""
    Public Property Nombre As String = ""
    Public Property Paterno As String = ""
    Public Property Materno As String = ""
    Public Property FechaIngreso As DateTime = Date.MinValue
    Public Property FechaNacimiento As DateTime = Date.MinValue
    Public Property TipoContratacion As String = ""
    Public Property ClaveCompania As String = ""
    Public Property ClaveSucursal As String = ""
    Public Property ClaveDepartamento As String = ""
    Public Property ClavePuesto As String = ""
    Public Property ClaveTurno As String = ""
    ''' <summary>Photo bytes (dbENC77.FOTO); Nothing when there is none.</summary>
    Public Property Imagen As Byte()
    Public Property Activo As Boolean

End Class
