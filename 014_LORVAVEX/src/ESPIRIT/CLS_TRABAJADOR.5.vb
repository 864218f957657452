' Loads supplementary worker data from the system database into the current worker object, using
' one stored procedure per method. Each method opens its own connection from
' gCONFIG.CONN_STRING_SIST and passes the trimmed Me.Clave as the worker key. It fills a DataTable
' and copies only the first returned row into properties of Me, replacing database nulls with
' fixed defaults. Neither method returns a value, so results exist only as changes to the object,
' and Me.Clave must be set before either is called. Failures are shown in a message box and not
' rethrown.
Imports System.Data.SqlClient
Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

    ''' <summary>
    ''' Fills the worker's extra attributes: the payroll flag, emergency contact, blood type, up to
    ''' four beneficiaries with percentages, and document expiry dates.
    ''' </summary>
    Public Function GetTrabajadorDatosExtras()
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = cn
                ' CommandTimeout is measured in seconds, and both methods use the same value.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetTrabajadorDatosExtras_"
                .Parameters.Add("@CLAVE_TRABAJADOR", Me.Clave.Trim)
            End With
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            ' When no row matches, nothing is assigned and every property keeps the value it had
            ' before the call. The same holds in GetTrabajadorRequisitosContratacion.
            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                ' Unlike the other columns, a null here leaves CalcularNomina untouched instead of
                ' setting a default. The value is trimmed and upper-cased before the comparison,
                ' so " si " gives True, while "NO", "S" or an empty string give False.
                If Not IsDBNull(dr("calcular_nomina")) Then Me.CalcularNomina = IIf(UCase(Trim(dr("calcular_nomina"))) = "SI", True, False)
                ' IIf evaluates both branches before choosing, which does no harm here because
                ' reading a DBNull cell does not throw. The Object result is then converted to the
                ' property's type on assignment.
                Me.TarjetaSalud = IIf(Not IsDBNull(dr("tarjeta_salud")), dr("tarjeta_salud"), Nothing)
                ' Null defaults differ by column: "NO" for induction, empty strings for text, 0
                ' for numbers, and Nothing for dates, TarjetaSalud and Desplazado. As a result, a
                ' stored "NO", "" or 0 cannot be told apart from a missing value.
                Me.Induccion = IIf(Not IsDBNull(dr("induccion")), dr("induccion"), "NO")
                Me.Locker = IIf(Not IsDBNull(dr("locker")), dr("locker"), "")
                Me.Referencia = IIf(Not IsDBNull(dr("referencia")), dr("referencia"), "")
                Me.VencimientoFM3 = IIf(Not IsDBNull(dr("vencimiento_fm3")), dr("vencimiento_fm3"), Nothing)
                Me.LlamarAccidente = IIf(Not IsDBNull(dr("llamar_accidente")), dr("llamar_accidente"), "")
                Me.TelefonoAccidente = IIf(Not IsDBNull(dr("telefono_accidente")), dr("telefono_accidente"), "")
                Me.TipoSangre = IIf(Not IsDBNull(dr("tipo_sangre")), dr("tipo_sangre"), "")
                Me.Puntuacion = IIf(Not IsDBNull(dr("puntuacion")), dr("puntuacion"), 0)
                Me.Beneficiario1 = IIf(Not IsDBNull(dr("beneficiario1")), dr("beneficiario1"), "")
                Me.Porcentaje1 = IIf(Not IsDBNull(dr("porcentaje1")), dr("porcentaje1"), 0)
                Me.Beneficiario2 = IIf(Not IsDBNull(dr("beneficiario2")), dr("beneficiario2"), "")
                Me.Porcentaje2 = IIf(Not IsDBNull(dr("porcentaje2")), dr("porcentaje2"), 0)
                Me.Beneficiario3 = IIf(Not IsDBNull(dr("beneficiario3")), dr("beneficiario3"), "")
                Me.Porcentaje3 = IIf(Not IsDBNull(dr("porcentaje3")), dr("porcentaje3"), 0)
                Me.Beneficiario4 = IIf(Not IsDBNull(dr("beneficiario4")), dr("beneficiario4"), "")
                Me.Porcentaje4 = IIf(Not IsDBNull(dr("porcentaje4")), dr("porcentaje4"), 0)
                Me.VencimientoFM2 = IIf(Not IsDBNull(dr("vencimiento_fm2")), dr("vencimiento_fm2"), Nothing)
                Me.Desplazado = IIf(Not IsDBNull(dr("desplazado")), dr("desplazado"), Nothing)
                Me.OmiteCalculo = IIf(Not IsDBNull(dr("omite_calculo")), dr("omite_calculo"), 0)
                ' vig_tarjeta defaults to the string "0", not the number 0.
                Me.vig_tarjeta = IIf(Not IsDBNull(dr("vig_tarjeta")), dr("vig_tarjeta"), "0")
                Me.CorreoElectronico = IIf(Not IsDBNull(dr("correo_electronico")), dr("correo_electronico"), "")
            End If
        Catch ex As Exception
            ' Errors are only shown to the user, including a failed connection or a column name
            ' missing from the result. The caller gets no exception and may carry on with partly
            ' filled properties, because assignments made before the failing column are kept.
            MessageBox.Show("GetTrabajadorDatosExtras : " & ex.Message)
        Finally
            ' cn and cmd are still Nothing if the failure happened before they were created, which
            ' is why they are checked. dt is created at its declaration, so it needs no check.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads this worker's hiring-requirement status for the given company. The result holds one
    ''' value per required document, companion SINO columns for some documents, and a presence flag
    ''' for each scanned image. If claveempresa is Nothing, Trim throws, and the Catch below only
    ''' shows that error as a message.
    ''' </summary>
    Public Function GetTrabajadorRequisitosContratacion(claveempresa As String)
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetTrabajadorRequisitosContratacion_"
                .Parameters.Add("@CLAVE_TRABAJADOR", Me.Clave.Trim)
                .Parameters.Add("@CLAVE_EMPRESA", claveempresa.Trim)
            End With
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                ' Every document column maps null to Nothing, so callers must test for Nothing
                ' before using these properties.
                Me.DocActa = IIf(Not IsDBNull(dr("sp_acta")), dr("sp_acta"), Nothing)
                Me.DocComprobante = IIf(Not IsDBNull(dr("sp_comprobante")), dr("sp_comprobante"), Nothing)
                Me.DocCredencial = IIf(Not IsDBNull(dr("sp_credencial")), dr("sp_credencial"), Nothing)
                Me.DocConstancia = IIf(Not IsDBNull(dr("sp_constancia")), dr("sp_constancia"), Nothing)
                Me.DocImss = IIf(Not IsDBNull(dr("sp_imss")), dr("sp_imss"), Nothing)
                Me.DocFotos = IIf(Not IsDBNull(dr("sp_fotos")), dr("sp_fotos"), Nothing)
                Me.DocCurp = IIf(Not IsDBNull(dr("sp_curp")), dr("sp_curp"), Nothing)
                Me.DocRfc = IIf(Not IsDBNull(dr("sp_rfc")), dr("sp_rfc"), Nothing)
                Me.DocTarjeta = IIf(Not IsDBNull(dr("sp_tarjeta")), dr("sp_tarjeta"), Nothing)
                Me.SINODocTarjeta = IIf(Not IsDBNull(dr("sp_sinotarjeta")), dr("sp_sinotarjeta"), Nothing)
                Me.DocCroc = IIf(Not IsDBNull(dr("sp_croc")), dr("sp_croc"), Nothing)
                Me.SINODocCroc = IIf(Not IsDBNull(dr("sp_sinocroc")), dr("sp_sinocroc"), Nothing)
                Me.DocAntecedentes = IIf(Not IsDBNull(dr("sp_antecedentes")), dr("sp_antecedentes"), Nothing)
                Me.SINODocAntecedentes = IIf(Not IsDBNull(dr("sp_sinoantecedentes")), dr("sp_sinoantecedentes"), Nothing)
                Me.DocCartilla = IIf(Not IsDBNull(dr("sp_cartilla")), dr("sp_cartilla"), Nothing)
                Me.SINODocCartilla = IIf(Not IsDBNull(dr("sp_sinocartilla")), dr("sp_sinocartilla"), Nothing)
                Me.DocLicencia = IIf(Not IsDBNull(dr("sp_licencia")), dr("sp_licencia"), Nothing)
                Me.SINODocLicencia = IIf(Not IsDBNull(dr("sp_sinolicencia")), dr("sp_sinolicencia"), Nothing)
                Me.DocRetencion = IIf(Not IsDBNull(dr("sp_retencion")), dr("sp_retencion"), Nothing)
                Me.DocLaborales = IIf(Not IsDBNull(dr("sp_laborales")), dr("sp_laborales"), Nothing)
                Me.DocNogravidez = IIf(Not IsDBNull(dr("sp_nogravidez")), dr("sp_nogravidez"), Nothing)
                Me.SINONogravidez = IIf(Not IsDBNull(dr("sp_sinonogravidez")), dr("sp_sinonogravidez"), Nothing)
                Me.DocInduccion = IIf(Not IsDBNull(dr("sp_induccion")), dr("sp_induccion"), Nothing)
                Me.DocPoliza = IIf(Not IsDBNull(dr("sp_poliza")), dr("sp_poliza"), Nothing)
                ' Each image column becomes 1 when the row holds any non-null value and 0
                ' otherwise; the image content itself is not copied into the object. For example,
                ' a stored scan in img_Curp gives img_Curp = 1, and a null gives 0.
                Me.img_Acta = IIf(Not IsDBNull(dr("img_Acta")), 1, 0)
                Me.img_Comprobante_dom = IIf(Not IsDBNull(dr("img_Comprobante_dom")), 1, 0)
                Me.img_Cred_elector = IIf(Not IsDBNull(dr("img_Cred_elector")), 1, 0)
                Me.img_Cons_estudios = IIf(Not IsDBNull(dr("img_Cons_estudios")), 1, 0)
                Me.img_Imss = IIf(Not IsDBNull(dr("img_Imss")), 1, 0)
                Me.img_Curp = IIf(Not IsDBNull(dr("img_Curp")), 1, 0)
                Me.img_Rfc = IIf(Not IsDBNull(dr("img_Rfc")), 1, 0)
                Me.img_fotos = IIf(Not IsDBNull(dr("img_fotos")), 1, 0)
                Me.img_Retencion = IIf(Not IsDBNull(dr("img_Retencion")), 1, 0)
                Me.img_Laborales = IIf(Not IsDBNull(dr("img_Laborales")), 1, 0)
                Me.img_Induccion = IIf(Not IsDBNull(dr("img_Induccion")), 1, 0)
                Me.img_Poliza = IIf(Not IsDBNull(dr("img_Poliza")), 1, 0)
                Me.img_Tarjeta_salud = IIf(Not IsDBNull(dr("img_Tarjeta_salud")), 1, 0)
                Me.img_Croc = IIf(Not IsDBNull(dr("img_Croc")), 1, 0)
                Me.img_Antecedentes = IIf(Not IsDBNull(dr("img_Antecedentes")), 1, 0)
                Me.img_Cartilla = IIf(Not IsDBNull(dr("img_Cartilla")), 1, 0)
                Me.img_Licencia_manejo = IIf(Not IsDBNull(dr("img_Licencia_manejo")), 1, 0)
                Me.img_Nogravidez = IIf(Not IsDBNull(dr("img_Nogravidez")), 1, 0)
            End If
        Catch ex As Exception
            ' Errors are handled as in GetTrabajadorDatosExtras: the message is prefixed with the
            ' method name, shown, and not rethrown.
            MessageBox.Show("GetTrabajadorRequisitosContratacion : " & ex.Message)
        Finally
            ' Cleanup follows the same order and Nothing checks as the first method.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

End Class
End Namespace
