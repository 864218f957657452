' Four methods each load one row of worker data into this object's properties, keyed by Me.Clave.
' Each opens its own connection from gCONFIG.CONN_STRING_SIST, runs one stored procedure, fills a
' DataTable and copies the first row's columns into properties, putting a fixed default in place
' of each null. They share only the properties they write, so they can run in any order, but Clave
' must be set before any call. None of them has a Return, so each returns Nothing, and errors
' appear only in a message box.
Imports System.Data.SqlClient

Namespace ESPIRIT
    Partial Public Class CLS_TRABAJADOR


        ''' <summary>
        ''' Fills address, contact and personal properties. If the procedure returns no rows, every
        ''' property keeps whatever value it had before the call.
        ''' </summary>
        Public Function GetTrabajadorDatosRh()
            Dim tbl As New DataTable
            ' These locals start as Nothing, so if the constructor or cnn.Open throws, the Finally
            ' block skips disposing the command and adapter that were never created.
            Dim cnn As SqlConnection
            Dim cmdTmp As SqlCommand
            Dim adapter As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()

                cmdTmp = New SqlCommand
                cmdTmp.Connection = cnn
                ' CommandTimeout is in seconds, so this allows 30000 seconds before the command is
                ' abandoned.
                cmdTmp.CommandTimeout = 30000
                cmdTmp.CommandType = CommandType.StoredProcedure
                cmdTmp.CommandText = "sp_GRL_GetTrabajadorDatosRH_"
                cmdTmp.Parameters.Add("@CLAVE_TRABAJADOR", Me.Clave)

                adapter = New SqlDataAdapter(cmdTmp)
                ' The connection is already open, so Fill leaves it open and the Finally block
                ' must close it.
                adapter.Fill(tbl)

                ' tbl was created with New, so only the row count decides anything here. With zero
                ' rows, no property is assigned.
                If Not tbl Is Nothing Then
                    If tbl.Rows.Count > 0 Then
                        ' Only the first row is read; any further rows the procedure returns are
                        ' ignored.
                        Dim Row As DataRow = tbl.Rows(0)

                        ' IIf evaluates both branches, so Row("calle") is read even when it is
                        ' null, but the DBNull is then discarded and "" is assigned instead. The
                        ' Object result is converted to the property's type on assignment.
                        Me.Calle = IIf(Not IsDBNull(Row("calle")), Row("calle"), "")
                        Me.Colonia = IIf(Not IsDBNull(Row("colonia")), Row("colonia"), "")
                        Me.Numero = IIf(Not IsDBNull(Row("numero")), Row("numero"), "")
                        Me.Estado = IIf(Not IsDBNull(Row("estado")), Row("estado"), "")
                        Me.Poblacion = IIf(Not IsDBNull(Row("poblacion")), Row("poblacion"), "")
                        Me.Telefono1 = IIf(Not IsDBNull(Row("telefono")), Row("telefono"), "")
                        Me.Telefono2 = IIf(Not IsDBNull(Row("telefono2")), Row("telefono2"), "")
                        Me.Telefono3 = IIf(Not IsDBNull(Row("telefono3")), Row("telefono3"), "")

                        ' Unlike the text columns above, a null postal code becomes the number 0
                        ' rather than "".
                        Me.CP = IIf(Not IsDBNull(Row("cp")), Row("cp"), 0)

                        Me.Nacionalidad = IIf(Not IsDBNull(Row("nacionalidad")), Row("nacionalidad"), "")
                        Me.Escolaridad = IIf(Not IsDBNull(Row("escolaridad")), Row("escolaridad"), "")
                        Me.Carrera = IIf(Not IsDBNull(Row("carrera")), Row("carrera"), "")
                        Me.Sexo = IIf(Not IsDBNull(Row("sexo")), Row("sexo"), "")

                        ' A null birth date assigns Nothing, which becomes the default value of
                        ' the property's type.
                        Me.FechaNacimiento = IIf(Not IsDBNull(Row("fecha_nacimiento")), Row("fecha_nacimiento"), Nothing)

                        Me.LugarNacimiento = IIf(Not IsDBNull(Row("lugar_nacimiento")), Row("lugar_nacimiento"), "")
                        Me.EstadoCivil = IIf(Not IsDBNull(Row("estado_civil")), Row("estado_civil"), "")
                        Me.Padre = IIf(Not IsDBNull(Row("padre")), Row("padre"), "")
                        Me.Madre = IIf(Not IsDBNull(Row("madre")), Row("madre"), "")

                        Me.Localidad = IIf(Not IsDBNull(Row("localidad")), Row("localidad"), "")
                        ' A null institute key becomes the two-character text "00", not an empty
                        ' string.
                        Me.Cveinstituto = IIf(Not IsDBNull(Row("cve_instituto")), Row("cve_instituto"), "00")
                        Me.EstadoNivel = IIf(Not IsDBNull(Row("estadonivel")), Row("estadonivel"), 0)

                    End If
                End If
            Catch ex As Exception
                ' The exception is shown and swallowed. Properties assigned before the failing
                ' column keep their new values. For example, if the "cp" column is missing, Calle
                ' through Telefono3 are updated, while CP and every later property keep their old
                ' values.
                MessageBox.Show("GetTrabajadorDatosRh : " & ex.Message)
            Finally
                ' Close runs before the disposals. The Nothing checks cover a failure that happens
                ' before each object is created.
                If cnn IsNot Nothing Then cnn.Close()
                If adapter IsNot Nothing Then adapter.Dispose()
                ' Disposing the table loses nothing, because the needed values were already copied
                ' into properties.
                tbl.Dispose()
                If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
                If cnn IsNot Nothing Then cnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Reads a single TIENE_NOTAS value for the worker within the company in
        ''' Me._CLAVE_COMPANIA.
        ''' </summary>
        Public Function GetTrabajadorTieneNotas()
            Dim tbl As New DataTable
            Dim cnn As SqlConnection
            Dim cmdTmp As SqlCommand
            Dim adapter As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()

                cmdTmp = New SqlCommand
                cmdTmp.Connection = cnn
                cmdTmp.CommandTimeout = 30000
                cmdTmp.CommandType = CommandType.StoredProcedure
                cmdTmp.CommandText = "sp_GRL_GetTrabajadorTieneNotas_"
                cmdTmp.Parameters.Add("@CLAVE_TRABAJADOR", Me.Clave)
                ' The company key is trimmed before it is sent. If _CLAVE_COMPANIA is Nothing,
                ' Trim throws, and the Catch block reports the error before the procedure runs.
                cmdTmp.Parameters.Add("@CLAVE_COMPANIA", Me._CLAVE_COMPANIA.Trim)

                adapter = New SqlDataAdapter(cmdTmp)
                adapter.Fill(tbl)

                If Not tbl Is Nothing Then
                    If tbl.Rows.Count > 0 Then
                        Dim Row As DataRow = tbl.Rows(0)

                        ' A null value, or no row at all, leaves the outcome at 0 or at the
                        ' previous value respectively.
                        Me.Tiene_Notas = IIf(Not IsDBNull(Row("TIENE_NOTAS")), Row("TIENE_NOTAS"), 0)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("GetTrabajadorTieneNotas : " & ex.Message)
            Finally
                If cnn IsNot Nothing Then cnn.Close()
                If adapter IsNot Nothing Then adapter.Dispose()
                tbl.Dispose()
                If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
                If cnn IsNot Nothing Then cnn.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Fills payroll properties such as tax ID, payroll type, shift, bank details and payment
        ''' options.
        ''' </summary>
        Public Function GetTrabajadorDatosNomina()
            Dim tbl As New DataTable
            Dim cnn As SqlConnection
            Dim cmdTmp As SqlCommand
            Dim adapter As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()

                cmdTmp = New SqlCommand
                cmdTmp.Connection = cnn
                cmdTmp.CommandTimeout = 30000
                cmdTmp.CommandType = CommandType.StoredProcedure
                cmdTmp.CommandText = "sp_GRL_GetTrabajadorDatosNomina_"
                cmdTmp.Parameters.Add("@CLAVE_TRABAJADOR", Me.Clave)

                adapter = New SqlDataAdapter(cmdTmp)
                adapter.Fill(tbl)

                If Not tbl Is Nothing Then
                    If tbl.Rows.Count > 0 Then
                        Dim Row As DataRow = tbl.Rows(0)

                        Me.RFC = IIf(Not IsDBNull(Row("rfc")), Row("rfc"), "")

                        ' A null payroll type becomes the text "2", while the similar Regimen
                        ' default below is the number 2.
                        Me.ClaveTipoNomina = IIf(Not IsDBNull(Row("CLAVE_NOMINA")), Row("CLAVE_NOMINA"), "2")
                        Me.ClaveTurno = IIf(Not IsDBNull(Row("CLAVE_TURNO")), Row("CLAVE_TURNO"), "")

                        Me.CuentaBancaria = IIf(Not IsDBNull(Row("cuenta")), Row("cuenta"), "")
                        ' A null PTU becomes the text "NO", not "".
                        Me.PTU = IIf(Not IsDBNull(Row("ptu")), Row("ptu"), "NO")
                        ' A null union-dues flag becomes the Boolean False.
                        Me.CuotaSindical = IIf(Not IsDBNull(Row("cuota_sindical")), Row("cuota_sindical"), False)
                        Me.ControlInterno = IIf(Not IsDBNull(Row("control_interno")), Row("control_interno"), "")
                        Me.Descanso1 = IIf(Not IsDBNull(Row("descanso1")), Row("descanso1"), "")
                        Me.Descanso2 = IIf(Not IsDBNull(Row("descanso2")), Row("descanso2"), "")
                        Me.Comisiones = IIf(Not IsDBNull(Row("comisiones")), Row("comisiones"), "")
                        Me.TipoPago = IIf(Not IsDBNull(Row("tipo_pago")), Row("tipo_pago"), "")
                        Me.Clave_Banco = IIf(Not IsDBNull(Row("banco")), Row("banco"), "")
                        Me.Numero_Tarjeta = IIf(Not IsDBNull(Row("numero_tarjeta")), Row("numero_tarjeta"), "")
                        Me.DescTipoNomina = IIf(Not IsDBNull(Row("DescNomina")), Row("DescNomina"), "")
                        Me.CLABE = IIf(Not IsDBNull(Row("CLABE")), Row("CLABE"), "")
                        ' A null REGIMEN becomes the number 2.
                        Me.Regimen = IIf(Not IsDBNull(Row("REGIMEN")), Row("REGIMEN"), 2)
                        Me.TurnoActual = IIf(Not IsDBNull(Row("TURNO_ACTUAL")), Row("TURNO_ACTUAL"), "")
                        ' Only an exact "SI" gives True; any other text, or a null, gives False.
                        Me.AplicaPagoSubs = IIf(Not IsDBNull(Row("APLICA_SUBS")) AndAlso Row("APLICA_SUBS") = "SI", True, False)

                    End If
                End If
            Catch ex As Exception
                ' The same partial-update rule applies: properties before the failing column are
                ' already changed.
                MessageBox.Show("GetTrabajadorDatosNomina : " & ex.Message)
            Finally
                If cnn IsNot Nothing Then cnn.Close()
                If adapter IsNot Nothing Then adapter.Dispose()
                tbl.Dispose()
                If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
                If cnn IsNot Nothing Then cnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Fills social-security and housing-credit properties from the procedure
        ''' sp_GRL_GetTrabajadorDatosImss_.
        ''' </summary>
        Public Function GetTrabajadorDatosInfonavit()
            Dim tbl As New DataTable
            Dim cnn As SqlConnection
            Dim cmdTmp As SqlCommand
            Dim adapter As SqlDataAdapter

            Try
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()

                cmdTmp = New SqlCommand
                cmdTmp.Connection = cnn
                cmdTmp.CommandTimeout = 30000
                cmdTmp.CommandType = CommandType.StoredProcedure
                cmdTmp.CommandText = "sp_GRL_GetTrabajadorDatosImss_"
                cmdTmp.Parameters.Add("@CLAVE_TRABAJADOR", Me.Clave)

                adapter = New SqlDataAdapter(cmdTmp)
                adapter.Fill(tbl)

                If Not tbl Is Nothing Then
                    If tbl.Rows.Count > 0 Then
                        Dim Row As DataRow = tbl.Rows(0)

                        Me.Afiliacion = IIf(Not IsDBNull(Row("afiliacion")), Row("afiliacion"), "")
                        Me.Curp = IIf(Not IsDBNull(Row("curp")), Row("curp"), "")
                        Me.Afore = IIf(Not IsDBNull(Row("afore")), Row("afore"), "")
                        ' A null voluntary contribution becomes the number 0.
                        Me.AportacionVoluntaria = IIf(Not IsDBNull(Row("aportacion_adicional")), Row("aportacion_adicional"), 0)
                        Me.UnidadMedica = IIf(Not IsDBNull(Row("unidad_medica")), Row("unidad_medica"), "")
                        ' A null reduced-week value becomes the text "NO".
                        Me.SemanaReducida = IIf(Not IsDBNull(Row("semana_reducida")), Row("semana_reducida"), "NO")
                        Me.TipoContratacion = IIf(Not IsDBNull(Row("tipo_contratacion")), Row("tipo_contratacion"), "")
                        Me.FolioCredito = IIf(Not IsDBNull(Row("folio_credito")), Row("folio_credito"), "")
                        ' A null credit start date assigns Nothing, which becomes the default
                        ' value of the property's type.
                        Me.FechaIniciaCredito = IIf(Not IsDBNull(Row("fecha_inicio")), Row("fecha_inicio"), Nothing)
                        Me.ValorCredito = IIf(Not IsDBNull(Row("valor_credito")), Row("valor_credito"), 0)
                        Me.ValorBimestral = IIf(Not IsDBNull(Row("valor_bimestral")), Row("valor_bimestral"), 0)
                        Me.FechaOtorgamiento = IIf(Not IsDBNull(Row("fecha_otorgamiento")), Row("fecha_otorgamiento"), Nothing)
                        ' A null credit type becomes the number 0, not an empty string.
                        Me.TipoCredito = IIf(Not IsDBNull(Row("tipo_credito")), Row("tipo_credito"), 0)
                        ' A null working-day type becomes the text "MIXTA".
                        Me.TipoJornada = IIf(Not IsDBNull(Row("JORNADA")), Row("JORNADA"), "MIXTA")
                        ' A null movement type becomes the number 1.
                        Me.Tipo_mov_infonavit = IIf(Not IsDBNull(Row("TIPO_MOV")), Row("TIPO_MOV"), 1)

                    End If
                End If
            Catch ex As Exception
                ' The message prefix uses this method's name, not the stored procedure's name.
                MessageBox.Show("GetTrabajadorDatosInfonavit : " & ex.Message)
            Finally
                If cnn IsNot Nothing Then cnn.Close()
                If adapter IsNot Nothing Then adapter.Dispose()
                tbl.Dispose()
                If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
                ' Dispose follows Close; both are guarded in case the connection was never
                ' created.
                If cnn IsNot Nothing Then cnn.Dispose()
            End Try
        End Function
    End Class
End Namespace
