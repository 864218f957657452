' Keeps the clock service settings as one row of dbRELOJSERVICIO, using the base data layer's
' ExecuteDatatable and ExecuteNonQuery. Loading copies the lowest-ID row onto a new entity, and
' saving deletes all rows before inserting one, so after a successful save the table holds exactly
' that row.
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace Data

    ''' <summary>
    ''' Stored settings of the clock service (RelojServiceConfiguracionBusinessObject
    ''' calls it): one row in dbRELOJSERVICIO. With no row stored, Load gives the entity's own defaults.
    ''' </summary>
    Public Class RelojServiceConfiguracionDataObject
        Inherits CLS_BaseDataLayer

        Public Function LoadConfigurationService() As RelojServiceConfiguracionEntityObject
            Dim Info As New RelojServiceConfiguracionEntityObject
            ' With several rows stored the lowest ID wins; with none, the entity comes back as
            ' constructed.
            Dim dt As DataTable = ExecuteDatatable("select top 1 * from dbRELOJSERVICIO order by ID", Nothing, Nothing)
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.Rows(0)
                ' ToString turns a null text column into an empty string; INTERVALO and
                ' BORRAR_CHECADAS are assigned without that step, so they depend on the column
                ' holding a value the property type accepts.
                Info.DeviceId = dr("DEVICE_ID").ToString
                Info.DeviceDescription = dr("DEVICE_DESCRIPCION").ToString
                Info.DeviceIP = dr("DEVICE_IP").ToString
                Info.DevicePort = dr("DEVICE_PUERTO").ToString
                Info.DeviceType = dr("DEVICE_TIPO").ToString
                Info.StationName = dr("ESTACION").ToString
                Info.Version = dr("VERSION").ToString
                Info.TimerInteval = dr("INTERVALO")
                Info.WebServiceURL = dr("WEBSERVICE_URL").ToString
                Info.BackupFileDirectory = dr("DIR_RESPALDO").ToString
                Info.AttendanceFileDirectory = dr("DIR_CHECADAS").ToString
                Info.ClearAttendanceLogs = dr("BORRAR_CHECADAS")
            End If
            Return Info
        End Function

        ''' <summary>Replaces the stored row with these settings. Rows written.</summary>
        Public Function SaveConfigurationService(ByVal Info As RelojServiceConfiguracionEntityObject) As Integer
            ' Delete and insert are two separate calls; if the insert then fails, no row remains
            ' and LoadConfigurationService returns the entity's defaults.
            ExecuteNonQuery("delete from dbRELOJSERVICIO", Nothing, Nothing)
            ' Names and values are paired by position, so a new column needs entries at the same
            ' index in both arrays as well as in the column and values lists; the delete's count
            ' is not part of the result.
            Return ExecuteNonQuery("insert into dbRELOJSERVICIO (DEVICE_ID, DEVICE_DESCRIPCION, DEVICE_IP, DEVICE_PUERTO, DEVICE_TIPO, ESTACION, VERSION, INTERVALO, WEBSERVICE_URL, DIR_RESPALDO, DIR_CHECADAS, BORRAR_CHECADAS) " &
                                   "values (@DEVICE_ID, @DEVICE_DESCRIPCION, @DEVICE_IP, @DEVICE_PUERTO, @DEVICE_TIPO, @ESTACION, @VERSION, @INTERVALO, @WEBSERVICE_URL, @DIR_RESPALDO, @DIR_CHECADAS, @BORRAR_CHECADAS)",
                                   New String() {"@DEVICE_ID", "@DEVICE_DESCRIPCION", "@DEVICE_IP", "@DEVICE_PUERTO", "@DEVICE_TIPO", "@ESTACION", "@VERSION", "@INTERVALO", "@WEBSERVICE_URL", "@DIR_RESPALDO", "@DIR_CHECADAS", "@BORRAR_CHECADAS"},
                                   New Object() {Info.DeviceId, Info.DeviceDescription, Info.DeviceIP, Info.DevicePort, Info.DeviceType, Info.StationName, Info.Version, Info.TimerInteval, Info.WebServiceURL, Info.BackupFileDirectory, Info.AttendanceFileDirectory, Info.ClearAttendanceLogs})
        End Function

    End Class

End Namespace
