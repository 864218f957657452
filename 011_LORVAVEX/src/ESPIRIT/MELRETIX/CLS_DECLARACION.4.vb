' Writes a pipe-delimited annual declaration text file with one line per row returned by a stored
' procedure, optionally preceded by a header row of field descriptions. The single shared function
' opens the output file and runs the procedure with the year, day count, two flags and the company
' key. It then turns each returned row into one line by reading columns campo1 through campo134 in
' order, with a default for each DBNull. Two groups of columns are written only for some rows
' unless header mode is on, so outside that mode the line width can vary. Errors are reported in
' message boxes rather than propagated, and the Finally block closes the file and the connection.
Imports System.Data.SqlClient
Imports ProcLorvavex.VB.Utils
Imports ProcLorvavex.SQL.Utils
Imports Procnasa.Windows.Utils

Namespace ESPIRIT.MELRETIX
Partial Public Class CLS_DECLARACION



    ''' <summary>
    ''' Builds the file at path File, replacing any existing one. Anio, DiasAnual,
    ''' AsimiladosSalarios, PagoPatron and the trimmed CveEmpresa are passed to the stored
    ''' procedure. AsimiladosSalarios also decides whether the seven asimilados fields are written.
    ''' ProcedeEnca equal to "SI" turns on header mode: the header row, the leading worker key on
    ''' every line, and every optional field group on every line.
    ''' </summary>
    Public Shared Function GeneraArchivoMelretix2010(ByVal File As String, _
                                                  ByVal Anio As String, _
                                                  ByVal Zona As String, _
                                                  ByVal Entidad As String, _
                                                  ByVal Subcidio As Double, _
                                                  ByVal PagoPatron As Boolean, _
                                                  ByVal PagoSeparacion As Boolean, _
                                                  ByVal AsimiladosSalarios As Boolean, _
                                                  ByVal ClaveAsimilados As String, _
                                                  ByVal DiasAnual As Integer, _
                                                  ByVal ProcedeEnca As String, _
                                                  ByVal CveEmpresa As String) As Integer

        Dim Renglon As DataRow
        ' Receives the whole result set in memory before any data line is built, so every row is
        ' loaded before the first one is written.
        Dim dt As New DataTable
        Dim sqlda As SqlDataAdapter
        Dim sqlcmd As SqlCommand
        Dim sqlcnn As SqlConnection


        ' Rebuilt from empty for each result row. Every field is appended followed by a '|', so
        ' each data line ends with a trailing pipe, just like the header.
        Dim Linea As String
        Dim MyFileStream As System.IO.FileStream
        Dim MyStreamWriter As System.IO.StreamWriter

        ' Each local campoN holds the text of result column campo(N-1), which is also the (N-1)th
        ' field of the line. For example, campo4 reads column campo3, the RFC written as the third
        ' field. Keep this one-off pairing in mind when adding or moving fields.
        Dim campo4 As String 'RFC
        Dim campo5 As String 'CURP
        Dim campo6 As String 'APE_PAT
        Dim campo7 As String 'APE_MAT
        Dim campo8 As String 'NOMBRES
        Dim campo9 As String 'AREA_GEO_SAL_MIN

        Dim campo10 As String 'ind_calc_anual
        Dim campo11 As String 'tarifa_ejercicio
        Dim campo12 As String 'tarifa_actualizada
        Dim campo14 As String 'sindicalizado
        Dim campo15 As String 'asimilados
        Dim campo16 As String 'entidad_federativa

        Dim campo17 As String 'otros_patrones_RFC1
        Dim campo18 As String 'otros_patrones_RFC2
        Dim campo19 As String 'otros_patrones_RFC3
        Dim campo20 As String 'otros_patrones_RFC4
        Dim campo21 As String 'otros_patrones_RFC5
        Dim campo22 As String 'otros_patrones_RFC6
        Dim campo23 As String 'otros_patrones_RFC7
        Dim campo24 As String 'otros_patrones_RFC8
        Dim campo25 As String 'otros_patrones_RFC9
        Dim campo26 As String 'otros_patrones_RFC10
        Dim campo28 As String 'ind_aplic_calc_isr
        Dim Campo31 As String 'tipo_separa_vol
        Dim Campo32 As String 'asimilados_salarios
        Dim Campo33 As String 'pagos_patron


        Dim linea0 As String
        ' Descriptions for the header row, one per field. The letters run a to z, then aa to az,
        ' and so on. The letter at position k (a=1, ad=30, ed=134) labels the field read from
        ' result column campok, so the header names all 134 fields.
        Dim Campo_a As String = "Mes inicial"
        Dim campo_b As String = "Mes final"
        Dim campo_c As String = "Registro federal de contribuyentes"
        Dim campo_d As String = "Clave unica de registro de poblacion"
        Dim campo_e As String = "Apellido Paterno"
        Dim campo_f As String = "Apellido Materno"
        Dim campo_g As String = "Nombre(s)"
        Dim campo_h As String = "area geografica del salario minimo"
        Dim campo_i As String = "Indique si el patron realizo calculo anual"
        Dim campo_j As String = "Tarifa utilizada: del ejercicio que declara"
        Dim campo_k As String = "Tarifa utilizada: 1991 actualizada"
        Dim campo_l As String = "Proporcion del subsidio aplicada"
        Dim campo_m As String = "Indique si el trabajador es sindicalizado"
        Dim campo_n As String = "Si es asimilado a salarios, señale la clave correspondiente"
        Dim campo_o As String = "Clave de la Entidad Federativa donde presto sus servicios"
        Dim campo_p As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 1 del otro patron"
        Dim campo_q As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 2 del otro patron"
        Dim campo_r As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 3 del otro patron"
        Dim campo_s As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 4 del otro patron"
        Dim campo_t As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 5 del otro patron"
        Dim campo_u As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 6 del otro patron"
        Dim campo_v As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 7 del otro patron"
        Dim campo_w As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 8 del otro patron"
        Dim campo_x As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 9 del otro patron"
        Dim campo_y As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 10 del otro patron"
        Dim campo_z As String = "Monto de las aportaciones voluntarias efectuadas"
        Dim campo_aa As String = "Indique si el patron aplico el monto de las aportaciones voluntarias en el calculo del impuesto"
        Dim campo_ab As String = "Monto de las aportaciones voluntarias deducibles para trabajadores que realizaran su declaracion"
        Dim campo_ac As String = "Monto de las aportaciones voluntarias deducibles aplicadas por el patron"
        ' Label ad is field 30 (column campo30), whose trimmed value "1" decides per row whether
        ' the separation fields ag to ax are written. Labels ae and af are fields 31 and 32.
        Dim campo_ad As String = "B. Pagos por separacion"
        Dim campo_ae As String = "C. Asimilados a salarios (excepto fraccion I del Art. 110 de la LISR)"
        Dim campo_af As String = "D. Pagos del patron efectuados a sus trabajadores (incluyendo fraccion I del Art. 110 de la LISR)"
        ' Labels ag to ax describe the 18 separation-payment fields, read from columns campo33 to
        ' campo50.
        Dim campo_ag As String = "Ingresos totales por pago en parcialidades"
        Dim campo_ah As String = "Monto diario percibido por jubilaciones, pensiones o haberes de retiro en parcialidades"
        Dim campo_ai As String = "Cantidad que se hubiera percibido en el periodo de no haber pago unico por jubilaciones, pensiones o haberes de retiro en una sola exhibicion"
        Dim campo_aj As String = "Monto total del pago en una sola exhibicion"
        Dim campo_ak As String = "Numero de dias"
        Dim campo_al As String = "Ingresos exentos"
        Dim campo_am As String = "Ingresos gravables"
        Dim campo_an As String = "Ingresos acumulables"
        Dim campo_ao As String = "Ingresos no acumulables"
        Dim campo_ap As String = "Impuesto retenido"
        Dim campo_aq As String = "Monto total pagado de otros pagos por separacion"
        Dim campo_ar As String = "Numero de años de servicio del trabajador"
        Dim campo_as As String = "Ingresos exentos"
        Dim campo_at As String = "Ingresos gravados"
        Dim campo_au As String = "Ingresos acumulables (ultimo sueldo mensual ordinario)"
        Dim campo_av As String = "Impuesto correspondiente al ultimo sueldo mensual ordinario"
        Dim campo_aw As String = "Ingresos no acumulables"
        Dim campo_ax As String = "Impuesto retenido"
        ' Labels ay to be describe the seven asimilados fields, columns campo51 to campo57. From
        ' bf onward (columns campo58 to campo134) every field is written on every line.
        Dim campo_ay As String = "Ingresos asimilados a salarios"
        Dim campo_az As String = "Impuesto retenido durante el ejercicio"
        Dim campo_ba As String = "Indique si ejercio la opcion otorgada por el empleador para adquirir acciones o titulos valor"
        Dim campo_bb As String = "Valor de mercado de las acciones o titulos valor al ejercer la opcion"
        Dim campo_bc As String = "Precio establecido al otorgarse la opcion de ingresos en acciones o titulos valor"
        Dim campo_bd As String = "Ingreso Acumulable"
        Dim campo_be As String = "Impuesto retenido durante el ejercicio"
        Dim campo_bf As String = "Sueldos, salarios, rayas y jornales gravado"
        Dim campo_bg As String = "Sueldos, salarios, rayas y jornales exento"
        Dim campo_bh As String = "Gratificacion anual gravado"
        Dim campo_bi As String = "Gratificacion anual exento"
        Dim campo_bj As String = "Viaticos y gastos de viaje gravado"
        Dim campo_bk As String = "Viaticos y gastos de viaje exento"
        Dim campo_bl As String = "Tiempo extraordinario gravado"
        Dim campo_bm As String = "Tiempo extraordinario exento"
        Dim campo_bn As String = "Prima vacacional gravado"
        Dim campo_bo As String = "Prima vacacional exento"
        Dim campo_bp As String = "Prima dominical gravado"
        Dim campo_bq As String = "Prima dominical exento"
        Dim campo_br As String = "Participacion de los trabajadores en las utilidades (PTU) gravado"
        Dim campo_bs As String = "Participacion de los trabajadores en las utilidades (PTU) exento"
        Dim campo_bt As String = "Reembolso de gastos medicos, dentales y hospitalarios gravado"
        Dim campo_bu As String = "Reembolso de gastos medicos, dentales y hospitalarios exento"
        Dim campo_bv As String = "Fondo de ahorro gravado"
        Dim campo_bw As String = "Fondo de ahorro exento"
        Dim campo_bx As String = "Caja de ahorro gravado"
        Dim campo_by As String = "Caja de ahorro exento"
        Dim campo_bz As String = "Vales para despensa gravado"
        Dim campo_ca As String = "Vales para despensa exento"
        Dim campo_cb As String = "Ayuda para gastos de funeral gravado"
        Dim campo_cc As String = "Ayuda para gastos de funeral exento"
        Dim campo_cd As String = "Contribuciones a cargo del trabajador pagadas por el patron gravado"
        Dim campo_ce As String = "Contribuciones a cargo del trabajador pagadas por el patron exento"
        Dim campo_cf As String = "Premios por puntualidad gravado"
        Dim campo_cg As String = "Premios por puntualidad exento"
        Dim campo_ch As String = "Prima de seguro de vida gravado"
        Dim campo_ci As String = "Prima de seguro de vida exento"
        Dim campo_cj As String = "Seguro de gastos medicos mayores gravado"
        Dim campo_ck As String = "Seguro de gastos medicos mayores exento"
        Dim campo_cl As String = "Vales para restaurante gravado"
        Dim campo_cm As String = "Vales para restaurante exento"
        Dim campo_cn As String = "Vales para gasolina gravado"
        Dim campo_co As String = "Vales para gasolina exento"
        Dim campo_cp As String = "Vales para ropa gravado"
        Dim campo_cq As String = "Vales para ropa exento"
        Dim campo_cr As String = "Ayuda para renta gravado"
        Dim campo_cs As String = "Ayuda para renta exento"
        Dim campo_ct As String = "Ayuda para articulos escolares gravado"
        Dim campo_cu As String = "Ayuda para articulos escolares exento"
        Dim campo_cv As String = "Dotacion o ayuda para anteojos gravado"
        Dim campo_cw As String = "Dotacion o ayuda para anteojos exento"
        Dim campo_cx As String = "Ayuda para transporte gravado"
        Dim campo_cy As String = "Ayuda para transporte exento"
        Dim campo_cz As String = "Cuotas sindicales pagadas por el patron gravado"
        Dim campo_da As String = "Cuotas sindicales pagadas por el patron exento"
        Dim campo_db As String = "Subsidios por incapacidad gravado"
        Dim campo_dc As String = "Subsidios por incapacidad exento"
        Dim campo_dd As String = "Becas para trabajadores y/o sus hijos gravado"
        Dim campo_de As String = "Becas para trabajadores y/o sus hijos exento"
        Dim campo_df As String = "Pagos efectuados por otros empleadores (solo si el patron que declara realizo calculo anual) gravado"
        Dim campo_dg As String = "Pagos efectuados por otros empleadores (solo si el patron que declara realizo calculo anual) exento"
        Dim campo_dh As String = "Otros ingresos por salarios gravado"
        Dim campo_di As String = "Otros ingresos por salarios exento"
        Dim campo_dj As String = "Suma del ingreso GRAVADO por sueldos y salarios"
        Dim campo_dk As String = "Suma del ingreso EXENTO por sueldos y salarios"
        Dim campo_dl As String = "Impuesto retenido durante el ejercicio que declara"
        Dim campo_dm As String = "Impuesto retenido por otro(s) patron(es) durante el ejercicio que declara"
        Dim campo_dn As String = "Saldo a favor determinado en el ejercicio que declara, que el patron compensara durante el siguiente ejercicio o solicitara su devolucion"
        Dim campo_do As String = "Saldo a favor del ejercicio anterior no compensado durante el ejercicio que declara"
        Dim campo_dp As String = "Suma de las cantidades que por concepto de credito al salario le correspondio al trabajador"
        Dim campo_dq As String = "Credito al salario entregado en efectivo al trabajador durante el ejercicio que declara"
        Dim campo_dr As String = "Monto total de ingresos obtenidos por concepto de prestaciones de prevision social"
        Dim campo_ds As String = "Suma de ingresos exentos por concepto de prestaciones de prevision social"
        Dim campo_dt As String = "Suma de ingresos por sueldos y salarios"
        Dim campo_du As String = "Monto del impuesto local a los ingresos por sueldos, salarios y en general por la prestacion de un servicio personal subordinado retenido"
        Dim campo_dv As String = "Monto del subsidio para el empleo entregado en efectivo al trabajador durante el ejercicio que declara"
        Dim campo_dw As String = "Total de las aportaciones voluntarias deducibles"
        Dim campo_dx As String = "ISR conforme a la tarifa anual"
        Dim campo_dy As String = "Subsidio acreditable"
        Dim campo_dz As String = "Subsidio no acreditable"
        Dim campo_ea As String = "Impuesto sobre ingresos acumulables"
        Dim campo_eb As String = "Impuesto sobre ingresos no acumulables"
        Dim campo_ec As String = "Impuesto local a los ingresos por sueldos, salarios y en general por la prestacion de un servicio personal subordinado"
        Dim campo_ed As String = "Monto del subsidio para el empleo que le correspondio al trabajador durante el ejercicio"
        ' Tracks the position within the current line and is reset to 0 for each row. Just before
        ' each field is appended, it equals the number of fields already on the line, not counting
        ' the worker key. After a failure it therefore identifies the field being added.
        Dim contador As Integer
        ' Counts data lines already written. It starts at 0 and is never reset inside the loop, so
        ' in the error message it is the number of complete lines written before the failure.
        Dim Contador2 As Integer

        ' Holds the key of the row being processed. It starts as an empty string so the error
        ' message can call Trim even when the failure happens before any row is read.
        Dim Clave_trabajador As String = ""

        ' Header row: CLAVE_TRABAJADOR followed by the 134 descriptions, each closed by '|', for
        ' 135 columns. This matches a header-mode data line: key + 32 fixed fields + 18 + 7 + 77 =
        ' 135.
        linea0 = "CLAVE_TRABAJADOR|" + Campo_a + "|" + campo_b + "|" + campo_c + "|" + campo_d + "|" + campo_e + "|" + campo_f + "|" + campo_g + "|" + campo_h + "|" + campo_i + "|" + campo_j + "|"
        linea0 = linea0 + campo_k + "|" + campo_l + "|" + campo_m + "|" + campo_n + "|" + campo_o + "|" + campo_p + "|" + campo_q + "|" + campo_r + "|" + campo_s + "|" + campo_t + "|"
        linea0 = linea0 + campo_u + "|" + campo_v + "|" + campo_w + "|" + campo_x + "|" + campo_y + "|" + campo_z + "|" + campo_aa + "|" + campo_ab + "|" + campo_ac + "|" + campo_ad + "|"
        linea0 = linea0 + campo_ae + "|" + campo_af + "|" + campo_ag + "|" + campo_ah + "|" + campo_ai + "|" + campo_aj + "|" + campo_ak + "|" + campo_al + "|" + campo_am + "|" + campo_an + "|"
        linea0 = linea0 + campo_ao + "|" + campo_ap + "|" + campo_aq + "|" + campo_ar + "|" + campo_as + "|" + campo_at + "|" + campo_au + "|" + campo_av + "|" + campo_aw + "|" + campo_ax + "|"
        linea0 = linea0 + campo_ay + "|" + campo_az + "|" + campo_ba + "|" + campo_bb + "|" + campo_bc + "|" + campo_bd + "|" + campo_be + "|" + campo_bf + "|" + campo_bg + "|" + campo_bh + "|"
        linea0 = linea0 + campo_bi + "|" + campo_bj + "|" + campo_bk + "|" + campo_bl + "|" + campo_bm + "|" + campo_bn + "|" + campo_bo + "|" + campo_bp + "|" + campo_bq + "|" + campo_br + "|"
        linea0 = linea0 + campo_bs + "|" + campo_bt + "|" + campo_bu + "|" + campo_bv + "|" + campo_bw + "|" + campo_bx + "|" + campo_by + "|" + campo_bz + "|" + campo_ca + "|" + campo_cb + "|"
        linea0 = linea0 + campo_cc + "|" + campo_cd + "|" + campo_ce + "|" + campo_cf + "|" + campo_cg + "|" + campo_ch + "|" + campo_ci + "|" + campo_cj + "|" + campo_ck + "|" + campo_cl + "|"
        linea0 = linea0 + campo_cm + "|" + campo_cn + "|" + campo_co + "|" + campo_cp + "|" + campo_cq + "|" + campo_cr + "|" + campo_cs + "|" + campo_ct + "|" + campo_cu + "|" + campo_cv + "|"
        linea0 = linea0 + campo_cw + "|" + campo_cx + "|" + campo_cy + "|" + campo_cz + "|" + campo_da + "|" + campo_db + "|" + campo_dc + "|" + campo_dd + "|" + campo_de + "|" + campo_df + "|"
        linea0 = linea0 + campo_dg + "|" + campo_dh + "|" + campo_di + "|" + campo_dj + "|" + campo_dk + "|" + campo_dl + "|" + campo_dm + "|" + campo_dn + "|" + campo_do + "|" + campo_dp + "|"
        linea0 = linea0 + campo_dq + "|" + campo_dr + "|" + campo_ds + "|" + campo_dt + "|" + campo_du + "|" + campo_dv + "|" + campo_dw + "|" + campo_dx + "|" + campo_dy + "|" + campo_dz + "|"
        linea0 = linea0 + campo_ea + "|" + campo_eb + "|" + campo_ec + "|" + campo_ed + "|"

        Try
            ' FileMode.Create creates the file or truncates an existing one. A run that fails part
            ' way can therefore leave a partial file, or one holding only the header, at this
            ' path.
            MyFileStream = New System.IO.FileStream(File, System.IO.FileMode.Create)
            ' ASCII encoding has no ñ or accented letters, and the encoder writes such characters
            ' as '?'. This affects the ñ in several header labels and any accented letters that
            ' come from the data.
            MyStreamWriter = New System.IO.StreamWriter(MyFileStream, System.Text.Encoding.ASCII)
            ' The header is written before the query runs, so it is in the file even when the
            ' procedure fails or returns no rows.
            If ProcedeEnca = "SI" Then
                MyStreamWriter.WriteLine(linea0)
            End If

            ' The connection string comes from gCONFIG. The connection is opened here and stays
            ' open until the Finally block closes it.
            sqlcnn = New SqlConnection(gCONFIG.SystemConnectionString)
            sqlcnn.Open()

            sqlcmd = New SqlCommand

            sqlcmd.Connection = sqlcnn
            ' CommandTimeout is in seconds, so the procedure may run for up to 30000 s (about 8.3
            ' hours) before the command times out.
            sqlcmd.CommandTimeout = 30000

            sqlcmd.CommandType = CommandType.StoredProcedure
            ' Every result row must contain CLAVE_TRABAJADOR and each column campo1 through
            ' campo134. Looking up a missing column throws, which ends the run at the first row.
            sqlcmd.CommandText = "sp_CLS_DECLARACION_CalculaDeclaracionAnual2010_"
            ' Parameter types are inferred from the values passed: Anio as a string, DiasAnual as
            ' an integer, and the two Boolean flags as bit values.
            sqlcmd.Parameters.Add("@anio", Anio)
            sqlcmd.Parameters.Add("@DiasAnual", DiasAnual)
            sqlcmd.Parameters.Add("@asimilados", AsimiladosSalarios)
            sqlcmd.Parameters.Add("@PagoPatron", PagoPatron)
            ' The company key is trimmed, so leading or trailing spaces in the caller's value are
            ' not sent to the procedure.
            sqlcmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            sqlda = New SqlDataAdapter(sqlcmd)
            ' Fill loads the first result set into dt. Because the connection is already open,
            ' Fill leaves it open afterwards.
            sqlda.Fill(dt)

            ' Lines are written in the order the procedure returns the rows. An empty result
            ' leaves only the header, or an empty file when ProcedeEnca is not "SI".
            For Each Renglon In dt.Rows
                ' Reset for each row so the counter refers only to the line being built.
                contador = 0
                ' CStr on a DBNull key throws, so every row needs a non-null CLAVE_TRABAJADOR,
                ' even when the key is not written to the line.
                Clave_trabajador = CStr(Renglon("CLAVE_TRABAJADOR"))

                ' IIf evaluates both of its arguments, so the column lookup runs even for DBNull
                ' values. A null text column becomes an empty string, which keeps the Trim calls
                ' below from failing on a null.
                campo4 = IIf(Not IsDBNull(Renglon("campo3")), Renglon("campo3"), "")
                campo5 = IIf(Not IsDBNull(Renglon("campo4")), Renglon("campo4"), "")
                campo6 = IIf(Not IsDBNull(Renglon("campo5")), Renglon("campo5"), "")
                campo7 = IIf(Not IsDBNull(Renglon("campo6")), Renglon("campo6"), "")
                campo8 = IIf(Not IsDBNull(Renglon("campo7")), Renglon("campo7"), "")
                campo9 = IIf(Not IsDBNull(Renglon("campo8")), Renglon("campo8"), "")
                campo10 = IIf(Not IsDBNull(Renglon("campo9")), Renglon("campo9"), "")
                campo11 = IIf(Not IsDBNull(Renglon("campo10")), Renglon("campo10"), "")
                campo12 = IIf(Not IsDBNull(Renglon("campo11")), Renglon("campo11"), "")

                ' Column campo12 has no text local. It is numeric and is read directly when the
                ' line is built, which is why the locals jump from campo12 to campo14.
                campo14 = IIf(Not IsDBNull(Renglon("campo13")), Renglon("campo13"), "")
                campo15 = IIf(Not IsDBNull(Renglon("campo14")), Renglon("campo14"), "")
                campo16 = IIf(Not IsDBNull(Renglon("campo15")), Renglon("campo15"), "")
                campo17 = IIf(Not IsDBNull(Renglon("campo16")), Renglon("campo16"), "")
                campo18 = IIf(Not IsDBNull(Renglon("campo17")), Renglon("campo17"), "")
                campo19 = IIf(Not IsDBNull(Renglon("campo18")), Renglon("campo18"), "")
                campo20 = IIf(Not IsDBNull(Renglon("campo19")), Renglon("campo19"), "")
                campo21 = IIf(Not IsDBNull(Renglon("campo20")), Renglon("campo20"), "")
                campo22 = IIf(Not IsDBNull(Renglon("campo21")), Renglon("campo21"), "")
                campo23 = IIf(Not IsDBNull(Renglon("campo22")), Renglon("campo22"), "")
                campo24 = IIf(Not IsDBNull(Renglon("campo23")), Renglon("campo23"), "")
                campo25 = IIf(Not IsDBNull(Renglon("campo24")), Renglon("campo24"), "")
                campo26 = IIf(Not IsDBNull(Renglon("campo25")), Renglon("campo25"), "")
                campo28 = IIf(Not IsDBNull(Renglon("campo27")), Renglon("campo27"), "")
                ' These three locals hold columns campo30 to campo32, the indicator fields that
                ' close the fixed part of the line.
                Campo31 = IIf(Not IsDBNull(Renglon("campo30")), Renglon("campo30"), "")
                Campo32 = IIf(Not IsDBNull(Renglon("campo31")), Renglon("campo31"), "")
                Campo33 = IIf(Not IsDBNull(Renglon("campo32")), Renglon("campo32"), "")


                Linea = ""

                'MOSTRAR LA CLAVE ASIGNADA AL TRABAJADOR
                If ProcedeEnca = "SI" Then
                    ' In header mode each line starts with the trimmed worker key, so the data
                    ' lines sit under the CLAVE_TRABAJADOR header column. Otherwise lines begin
                    ' directly with the initial month.
                    Linea = Linea + Clave_trabajador.Trim + "|"
                End If
                ' A null initial month becomes 1 and a null final month becomes 12, so a row
                ' without month data spans the full range 1 to 12.
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo1")), Renglon("campo1"), 1) & "|"  'mes inicial
                contador = contador + 1

                Linea = Linea & IIf(Not IsDBNull(Renglon("campo2")), Renglon("campo2"), 12) & "|"  'mes final
                contador = contador + 1

                ' Text fields are trimmed before writing, so padding from the result set does not
                ' end up inside the pipe-delimited fields. Numeric fields written through IIf are
                ' not trimmed.
                Linea = Linea + campo4.Trim + "|"  'RFC
                contador = contador + 1

                Linea = Linea + campo5.Trim + "|"  'CURP
                contador = contador + 1

                Linea = Linea + campo6.Trim + "|"  'apellido paterno
                contador = contador + 1

                Linea = Linea + campo7.Trim + "|"  'apellido materno
                contador = contador + 1

                Linea = Linea + campo8.Trim + "|"  'Nombres
                contador = contador + 1

                Linea = Linea + campo9.Trim + "|"  'AREA_GEO_SAL_MIN
                contador = contador + 1

                Linea = Linea + campo10.Trim + "|"  'ind_calc_anual
                contador = contador + 1

                Linea = Linea + campo11.Trim + "|"  'tarifa_ejercicio
                contador = contador + 1

                Linea = Linea + campo12.Trim + "|"  'tarifa_actualizada
                contador = contador + 1

                ' Field 12 is numeric, so a null becomes 0, whereas null text fields become empty.
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo12")), Renglon("campo12"), 0) & "|"  'prop_subsidio
                contador = contador + 1

                Linea = Linea + campo14.Trim + "|"  'sindicalizado
                contador = contador + 1

                Linea = Linea + campo15.Trim + "|"  'asimilados
                contador = contador + 1

                Linea = Linea + campo16.Trim + "|"  'entidad_federativa
                contador = contador + 1

                ' Ten fields for the other employers' RFCs, columns campo16 to campo25. Null ones
                ' are written as empty fields, so the positions of every later field stay fixed.
                Linea = Linea + campo17.Trim + "|"  'otros_patrones_RFC1
                contador = contador + 1
                Linea = Linea + campo18.Trim + "|"  'otros_patrones_RFC2
                contador = contador + 1
                Linea = Linea + campo19.Trim + "|"  'otros_patrones_RFC3
                contador = contador + 1
                Linea = Linea + campo20.Trim + "|"  'otros_patrones_RFC4
                contador = contador + 1
                Linea = Linea + campo21.Trim + "|"  'otros_patrones_RFC5
                contador = contador + 1
                Linea = Linea + campo22.Trim + "|"  'otros_patrones_RFC6
                contador = contador + 1
                Linea = Linea + campo23.Trim + "|"  'otros_patrones_RFC7
                contador = contador + 1
                Linea = Linea + campo24.Trim + "|"  'otros_patrones_RFC8
                contador = contador + 1
                Linea = Linea + campo25.Trim + "|"  'otros_patrones_RFC9
                contador = contador + 1
                Linea = Linea + campo26.Trim + "|"  'otros_patrones_RFC10
                contador = contador + 1
                ' Fields 26, 28 and 29 fall back to an empty string rather than 0 when null.
                ' Unlike the other text fields, they are written untrimmed.
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo26")), Renglon("campo26"), "") & "|" 'monto_apor_vol
                contador = contador + 1

                ' Field 27 sits between the voluntary-contribution amounts. It is read through the
                ' local campo28, again one number above its column.
                Linea = Linea + campo28.Trim + "|"  'ind_aplic_calc_isr
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo28")), Renglon("campo28"), "") & "|" 'monto_ded_apor
                contador = contador + 1

                Linea = Linea & IIf(Not IsDBNull(Renglon("campo29")), Renglon("campo29"), "") & "|" 'monto_apli_impto
                contador = contador + 1

                ' Field 30 is also read back below: a trimmed value of "1" switches on the
                ' separation group for this row.
                Linea = Linea + Campo31.Trim + "|"  'tipo_separa_vol
                contador = contador + 1

                ' Field 31 is written as the procedure returns it. The asimilados group below is
                ' controlled by the AsimiladosSalarios argument, not by this column.
                Linea = Linea + Campo32.Trim + "|"  'asimilados_salarios
                contador = contador + 1

                ' Field 32 is appended without a counter increment. The first increment of
                ' whichever group follows accounts for it, which keeps contador equal to the
                ' number of fields already written.
                Linea = Linea + Campo33.Trim + "|"  'pagos_patron

                'Continuacion del layout de Pago separacion
                '****************************************************************************************
                If (Campo31.Trim = "1") Or (ProcedeEnca = "SI") Then
                    ' The 18 separation fields (columns campo33 to campo50) are written when this
                    ' row's trimmed field 30 is "1", and always in header mode. Otherwise they are
                    ' left out entirely rather than written as empty fields, and every later field
                    ' moves 18 positions to the left.
                    contador = contador + 1
                    ' Numeric fields in this group and the ones after it become 0 when null.
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo33")), Renglon("campo33"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo34")), Renglon("campo34"), 0) & "|"
                    contador = contador + 1

                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo35")), Renglon("campo35"), 0) & "|"
                    contador = contador + 1

                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo36")), Renglon("campo36"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo37")), Renglon("campo37"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo38")), Renglon("campo38"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo39")), Renglon("campo39"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo40")), Renglon("campo40"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo41")), Renglon("campo41"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo42")), Renglon("campo42"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo43")), Renglon("campo43"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo44")), Renglon("campo44"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo45")), Renglon("campo45"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo46")), Renglon("campo46"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo47")), Renglon("campo47"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo48")), Renglon("campo48"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo49")), Renglon("campo49"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo50")), Renglon("campo50"), 0) & "|"
                End If

                'Continuacion de Layaut Asimilados a Salarios
                '*******************************************
                If (AsimiladosSalarios = True) Or (ProcedeEnca = "SI") Then
                    ' The seven asimilados fields (columns campo51 to campo57) depend on the
                    ' AsimiladosSalarios argument, which is the same for every row, or on header
                    ' mode. Example outside header mode, with field 30 not "1" and
                    ' AsimiladosSalarios False: 32 + 77 = 109 fields per line. With both groups
                    ' present, a line has 134.
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo51")), Renglon("campo51"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo52")), Renglon("campo52"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo53")), Renglon("campo53"), 0) & "|"

                    contador = contador + 1

                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo54")), Renglon("campo54"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo55")), Renglon("campo55"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo56")), Renglon("campo56"), 0) & "|"
                    contador = contador + 1
                    Linea = Linea & IIf(Not IsDBNull(Renglon("campo57")), Renglon("campo57"), 0) & "|"


                End If

                ' Columns campo58 to campo134, 77 numeric fields, are written on every line
                ' whatever the flags, each becoming 0 when null.
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo58")), Renglon("campo58"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo59")), Renglon("campo59"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo60")), Renglon("campo60"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo61")), Renglon("campo61"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo62")), Renglon("campo62"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo63")), Renglon("campo63"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo64")), Renglon("campo64"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo65")), Renglon("campo65"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo66")), Renglon("campo66"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo67")), Renglon("campo67"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo68")), Renglon("campo68"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo69")), Renglon("campo69"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo70")), Renglon("campo70"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo71")), Renglon("campo71"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo72")), Renglon("campo72"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo73")), Renglon("campo73"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo74")), Renglon("campo74"), 0) & "|"

                ' Fields follow strict column order. Inserting or removing a column here shifts
                ' every later field, and the header labels must change to match.
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo75")), Renglon("campo75"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo76")), Renglon("campo76"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo77")), Renglon("campo77"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo78")), Renglon("campo78"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo79")), Renglon("campo79"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo80")), Renglon("campo80"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo81")), Renglon("campo81"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo82")), Renglon("campo82"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo83")), Renglon("campo83"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo84")), Renglon("campo84"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo85")), Renglon("campo85"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo86")), Renglon("campo86"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo87")), Renglon("campo87"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo88")), Renglon("campo88"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo89")), Renglon("campo89"), 0) & "|"
                contador = contador + 1
                ' From here on, column campoK is described by the header letter at position K. It
                ' lands at position K in the line only when both optional groups are present.
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo90")), Renglon("campo90"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo91")), Renglon("campo91"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo92")), Renglon("campo92"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo93")), Renglon("campo93"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo94")), Renglon("campo94"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo95")), Renglon("campo95"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo96")), Renglon("campo96"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo97")), Renglon("campo97"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo98")), Renglon("campo98"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo99")), Renglon("campo99"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo100")), Renglon("campo100"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo101")), Renglon("campo101"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo102")), Renglon("campo102"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo103")), Renglon("campo103"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo104")), Renglon("campo104"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo105")), Renglon("campo105"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo106")), Renglon("campo106"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo107")), Renglon("campo107"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo108")), Renglon("campo108"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo109")), Renglon("campo109"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo110")), Renglon("campo110"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo111")), Renglon("campo111"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo112")), Renglon("campo112"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo113")), Renglon("campo113"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo114")), Renglon("campo114"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo115")), Renglon("campo115"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo116")), Renglon("campo116"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo117")), Renglon("campo117"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo118")), Renglon("campo118"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo119")), Renglon("campo119"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo120")), Renglon("campo120"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo121")), Renglon("campo121"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo122")), Renglon("campo122"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo123")), Renglon("campo123"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo124")), Renglon("campo124"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo125")), Renglon("campo125"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo126")), Renglon("campo126"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo127")), Renglon("campo127"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo128")), Renglon("campo128"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo129")), Renglon("campo129"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo130")), Renglon("campo130"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo131")), Renglon("campo131"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo132")), Renglon("campo132"), 0) & "|"
                contador = contador + 1
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo133")), Renglon("campo133"), 0) & "|"
                contador = contador + 1
                ' Field 134 ends the line with a trailing '|' like every other field. No increment
                ' follows it, so contador is one less than the number of fields on the line.
                Linea = Linea & IIf(Not IsDBNull(Renglon("campo134")), Renglon("campo134"), 0) & "|"
                ' WriteLine adds the writer's newline, Environment.NewLine by default, after the
                ' line.
                MyStreamWriter.WriteLine(Linea)
                ' Incremented only after the line is written, so a failure while building a line
                ' leaves this at the number of complete lines.
                Contador2 = Contador2 + 1


            Next

            ' Flush writes the buffered text. The writer and the underlying FileStream are
            ' closed once in the Finally block below, on success and on error.
            MyStreamWriter.Flush()

        Catch ex As Exception
            ' Exceptions are shown to the user and not rethrown, so the caller receives no
            ' exception. The first box gives the exception text.
            MessageBox.Show("GeneraArchivoMelretix2010 : " & ex.Message)
            ' Locates the failure: Indicador is the number of fields already on the line being
            ' built, Contador is the number of lines written, and Clave is the row's key. Example:
            ' "Indicador: 33 ;Contador: 5" means the sixth data line failed while adding its 34th
            ' field, column campo34 when the separation group is present. Indicador 0 can also
            ' mean the failure came while reading the row's text columns, before the line was
            ' started.
            MessageBox.Show("Indicador: " & contador.ToString & " ;Contador: " & Contador2.ToString & " ;Clave: " & Clave_trabajador.Trim)
        Finally
            ' Closing the StreamWriter flushes pending text and also closes the FileStream beneath
            ' it. The FileStream alone is closed only when the writer was never created.
            If MyStreamWriter IsNot Nothing Then
                MyStreamWriter.Close()
            ElseIf MyFileStream IsNot Nothing Then
                MyFileStream.Close()
            End If
            ' sqlcnn is Nothing when the failure came before the connection object was created,
            ' for example when the file could not be opened. Otherwise it is closed here whether
            ' or not the query succeeded.
            If sqlcnn IsNot Nothing Then
                sqlcnn.Close()
            End If
        End Try

    End Function


End Class
End Namespace
