' Clase de ReciboNETCore: la bitácora de importación de recibos (una fila por archivo
' importado a eRecibos) que llaman los importadores de layouts (Interfaces).
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer

Namespace BusinessLayer
    ''' <summary>
    ''' Reserva, crea, lee y guarda las filas de la bitácora (libro Bitacora) a través de CLS_BitacoraDAL.
    ''' </summary>
    Public Class CLS_BitacoraBAL

        Private m_BitacoraDAL As New CLS_BitacoraDAL

        ''' <summary>El número que tendrá la siguiente fila de la bitácora.</summary>
        ''' <summary>El libro Bitacora: un renglón por archivo importado a eRecibos y lo que se generó de él.</summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Return LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure.Create(AssemblyName, CLS_BitacoraDAL.BookName, CLS_BitacoraDAL.BookName, CLS_BitacoraDAL.BookName & "_DET", "1.0.0.0", New String(,) {
                {CLS_BitacoraInfo.DataBaseFieldName.NombreArchivo, "TEXTO", "E"}, {CLS_BitacoraInfo.DataBaseFieldName.FechaImportacion, "FECHA", "E"},
                {CLS_BitacoraInfo.DataBaseFieldName.FechaGeneracion, "FECHA", "E"}, {CLS_BitacoraInfo.DataBaseFieldName.NumRegistros, "NUMERO", "E"},
                {CLS_BitacoraInfo.DataBaseFieldName.NumRecibos, "NUMERO", "E"}, {CLS_BitacoraInfo.DataBaseFieldName.NumRecinosGenerados, "NUMERO", "E"},
                {CLS_BitacoraInfo.DataBaseFieldName.Completo, "SINO", "E"}, {CLS_BitacoraInfo.DataBaseFieldName.Descripcion, "TEXTO", "E"},
                {CLS_BitacoraInfo.DataBaseFieldName.HasError, "SINO", "E"}})
        End Function

        Public Function GetNextIdBitacora() As Integer
            Return m_BitacoraDAL.GetNextId()
        End Function

        Public Function GetentityObject(ByVal Id As Integer) As CLS_BitacoraInfo
            Return m_BitacoraDAL.GetentityObject(Id)
        End Function

        ''' <summary>
        ''' Registra la importación del archivo FileName cuyas filas son Tabla: NumRegistros es el número de filas y
        ''' NumRecibos el de recibos distintos (ClaveNomina, o NumEmpleado si no hay ClaveNomina); HasError si alguna
        ''' fila trae un ErrorMessage distinto de "OK". Devuelve el número de la fila creada.
        ''' </summary>
        Public Function Save(ByVal Tabla As DataTable, ByVal FileName As String) As Integer
            Dim Info As New CLS_BitacoraInfo With {
                .NombreArchivo = FileName,
                .FechaImportacion = Date.Now,
                .NumRegistros = If(Tabla Is Nothing, 0, Tabla.Rows.Count)}
            If Tabla IsNot Nothing Then
                Dim Columna As String = If(Tabla.Columns.Contains("ClaveNomina"), "ClaveNomina", If(Tabla.Columns.Contains("NumEmpleado"), "NumEmpleado", String.Empty))
                Dim Recibos As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each Fila As DataRow In Tabla.Rows
                    Recibos.Add(If(Columna = String.Empty, CStr(Recibos.Count), Convert.ToString(Fila(Columna)).Trim))
                    If Tabla.Columns.Contains("ErrorMessage") AndAlso Not IsDBNull(Fila("ErrorMessage")) Then
                        Dim Mensaje As String = CStr(Fila("ErrorMessage")).Trim
                        If Mensaje <> String.Empty AndAlso Not Mensaje.Equals("OK", StringComparison.OrdinalIgnoreCase) Then Info.HasError = True
                    End If
                Next
                Info.NumRecibos = Recibos.Count
            End If
            Return m_BitacoraDAL.Insert(Info)
        End Function

        ''' <summary>Guarda la fila Info (la crea si aún no tiene número) y devuelve su número.</summary>
        Public Function Save(ByVal Info As CLS_BitacoraInfo) As Integer
            If Info.Id > 0 AndAlso m_BitacoraDAL.Update(Info) > 0 Then Return Info.Id
            Return m_BitacoraDAL.Insert(Info)
        End Function

    End Class
End Namespace
