' Builds a pipe-delimited annual declaration text file from the rows a stored procedure returns,
' writing one line per employee. The single shared function opens the output file and may first
' write a header line of column labels. It then runs the procedure with the caller's year, day
' count, flags, company key and month settings, and turns each result row into a line of
' "|"-terminated fields read from CLAVE_TRABAJADOR and campo1 through campo134. The header switch
' also sets the shape of each line. With it on, every line carries the employee key and all 134
' fields, so rows line up under the header; with it off, two blocks of fields appear only when
' their conditions hold. Errors go to a message box, and the writer, stream and connection are
' closed in Finally.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports System.Drawing.Printing
Imports System.IO


Namespace ESPIRIT.MELRETIX
Partial Public Class CLS_DECLARACION



    ''' <summary>
    ''' Writes the file at File and returns how many employee lines it wrote; the header line is not
    ''' counted. The procedure reads Anio, DiasAnual, AsimiladosSalarios, PagoPatron and the trimmed
    ''' CveEmpresa, AcumMeses and SumaAcum. AsimiladosSalarios and ProcedeEnca also shape each line.
    ''' After an error the caller gets 0, so a 0 can mean either an empty result set or a failure.
    ''' CveEmpresa, AcumMeses and SumaAcum must not be Nothing, because Trim is called on each of
    ''' them before the query runs.
    ''' </summary>
    Public Shared Function GeneraArchivoMelretix2011(ByVal File As String, _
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
                                             ByVal CveEmpresa As String, _
                                             ByVal AcumMeses As String, _
                                             ByVal SumaAcum As String) As Integer



        ' Holds the whole result set in memory; Fill loads every row before the first data line is
        ' written.
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim sLinea As String


        ' FS, SW and cn start as Nothing, like all VB locals, and Finally relies on that to tell
        ' which of them were actually created.
        Dim FS As FileStream
        Dim SW As StreamWriter
        ' Starts at 0 by default and goes up once per data line written, so it counts employees,
        ' not lines in the file.
        Dim Total As Integer
        Dim campos As Integer

        ' c1 holds the employee key; c2 to c27 hold text columns with "" in place of null. They
        ' map to campo3–campo11, campo13–campo25, campo27 and campo30–campo32, so after c10 the
        ' variable number no longer matches the column number. For example, c11 is campo13 and c25
        ' is campo30.
        Dim c1 As String
        Dim c2 As String
        Dim c3 As String
        Dim c4 As String
        Dim c5 As String
        Dim c6 As String
        Dim c7 As String
        Dim c8 As String
        Dim c9 As String
        Dim c10 As String
        Dim c11 As String
        Dim c12 As String
        Dim c13 As String
        Dim c14 As String
        Dim c15 As String
        Dim c16 As String
        Dim c17 As String
        Dim c18 As String
        Dim c19 As String
        Dim c20 As String
        Dim c21 As String
        Dim c22 As String
        Dim c23 As String
        Dim c24 As String
        Dim c25 As String
        Dim c26 As String
        Dim c27 As String

        ' These labels are used only to build the header line. Their names skip 26, 28, 29, 33, 55
        ' and 56, so there are 134 labels. With CLAVE_TRABAJADOR that makes 135 header fields, the
        ' same count as a data line written in header mode. Adding or removing a label without
        ' also changing the data fields moves every later column out of line.
        Dim txt1 As String = "Mes inicial"
        Dim txt2 As String = "Mes final"
        Dim txt3 As String = "Registro federal de contribuyentes"
        Dim txt4 As String = "Clave unica de registro de poblacion"
        Dim txt5 As String = "Apellido Paterno"
        Dim txt6 As String = "Apellido Materno"
        Dim txt7 As String = "Nombre(s)"
        Dim txt8 As String = "area geografica del salario minimo"
        Dim txt9 As String = "Indique si el patron realizo calculo anual"
        Dim txt10 As String = "Tarifa utilizada: del ejercicio que declara"
        Dim txt11 As String = "Tarifa utilizada: 1991 actualizada"
        Dim txt12 As String = "Proporcion del subsidio aplicada"
        Dim txt13 As String = "Indique si el trabajador es sindicalizado"
        Dim txt14 As String = "Si es asimilado a salarios, señale la clave correspondiente"
        Dim txt15 As String = "Clave de la Entidad Federativa donde presto sus servicios"
        Dim txt16 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 1 del otro patron"
        Dim txt17 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 2 del otro patron"
        Dim txt18 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 3 del otro patron"
        Dim txt19 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 4 del otro patron"
        Dim txt20 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 5 del otro patron"
        Dim txt21 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 6 del otro patron"
        Dim txt22 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 7 del otro patron"
        Dim txt23 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 8 del otro patron"
        Dim txt24 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 9 del otro patron"
        Dim txt25 As String = "En caso de que el trabajador haya tenido mas de un patron en el ejercicio, señale el RFC num 10 del otro patron"
        Dim txt27 As String = "Monto de las aportaciones voluntarias efectuadas"
        Dim txt30 As String = "Indique si el patron aplico el monto de las aportaciones voluntarias en el calculo del impuesto"
        Dim txt31 As String = "Monto de las aportaciones voluntarias deducibles para trabajadores que realizaran su declaracion"
        Dim txt32 As String = "Monto de las aportaciones voluntarias deducibles aplicadas por el patron"
        Dim txt34 As String = "B. Pagos por separacion"
        Dim txt35 As String = "C. Asimilados a salarios (excepto fraccion I del Art. 110 de la LISR)"
        Dim txt36 As String = "D. Pagos del patron efectuados a sus trabajadores (incluyendo fraccion I del Art. 110 de la LISR)"
        Dim txt37 As String = "Ingresos totales por pago en parcialidades"
        Dim txt38 As String = "Monto diario percibido por jubilaciones, pensiones o haberes de retiro en parcialidades"
        Dim txt39 As String = "Cantidad que se hubiera percibido en el periodo de no haber pago unico por jubilaciones, pensiones o haberes de retiro en una sola exhibicion"
        Dim txt40 As String = "Monto total del pago en una sola exhibicion"
        Dim txt41 As String = "Numero de dias"
        Dim txt42 As String = "Ingresos exentos"
        Dim txt43 As String = "Ingresos gravables"
        Dim txt44 As String = "Ingresos acumulables"
        Dim txt45 As String = "Ingresos no acumulables"
        Dim txt46 As String = "Impuesto retenido"
        Dim txt47 As String = "Monto total pagado de otros pagos por separacion"
        Dim txt48 As String = "Numero de años de servicio del trabajador"
        Dim txt49 As String = "Ingresos exentos"
        Dim txt50 As String = "Ingresos gravados"
        Dim txt51 As String = "Ingresos acumulables (ultimo sueldo mensual ordinario)"
        Dim txt52 As String = "Impuesto correspondiente al ultimo sueldo mensual ordinario"
        Dim txt53 As String = "Ingresos no acumulables"
        Dim txt54 As String = "Impuesto retenido"
        Dim txt57 As String = "Ingresos asimilados a salarios"
        Dim txt58 As String = "Impuesto retenido durante el ejercicio"
        Dim txt59 As String = "Indique si ejercio la opcion otorgada por el empleador para adquirir acciones o titulos valor"
        Dim txt60 As String = "Valor de mercado de las acciones o titulos valor al ejercer la opcion"
        Dim txt61 As String = "Precio establecido al otorgarse la opcion de ingresos en acciones o titulos valor"
        Dim txt62 As String = "Ingreso Acumulable"
        Dim txt63 As String = "Impuesto retenido durante el ejercicio"
        Dim txt64 As String = "Sueldos, salarios, rayas y jornales gravado"
        Dim txt65 As String = "Sueldos, salarios, rayas y jornales exento"
        Dim txt66 As String = "Gratificacion anual gravado"
        Dim txt67 As String = "Gratificacion anual exento"
        Dim txt68 As String = "Viaticos y gastos de viaje gravado"
        Dim txt69 As String = "Viaticos y gastos de viaje exento"
        Dim txt70 As String = "Tiempo extraordinario gravado"
        Dim txt71 As String = "Tiempo extraordinario exento"
        Dim txt72 As String = "Prima vacacional gravado"
        Dim txt73 As String = "Prima vacacional exento"
        Dim txt74 As String = "Prima dominical gravado"
        Dim txt75 As String = "Prima dominical exento"
        Dim txt76 As String = "Participacion de los trabajadores en las utilidades (PTU) gravado"
        Dim txt77 As String = "Participacion de los trabajadores en las utilidades (PTU) exento"
        Dim txt78 As String = "Reembolso de gastos medicos, dentales y hospitalarios gravado"
        Dim txt79 As String = "Reembolso de gastos medicos, dentales y hospitalarios exento"
        Dim txt80 As String = "Fondo de ahorro gravado"
        Dim txt81 As String = "Fondo de ahorro exento"
        Dim txt82 As String = "Caja de ahorro gravado"
        Dim txt83 As String = "Caja de ahorro exento"
        Dim txt84 As String = "Vales para despensa gravado"
        Dim txt85 As String = "Vales para despensa exento"
        Dim txt86 As String = "Ayuda para gastos de funeral gravado"
        Dim txt87 As String = "Ayuda para gastos de funeral exento"
        Dim txt88 As String = "Contribuciones a cargo del trabajador pagadas por el patron gravado"
        Dim txt89 As String = "Contribuciones a cargo del trabajador pagadas por el patron exento"
        Dim txt90 As String = "Premios por puntualidad gravado"
        Dim txt91 As String = "Premios por puntualidad exento"
        Dim txt92 As String = "Prima de seguro de vida gravado"
        Dim txt93 As String = "Prima de seguro de vida exento"
        Dim txt94 As String = "Seguro de gastos medicos mayores gravado"
        Dim txt95 As String = "Seguro de gastos medicos mayores exento"
        Dim txt96 As String = "Vales para restaurante gravado"
        Dim txt97 As String = "Vales para restaurante exento"
        Dim txt98 As String = "Vales para gasolina gravado"
        Dim txt99 As String = "Vales para gasolina exento"
        Dim txt100 As String = "Vales para ropa gravado"
        Dim txt101 As String = "Vales para ropa exento"
        Dim txt102 As String = "Ayuda para renta gravado"
        Dim txt103 As String = "Ayuda para renta exento"
        Dim txt104 As String = "Ayuda para articulos escolares gravado"
        Dim txt105 As String = "Ayuda para articulos escolares exento"
        Dim txt106 As String = "Dotacion o ayuda para anteojos gravado"
        Dim txt107 As String = "Dotacion o ayuda para anteojos exento"
        Dim txt108 As String = "Ayuda para transporte gravado"
        Dim txt109 As String = "Ayuda para transporte exento"
        Dim txt110 As String = "Cuotas sindicales pagadas por el patron gravado"
        Dim txt111 As String = "Cuotas sindicales pagadas por el patron exento"
        Dim txt112 As String = "Subsidios por incapacidad gravado"
        Dim txt113 As String = "Subsidios por incapacidad exento"
        Dim txt114 As String = "Becas para trabajadores y/o sus hijos gravado"
        Dim txt115 As String = "Becas para trabajadores y/o sus hijos exento"
        Dim txt116 As String = "Pagos efectuados por otros empleadores (solo si el patron que declara realizo calculo anual) gravado"
        Dim txt117 As String = "Pagos efectuados por otros empleadores (solo si el patron que declara realizo calculo anual) exento"
        Dim txt118 As String = "Otros ingresos por salarios gravado"
        Dim txt119 As String = "Otros ingresos por salarios exento"
        Dim txt120 As String = "Suma del ingreso GRAVADO por sueldos y salarios"
        Dim txt121 As String = "Suma del ingreso EXENTO por sueldos y salarios"
        Dim txt122 As String = "Impuesto retenido durante el ejercicio que declara"
        Dim txt123 As String = "Impuesto retenido por otro(s) patron(es) durante el ejercicio que declara"
        Dim txt124 As String = "Saldo a favor determinado en el ejercicio que declara, que el patron compensara durante el siguiente ejercicio o solicitara su devolucion"
        Dim txt125 As String = "Saldo a favor del ejercicio anterior no compensado durante el ejercicio que declara"
        Dim txt126 As String = "Suma de las cantidades que por concepto de credito al salario le correspondio al trabajador"
        Dim txt127 As String = "Credito al salario entregado en efectivo al trabajador durante el ejercicio que declara"
        Dim txt128 As String = "Monto total de ingresos obtenidos por concepto de prestaciones de prevision social"
        Dim txt129 As String = "Suma de ingresos exentos por concepto de prestaciones de prevision social"
        Dim txt130 As String = "Suma de ingresos por sueldos y salarios"
        Dim txt131 As String = "Monto del impuesto local a los ingresos por sueldos, salarios y en general por la prestacion de un servicio personal subordinado retenido"
        Dim txt132 As String = "Monto del subsidio para el empleo entregado en efectivo al trabajador durante el ejercicio que declara"
        Dim txt133 As String = "Total de las aportaciones voluntarias deducibles"
        Dim txt134 As String = "ISR conforme a la tarifa anual"
        Dim txt135 As String = "Subsidio acreditable"
        Dim txt136 As String = "Subsidio no acreditable"
        Dim txt137 As String = "Impuesto sobre ingresos acumulables"
        Dim txt138 As String = "Impuesto sobre ingresos no acumulables"
        Dim txt139 As String = "Impuesto local a los ingresos por sueldos, salarios y en general por la prestacion de un servicio personal subordinado"
        Dim txt140 As String = "Monto del subsidio para el empleo que le correspondio al trabajador durante el ejercicio"


        ' The header is assembled in pieces of about ten labels each. Every label, the last one
        ' included, is followed by "|", so the header ends with a trailing separator, just as each
        ' data line does.
        Dim StrEncaT As String
        StrEncaT = "CLAVE_TRABAJADOR|" & txt1 & "|" & _
        txt2 & "|" & txt3 & "|" & txt4 & "|" & txt5 & "|" & _
        txt6 & "|" & txt7 & "|" & txt8 & "|" & _
        txt9 & "|" & txt10 & "|"
        StrEncaT = StrEncaT & txt11 & "|" & txt12 & "|" & _
        txt13 & "|" & txt14 & "|" & txt15 & "|" & txt16 & "|" & _
        txt17 & "|" & txt18 & "|" & txt19 & "|" & txt20 & "|"
        StrEncaT = StrEncaT & txt21 & "|" & txt22 & "|" & txt23 & "|" & txt24 & "|" & txt25 & "|" & txt27 & "|" & _
        txt30 & "|" & txt31 & "|" & txt32 & "|" & txt34 & "|"
        StrEncaT = StrEncaT & txt35 & "|" & txt36 & "|" & txt37 & "|" & txt38 & "|" & txt39 & "|" & txt40 & "|" & _
        txt41 & "|" & txt42 & "|" & txt43 & "|" & txt44 & "|"
        StrEncaT = StrEncaT & txt45 & "|" & txt46 & "|" & txt47 & "|" & txt48 & "|" & txt49 & "|" & txt50 & "|" & _
        txt51 & "|" & txt52 & "|" & txt53 & "|" & txt54 & "|"
        StrEncaT = StrEncaT & txt57 & "|" & txt58 & "|" & txt59 & "|" & txt60 & "|" & txt61 & "|" & txt62 & "|" & _
        txt63 & "|" & txt64 & "|" & txt65 & "|" & txt66 & "|"
        StrEncaT = StrEncaT & txt67 & "|" & txt68 & "|" & txt69 & "|" & txt70 & "|" & txt71 & "|" & txt72 & "|" & _
        txt73 & "|" & txt74 & "|" & txt75 & "|" & txt76 & "|"
        StrEncaT = StrEncaT & txt77 & "|" & txt78 & "|" & txt79 & "|" & txt80 & "|" & txt81 & "|" & txt82 & "|" & _
        txt83 & "|" & txt84 & "|" & txt85 & "|" & txt86 & "|"
        StrEncaT = StrEncaT & txt87 & "|" & txt88 & "|" & txt89 & "|" & txt90 & "|" & txt91 & "|" & txt92 & "|" & _
        txt93 & "|" & txt94 & "|" & txt95 & "|" & txt96 & "|"
        StrEncaT = StrEncaT & txt97 & "|" & txt98 & "|" & txt99 & "|" & txt100 & "|" & txt101 & "|" & txt102 & "|" & _
        txt103 & "|" & txt104 & "|" & txt105 & "|" & txt106 & "|"
        StrEncaT = StrEncaT & txt107 & "|" & txt108 & "|" & txt109 & "|" & txt110 & "|" & txt111 & "|" & txt112 & "|" & _
        txt113 & "|" & txt114 & "|" & txt115 & "|" & txt116 & "|"
        StrEncaT = StrEncaT & txt117 & "|" & txt118 & "|" & txt119 & "|" & txt120 & "|" & txt121 & "|" & txt122 & "|" & _
        txt123 & "|" & txt124 & "|" & txt125 & "|" & txt126 & "|"
        StrEncaT = StrEncaT & txt127 & "|" & txt128 & "|" & txt129 & "|" & txt130 & "|" & txt131 & "|" & txt132 & "|" & _
        txt133 & "|" & txt134 & "|" & txt135 & "|" & txt136 & "|"
        StrEncaT = StrEncaT & txt137 & "|" & txt138 & "|" & txt139 & "|" & txt140 & "|"


        Try
            ' FileMode.Create makes a new file or truncates an existing one, so a second run
            ' replaces the earlier output. A missing folder or a locked file raises here and goes
            ' straight to Catch.
            FS = New FileStream(File, FileMode.Create)
            ' With ASCII encoding, characters outside ASCII are written as "?". This includes the
            ' ñ in some header labels and any accented letters in names coming from the database.
            SW = New StreamWriter(FS, System.Text.Encoding.ASCII)

            ' The header is written only when ProcedeEnca equals "SI". The same test below also
            ' adds the key column to each line and forces both optional blocks, so the header and
            ' the rows stay aligned.
            If ProcedeEnca = "SI" Then

                SW.WriteLine(StrEncaT)

            End If


            ' The connection is opened before the command is built. It stays open through Fill and
            ' is closed only in Finally.
            cn = New SqlConnection(gCONFIG.SystemConnectionString)
            cn.Open()

            cm = New SqlCommand
            cm.Connection = cn
            ' CommandTimeout is counted in seconds, so 30000 lets the procedure run for up to
            ' about 8 hours 20 minutes before the client gives up.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_DECLARACION_CalculaDeclaracionAnual2011_"

            ' Add(name, value) infers each SQL type from the .NET value: the String year becomes a
            ' string parameter, the Integer becomes int and the Booleans become bit.
            cm.Parameters.Add("@anio", Anio)
            cm.Parameters.Add("@DiasAnual", DiasAnual)
            cm.Parameters.Add("@asimilados", AsimiladosSalarios)
            cm.Parameters.Add("@PagoPatron", PagoPatron)
            ' Trim strips surrounding spaces from the company key and both month settings, so
            ' padded input from a form still matches in the procedure.
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cm.Parameters.Add("@acummeses", AcumMeses.Trim)
            cm.Parameters.Add("@sumameses", SumaAcum.Trim)


            ' The adapter reuses the open connection and leaves it open after Fill. If the result
            ' set lacks any column read below, the lookup by name raises an exception and the
            ' whole file is abandoned.
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            ' Each row becomes exactly one line, in the order the procedure returns the rows;
            ' nothing here sorts or filters them.
            For Each dr In dt.Rows
                campos = 0
                ' The key has no null check. A DBNull in CLAVE_TRABAJADOR fails the conversion to
                ' String and stops the whole run through Catch, even when the key is not written
                ' because the header is off.
                c1 = dr("CLAVE_TRABAJADOR")
                ' IIf evaluates both branches before choosing one; reading the column twice is
                ' harmless here. The chosen Object is then converted to String for the c variable.
                c2 = IIf(Not IsDBNull(dr("campo3")), dr("campo3"), "")
                c3 = IIf(Not IsDBNull(dr("campo4")), dr("campo4"), "")
                c4 = IIf(Not IsDBNull(dr("campo5")), dr("campo5"), "")
                c5 = IIf(Not IsDBNull(dr("campo6")), dr("campo6"), "")
                c6 = IIf(Not IsDBNull(dr("campo7")), dr("campo7"), "")
                c7 = IIf(Not IsDBNull(dr("campo8")), dr("campo8"), "")
                c8 = IIf(Not IsDBNull(dr("campo9")), dr("campo9"), "")
                c9 = IIf(Not IsDBNull(dr("campo10")), dr("campo10"), "")
                c10 = IIf(Not IsDBNull(dr("campo11")), dr("campo11"), "")
                c11 = IIf(Not IsDBNull(dr("campo13")), dr("campo13"), "")
                c12 = IIf(Not IsDBNull(dr("campo14")), dr("campo14"), "")
                c13 = IIf(Not IsDBNull(dr("campo15")), dr("campo15"), "")
                c14 = IIf(Not IsDBNull(dr("campo16")), dr("campo16"), "")
                c15 = IIf(Not IsDBNull(dr("campo17")), dr("campo17"), "")
                c16 = IIf(Not IsDBNull(dr("campo18")), dr("campo18"), "")
                c17 = IIf(Not IsDBNull(dr("campo19")), dr("campo19"), "")
                c18 = IIf(Not IsDBNull(dr("campo20")), dr("campo20"), "")
                c19 = IIf(Not IsDBNull(dr("campo21")), dr("campo21"), "")
                c20 = IIf(Not IsDBNull(dr("campo22")), dr("campo22"), "")
                c21 = IIf(Not IsDBNull(dr("campo23")), dr("campo23"), "")
                c22 = IIf(Not IsDBNull(dr("campo24")), dr("campo24"), "")
                c23 = IIf(Not IsDBNull(dr("campo25")), dr("campo25"), "")
                c24 = IIf(Not IsDBNull(dr("campo27")), dr("campo27"), "")
                c25 = IIf(Not IsDBNull(dr("campo30")), dr("campo30"), "")
                c26 = IIf(Not IsDBNull(dr("campo31")), dr("campo31"), "")
                c27 = IIf(Not IsDBNull(dr("campo32")), dr("campo32"), "")

                ' The line is rebuilt from empty for every row, so no text carries over from the
                ' previous employee.
                sLinea = ""
                ' The key column appears only in header mode. Without a header, each line starts
                ' directly with campo1.
                If ProcedeEnca = "SI" Then
                    sLinea = sLinea & c1.Trim & "|"
                End If


                ' A null campo1 becomes 1 and a null campo2 becomes 12. The header labels these
                ' first two positions as the initial and final month, so a missing range is
                ' written as the whole year.
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo1")), dr("campo1"), 1) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo2")), dr("campo2"), 12) & "|"
                campos = campos + 1

                ' Only the c variables are trimmed. Values appended straight from the row, such as
                ' campo12 or campo26, keep any spaces the database returns.
                sLinea = sLinea & c2.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c3.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c4.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c5.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c6.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c7.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c8.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c9.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c10.Trim & "|"
                campos = campos + 1

                ' campo12 sits between the text fields but defaults to 0 rather than "". A null
                ' therefore still writes a value, not an empty field.
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo12")), dr("campo12"), 0) & "|"
                campos = campos + 1

                ' Writes campo13 through campo25 in order, through c11 to c23.
                sLinea = sLinea & c11.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c12.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c13.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c14.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c15.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c16.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c17.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c18.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c19.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c20.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c21.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c22.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c23.Trim & "|"
                campos = campos + 1

                ' campo26 falls between c23 and c24, is read directly from the row and defaults to
                ' "". This keeps the column order campo25, campo26, campo27.
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo26")), dr("campo26"), "") & "|"
                campos = campos + 1

                sLinea = sLinea & c24.Trim & "|"
                campos = campos + 1

                ' campo28 and campo29 default to "", not 0, so a null leaves an empty field
                ' between two separators.
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo28")), dr("campo28"), "") & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo29")), dr("campo29"), "") & "|"
                campos = campos + 1
                ' c25 holds campo30. Its trimmed value also decides, below, whether the
                ' campo33–campo50 block is written.
                sLinea = sLinea & c25.Trim & "|"
                campos = campos + 1
                sLinea = sLinea & c26.Trim & "|"
                campos = campos + 1
                ' Nothing escapes the values. A "|" inside any database value would add an extra
                ' field and shift every later column on that line.
                sLinea = sLinea & c27.Trim & "|"

                ' The campo33–campo50 block, 18 fields, is written when trimmed campo30 is exactly
                ' "1", or always in header mode. For example, with the header off, campo30 "0" and
                ' AsimiladosSalarios False, a line has 32 + 77 = 109 fields. With campo30 "1" it
                ' has 127.
                If c25.Trim = "1" Or ProcedeEnca = "SI" Then

                    campos = campos + 1
                    ' Nulls here become 0. Non-null numbers are turned into text by VB's
                    ' late-bound conversion, which uses the current culture, so the decimal
                    ' separator follows the machine's regional settings.
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo33")), dr("campo33"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo34")), dr("campo34"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo35")), dr("campo35"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo36")), dr("campo36"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo37")), dr("campo37"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo38")), dr("campo38"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo39")), dr("campo39"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo40")), dr("campo40"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo41")), dr("campo41"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo42")), dr("campo42"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo43")), dr("campo43"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo44")), dr("campo44"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo45")), dr("campo45"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo46")), dr("campo46"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo47")), dr("campo47"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo48")), dr("campo48"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo49")), dr("campo49"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo50")), dr("campo50"), 0) & "|"

                End If

                ' The campo51–campo57 block, 7 fields, depends on the caller's AsimiladosSalarios
                ' flag rather than on the row, so it is on or off for every line in the file.
                ' Continuing the example above, 127 fields become 134 when this flag is also True.
                If AsimiladosSalarios = True Or ProcedeEnca = "SI" Then

                    campos = campos + 1
                    ' These seven fields default to 0 when null, like the block above.
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo51")), dr("campo51"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo52")), dr("campo52"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo53")), dr("campo53"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo54")), dr("campo54"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo55")), dr("campo55"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo56")), dr("campo56"), 0) & "|"
                    campos = campos + 1
                    sLinea = sLinea & IIf(Not IsDBNull(dr("campo57")), dr("campo57"), 0) & "|"

                End If

                ' From campo58 through campo134, 77 fields, every line carries each field whatever
                ' the flags. Only the two blocks above change how many fields a line has.
                campos = campos + 1
                ' This tail holds the monetary columns; null becomes 0 here as well, so no field
                ' in the tail is ever left empty.
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo58")), dr("campo58"), 0) & "|"
                campos = campos + 1

                sLinea = sLinea & IIf(Not IsDBNull(dr("campo59")), dr("campo59"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo60")), dr("campo60"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo61")), dr("campo61"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo62")), dr("campo62"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo63")), dr("campo63"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo64")), dr("campo64"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo65")), dr("campo65"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo66")), dr("campo66"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo67")), dr("campo67"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo68")), dr("campo68"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo69")), dr("campo69"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo70")), dr("campo70"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo71")), dr("campo71"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo72")), dr("campo72"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo73")), dr("campo73"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo74")), dr("campo74"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo75")), dr("campo75"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo76")), dr("campo76"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo77")), dr("campo77"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo78")), dr("campo78"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo79")), dr("campo79"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo80")), dr("campo80"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo81")), dr("campo81"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo82")), dr("campo82"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo83")), dr("campo83"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo84")), dr("campo84"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo85")), dr("campo85"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo86")), dr("campo86"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo87")), dr("campo87"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo88")), dr("campo88"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo89")), dr("campo89"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo90")), dr("campo90"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo91")), dr("campo91"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo92")), dr("campo92"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo93")), dr("campo93"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo94")), dr("campo94"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo95")), dr("campo95"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo96")), dr("campo96"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo97")), dr("campo97"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo98")), dr("campo98"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo99")), dr("campo99"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo100")), dr("campo100"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo101")), dr("campo101"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo102")), dr("campo102"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo103")), dr("campo103"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo104")), dr("campo104"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo105")), dr("campo105"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo106")), dr("campo106"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo107")), dr("campo107"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo108")), dr("campo108"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo109")), dr("campo109"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo110")), dr("campo110"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo111")), dr("campo111"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo112")), dr("campo112"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo113")), dr("campo113"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo114")), dr("campo114"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo115")), dr("campo115"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo116")), dr("campo116"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo117")), dr("campo117"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo118")), dr("campo118"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo119")), dr("campo119"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo120")), dr("campo120"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo121")), dr("campo121"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo122")), dr("campo122"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo123")), dr("campo123"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo124")), dr("campo124"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo125")), dr("campo125"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo126")), dr("campo126"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo127")), dr("campo127"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo128")), dr("campo128"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo129")), dr("campo129"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo130")), dr("campo130"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo131")), dr("campo131"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo132")), dr("campo132"), 0) & "|"
                campos = campos + 1
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo133")), dr("campo133"), 0) & "|"
                campos = campos + 1
                ' campo134 is the last field and is still followed by "|", matching the trailing
                ' separator on the header.
                sLinea = sLinea & IIf(Not IsDBNull(dr("campo134")), dr("campo134"), 0) & "|"

                ' WriteLine adds the writer's newline after each line. Lines are buffered by the
                ' writer until the flush or close below.
                SW.WriteLine(sLinea)
                ' Counted only after the line has gone to the writer. If a later row fails, the
                ' lines already counted stay in the file, but the function returns 0 from the
                ' Catch path.
                Total = Total + 1

            Next

            ' Flushing writes the buffered lines; before this point some may still be held in
            ' memory only. The writer and the FileStream are closed once in Finally.
            SW.Flush()
            ' Finally runs before the caller receives Total, so the file is closed by the time the
            ' count comes back.
            Return Total

        Catch ex As Exception
            ' After the message the function runs to its end without a Return, so the Integer
            ' result is the default 0. Any partial file is left on disk.
            MessageBox.Show("GeneraArchivoMelretix2011 : " & ex.Message)
        Finally
            ' Closing the writer also closes the FileStream. After an error it keeps the lines
            ' already written.
            If Not SW Is Nothing Then
                ' SW exists only if both the FileStream and the StreamWriter were created. That is
                ' why the ElseIf branch is needed: it covers a stream opened without a writer.
                SW.Close()
            ElseIf Not FS Is Nothing Then
                ' Reached only when the FileStream opened but the StreamWriter constructor failed.
                ' Without this branch that file handle would stay open.
                FS.Close()
            End If
            ' cn is Nothing if the failure came before the connection was built, such as a file
            ' error. Otherwise the connection is closed whether the query succeeded or not.
            If Not cn Is Nothing Then cn.Close()
        End Try

    End Function



End Class
End Namespace
