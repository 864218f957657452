Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Documentos varios de CAPTURAS (la usa NC550010, clave 55):
''' el archivo y la impresora de un tipo de documento del catálogo (CLS_GENERAL.GetPropiedadesDocumento) y los
''' trabajadores que se imprimen, que el reporte lee de dbTRABAJADORES_CONTRATO por usuario, con los datos de horario,
''' días y fecha de baja que captura la pantalla. Los contratos por trabajador son la CLS_CONTRATOS de 005/015.
''' </summary>
Public Class CLS_CONTRATOS

    Public Property HraTrabajador As String = ""
    Public Property HraComida As String = ""
    Public Property DiasComida As String = ""
    Public Property DiasDescanso As String = ""
    Public Property fechabaja As Date = Date.Today
    Public Property ForzarFecha As String = "NO"

    ''' <summary>Ruta del reporte del tipo de documento; vacía si el tipo no está en el catálogo.</summary>
    Public Shared Function TomaArchivoDocumento(ByVal TipoDocumento As String) As String
        Return TomaPropiedadDocumento(TipoDocumento, "A")
    End Function

    ''' <summary>
    ''' Propiedad del tipo de documento: "A" archivo del reporte, "D" si imprime en la impresora predeterminada
    ''' (SI/NO), "R" impresora que se usa cuando no.
    ''' </summary>
    Public Shared Function TomaPropiedadDocumento(ByVal TipoDocumento As String, ByVal Propiedad As String) As String
        Dim dtPROPIEDADES As DataTable = CLS_GENERAL.GetPropiedadesDocumento(TipoDocumento)
        If dtPROPIEDADES Is Nothing OrElse dtPROPIEDADES.Rows.Count = 0 Then Return ""
        Select Case Propiedad
            Case "D" : Return Trim(dtPROPIEDADES.Rows(0)("IMP_DEFAULT"))
            Case "R" : Return Trim(dtPROPIEDADES.Rows(0)("IMP_RUTA"))
            Case Else : Return Trim(dtPROPIEDADES.Rows(0)("ARCHIVO"))
        End Select
    End Function

    ''' <summary>
    ''' Agrega al trabajador a los que imprime el usuario con el tipo de documento; Limpia "S" borra antes los que
    ''' el usuario tenía cargados (la pantalla lo manda con el primero de la lista).
    ''' </summary>
    Public Shared Sub CargaTrabajadoresContrato(ByVal ClaveTrabajador As String, ByVal IdContrato As Integer, ByVal Limpia As String, ByVal TipoDocumento As String)
        Try
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand("sp_CON_CargaTrabajadoresContrato_", cn)
                cn.Open()
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = 30000
                cmd.Parameters.AddWithValue("@USUARIO", gUSUARIO.Login.Trim)
                cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                cmd.Parameters.AddWithValue("@ID_CONTRATO", IdContrato)
                cmd.Parameters.AddWithValue("@LIMPIA", Limpia.Trim)
                cmd.Parameters.AddWithValue("@TIPO_DOCUMENTO", TipoDocumento.Trim)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MessageBox.Show("CLS_CONTRATOS.CargaTrabajadoresContrato : " & ex.Message)
        End Try
    End Sub

    ''' <summary>Pone el horario, los días y la fecha de baja capturados a los trabajadores que cargó el usuario.</summary>
    Public Sub DocumentosActualizaPropiedades()
        Try
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand("sp_CON_DocumentosActualizaPropiedades_", cn)
                cn.Open()
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = 30000
                cmd.Parameters.AddWithValue("@USUARIO", gUSUARIO.Login.Trim)
                cmd.Parameters.AddWithValue("@HORARIO", HraTrabajador.Trim)
                cmd.Parameters.AddWithValue("@HORARIO_COMIDA", HraComida.Trim)
                cmd.Parameters.AddWithValue("@DIAS_COMIDA", DiasComida.Trim)
                cmd.Parameters.AddWithValue("@DIAS_DESCANSO", DiasDescanso.Trim)
                cmd.Parameters.AddWithValue("@FECHA_BAJA", fechabaja.Date)
                cmd.Parameters.AddWithValue("@FORZAR_FECHA", ForzarFecha.Trim)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MessageBox.Show("CLS_CONTRATOS.DocumentosActualizaPropiedades : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
