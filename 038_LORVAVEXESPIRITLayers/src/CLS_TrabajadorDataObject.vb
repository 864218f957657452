' Reads worker records from dbENC77 through the inherited ExecuteDatatable call. It either maps
' one worker into a CLS_TrabajadorInfo or returns a joined DataTable of workers with their names,
' organisation keys and salary figures. Both methods build their SQL as literal text and pass
' Nothing for the other two ExecuteDatatable arguments.
Imports LORVAVEX.ESPIRIT.Layers.Entity

Partial Public Class CLS_TrabajadorDataObject
    Inherits CLS_BaseDataLayer

    ''' <summary>
    ''' Returns Nothing when the call yields no table or no rows. Otherwise it maps only the first
    ''' row, so if several rows share the key, the rest are ignored.
    ''' </summary>
    Public Function GetTrabajador(ByVal ClaveTrabajador As Integer) As CLS_TrabajadorInfo
        Dim oTrabajador As CLS_TrabajadorInfo = Nothing
        Try
            ' The Integer key is formatted straight into the SQL text, so 123 produces
            ' "...kdx.cve107)=123);". Only digits and a minus sign can reach the query this way.
            Dim sSQL = String.Format("select kdx.* from dbENC77 kdx where (convert(nvarchar(10), kdx.cve107)={0});", ClaveTrabajador)
            Dim oData As DataTable = ExecuteDatatable(sSQL, Nothing, Nothing)
            If Not oData Is Nothing Then
                If oData.Rows.Count > 0 Then
                    oTrabajador = New CLS_TrabajadorInfo()
                    oTrabajador.Clave = oData.Rows(0)("cve107")
                    oTrabajador.Paterno = oData.Rows(0)("txt91")
                    oTrabajador.Materno = oData.Rows(0)("txt92")
                    oTrabajador.Nombre = oData.Rows(0)("txt93")
                    oTrabajador.FechaIngreso = CDate(oData.Rows(0)("fha90"))
                    oTrabajador.FechaNacimiento = CDate(oData.Rows(0)("fha90"))
                    ' ClaveTurno is not read from the row; it is always set to a single space.
                    oTrabajador.ClaveTurno = " "
                    ' A DBNull photo leaves Imagen untouched; any other value is cast directly to
                    ' a byte array.
                    If oData.Rows(0)("FOTO") Is System.DBNull.Value Then
                    Else
                        oTrabajador.Imagen = CType(oData.Rows(0)("FOTO"), Byte())
                    End If
                    Dim sActivo As String = oData.Rows(0)("cve343")
                    ' Only the first character of cve343 is tested, in either case. "Si" or "s"
                    ' gives True, while "N" or an empty string gives False.
                    If Mid(sActivo, 1, 1) = "s" Or Mid(sActivo, 1, 1) = "S" Then
                        oTrabajador.Activo = True
                    Else
                        oTrabajador.Activo = False
                    End If
                End If
            End If
            Return oTrabajador
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetTrabajadoresActivosTable() As DataTable
        Try
            ' The inner joins keep only workers whose num76 and num75 match a NUM_DOC in dbENC76
            ' and dbENC73. In nombre_completo each part is trimmed and a NULL part becomes empty,
            ' so NULL, "B " and "C" give " B C".
            Dim sSQL = "select convert(nvarchar(10), kdx.cve107) as CLAVE_TRABAJADOR, rtrim(kdx.txt93) as nombre, rtrim(kdx.txt91) as paterno, rtrim(kdx.txt92) as materno, kdx.fha569 as fecha_alta, kdx.fha90 as fecha_ingreso, rtrim(kdx.cve340) as CLAVE_COMPANIA, rtrim(kdx.cve111) as CLAVE_SUCURSAL, rtrim(kdx.cve109) as CLAVE_DEPTO, rtrim(kdx.cve110) as CLAVE_PUESTO, rtrim(kdx.cve329) as TIPO_FACTOR, convert(numeric(18,4), kdx.num316) as factor_integracion, convert(numeric(18,2), kdx.num65) as sueldo_diario, convert(numeric(18,2), kdx.num66) as sueldo_variable, convert(numeric(18,2), kdx.num67) as sueldo_integrado, convert(numeric(18,2), kdx.num273) as sueldo_infonavit, rtrim(kdx.cve343) as vigente, (case when kdx.txt91 IS NOT NULL then RTRIM(kdx.txt91) else '' end) + ' ' + (case when kdx.txt92 IS NOT NULL then RTRIM(kdx.txt92) else '' end) + ' ' + (case when kdx.txt93 IS NOT NULL then RTRIM(kdx.txt93) else '' end) as nombre_completo, rtrim(rh.txt143) as sexo, rtrim(nom.txt123) as rfc, rtrim(nom.cve116) as tipo_nomina from dbENC77 kdx INNER JOIN dbENC76 rh on kdx.num76=rh.NUM_DOC INNER JOIN dbENC73 nom on kdx.num75=nom.NUM_DOC where (UPPER(kdx.cve343)='SI') or (UPPER(kdx.cve343)='S') and (kdx.NUM_DOC>0)"
            Dim oData = ExecuteDatatable(sSQL, Nothing, Nothing)
            Return oData
        Catch ex As Exception
            ' The original message is kept behind the method name, e.g.
            ' "GetTrabajadoresActivosTable: <message>".
            Throw New Exception(String.Format("GetTrabajadoresActivosTable: {0}", ex.Message))
        End Try
    End Function

End Class
