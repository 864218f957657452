' Builds a pipe-delimited ASCII text file with one line for each row returned by a stored
' procedure that computes an annual declaration per worker for the year given. The single method
' opens the output file and runs the procedure with the year, the annual day count and two flags.
' It then walks the rows in order, turning columns campo1 to campo134 into fields, each followed
' by "|". Two blocks of columns are written only under conditions: one depends on a per-row value,
' the other on the AsimiladosSalarios argument, so lines of the same run can have different field
' counts. The returned line count and the progress counters shown on error tell how far a run got.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT.MELRETIX

    Partial Public Class CLS_DECLARACION

#Region "Metodos Generador Melretix 2009"
        ''' <summary>
        ''' Returns the number of lines written. The result is assigned only after every row has
        ''' been written and the writer flushed, so any exception leaves the Integer default of 0. A
        ''' result set with no rows also returns 0, so 0 alone doesn't separate an empty run from a
        ''' failed one. Errors are reported in message boxes and not raised to the caller.
        ''' </summary>
        Public Shared Function GeneraArchivoMelretix2009(ByVal File As String, ByVal Anio As String, ByVal Zona As String, ByVal Entidad As String, ByVal Subcidio As Double, ByVal PagoPatron As Boolean, ByVal PagoSeparacion As Boolean, ByVal AsimiladosSalarios As Boolean, ByVal ClaveAsimilados As String, ByVal DiasAnual As Integer) As Integer

            ' The whole result set is loaded into this table before the first line is written, so
            ' writing starts only after the procedure has finished.
            Dim dt As New DataTable
            Dim dr As DataRow
            ' cn, dmp and sw start as Nothing outside the Try so the Finally block can tell which
            ' of them were created before a failure.
            Dim cn As SqlConnection = Nothing
            Dim cm As SqlCommand
            Dim da As SqlDataAdapter
            Dim dato As String
            Dim dmp As System.IO.FileStream = Nothing
            Dim sw As System.IO.StreamWriter = Nothing
            ' Starts at 0 by default and counts lines handed to the writer; the error message
            ' shows it to tell how many complete rows came before the failing one.
            Dim Contador As Integer
            ' Reset for each row and raised once per field, so when a read throws it holds the
            ' number of fields already in dato for the current line, not the campo column number.
            Dim indicador As Integer
            ' Starts as "" so the Trim in the Catch block works even when the error happens before
            ' the first row is reached.
            Dim clave As String = ""
            ' These strings are filled once per row from campo3 to campo32, with null mapped to
            ' "", and are trimmed when appended; SDIF also decides whether the optional block
            ' below is written.
            Dim Curp, Nombre, ApellidoP, ApellidoM, DelegacionIMSS, ClaveEntidad, NumeroCredito, ClaveFolio, TipoCredito, DiasLaborados, Exhibicion, IngresoX10, Ingreso8S, IngresoParaISR, ISRMTOA, ISRMTOB, ISRMTOC, ISRMTOD, ISRExhib, IngresoBoniDVar, ISRBoniDVar, Factor, CreditoFiscal, SDIF, SalarioMensualIntegradoFijo, SDIVFS As String


            Try

                ' FileMode.Create creates the file or truncates an existing one, so running again
                ' with the same path replaces the earlier output instead of appending to it.
                dmp = New System.IO.FileStream(File, IO.FileMode.Create)

                ' Encoding.ASCII writes any non-ASCII character, such as an accented letter or Ñ
                ' in a name, as "?".
                sw = New System.IO.StreamWriter(dmp, System.Text.Encoding.ASCII)
                ' The connection is opened before the adapter runs; because it is already open,
                ' Fill leaves it open, and the Finally block closes it.
                cn = New SqlConnection(gCONFIG.SystemConnectionString)
                cn.Open()
                cm = New SqlCommand
                cm.Connection = cn
                ' CommandTimeout is in seconds, so 30000 lets the procedure run for about 8 hours
                ' 20 minutes before the call fails.
                cm.CommandTimeout = 30000
                cm.CommandType = CommandType.StoredProcedure
                ' The procedure must return a CLAVE_TRABAJADOR column and columns named campo1 to
                ' campo134; a missing one throws when the code first reads it by name.
                cm.CommandText = "sp_CLS_DECLARACION_CalculaDeclaracionAnual2009_"
                ' Each parameter's SQL type is inferred from the value passed: @anio goes as text
                ' because Anio is a String, @DiasAnual as an integer, and the two Boolean flags as
                ' bit.
                cm.Parameters.Add("@anio", Anio)
                cm.Parameters.Add("@DiasAnual", DiasAnual)
                cm.Parameters.Add("@asimilados", AsimiladosSalarios)
                cm.Parameters.Add("@PagoPatron", PagoPatron)
                da = New SqlDataAdapter(cm)
                ' A timeout or a procedure error here jumps to Catch with Contador and indicador
                ' both 0; by then the output file has already been created or truncated, but
                ' nothing has been written to it.
                da.Fill(dt)

                ' Rows are taken in the order the procedure returns them, and each row yields
                ' exactly one line, so the file's line order follows the result set's row order.
                For Each dr In dt.Rows
                    indicador = 0
                    ' Set before any field is read so the error message names the row in progress;
                    ' unlike the campo columns this one has no DBNull check, and converting a null
                    ' to String throws, leaving clave at the previous row's key.
                    clave = dr("CLAVE_TRABAJADOR")

                    ' IIf evaluates both branches and returns Object, which is converted to String
                    ' on assignment; a missing column throws here while indicador is still 0.
                    Curp = IIf(Not IsDBNull(dr("campo3")), dr("campo3"), "")
                    Nombre = IIf(Not IsDBNull(dr("campo4")), dr("campo4"), "")
                    ApellidoP = IIf(Not IsDBNull(dr("campo5")), dr("campo5"), "")
                    ApellidoM = IIf(Not IsDBNull(dr("campo6")), dr("campo6"), "")
                    DelegacionIMSS = IIf(Not IsDBNull(dr("campo7")), dr("campo7"), "")
                    ClaveEntidad = IIf(Not IsDBNull(dr("campo8")), dr("campo8"), "")
                    NumeroCredito = IIf(Not IsDBNull(dr("campo9")), dr("campo9"), "")
                    ClaveFolio = IIf(Not IsDBNull(dr("campo10")), dr("campo10"), "")
                    TipoCredito = IIf(Not IsDBNull(dr("campo11")), dr("campo11"), "")
                    ' campo12 is skipped in this group because it is appended inline further down,
                    ' with a numeric default of 0 instead of "".
                    DiasLaborados = IIf(Not IsDBNull(dr("campo13")), dr("campo13"), "")
                    Exhibicion = IIf(Not IsDBNull(dr("campo14")), dr("campo14"), "")
                    IngresoX10 = IIf(Not IsDBNull(dr("campo15")), dr("campo15"), "")
                    Ingreso8S = IIf(Not IsDBNull(dr("campo16")), dr("campo16"), "")
                    IngresoParaISR = IIf(Not IsDBNull(dr("campo17")), dr("campo17"), "")
                    ISRMTOA = IIf(Not IsDBNull(dr("campo18")), dr("campo18"), "")
                    ISRMTOB = IIf(Not IsDBNull(dr("campo19")), dr("campo19"), "")
                    ISRMTOC = IIf(Not IsDBNull(dr("campo20")), dr("campo20"), "")
                    ISRMTOD = IIf(Not IsDBNull(dr("campo21")), dr("campo21"), "")
                    ISRExhib = IIf(Not IsDBNull(dr("campo22")), dr("campo22"), "")
                    IngresoBoniDVar = IIf(Not IsDBNull(dr("campo23")), dr("campo23"), "")
                    ISRBoniDVar = IIf(Not IsDBNull(dr("campo24")), dr("campo24"), "")
                    Factor = IIf(Not IsDBNull(dr("campo25")), dr("campo25"), "")
                    ' campo26, campo28 and campo29 are not copied into variables; they are
                    ' appended inline later with a default of "".
                    CreditoFiscal = IIf(Not IsDBNull(dr("campo27")), dr("campo27"), "")
                    SDIF = IIf(Not IsDBNull(dr("campo30")), dr("campo30"), "")
                    SalarioMensualIntegradoFijo = IIf(Not IsDBNull(dr("campo31")), dr("campo31"), "")
                    SDIVFS = IIf(Not IsDBNull(dr("campo32")), dr("campo32"), "")


                    '-----------------
                    '-----Registro Patronal
                    '-----------------
                    dato = ""
                    ' Each line starts again from campo1. A null campo1 is written as 1 and a null
                    ' campo2 as 12, so a row with campo1 "A" and null campo2 begins "A|12|".
                    dato = IIf(Not IsDBNull(dr("campo1")), dr("campo1"), 1) & "|"
                    ' In this first group the counter is raised after each append, so once campo1
                    ' is written indicador is 1, matching the one field now in dato.
                    indicador = indicador + 1
                    '-----------------
                    '-----Version del archivo
                    '-----------------
                    dato = dato & IIf(Not IsDBNull(dr("campo2")), dr("campo2"), 12) & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Curp
                    '-----------------
                    dato = dato & Curp.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Nombre
                    '-----------------
                    dato = dato & Nombre.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ApellidoP
                    '-----------------
                    dato = dato & ApellidoP.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ApellidoM
                    '-----------------
                    dato = dato & ApellidoM.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Delegacion IMSS
                    '-----------------
                    dato = dato & DelegacionIMSS.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Clave Entidad
                    '-----------------
                    dato = dato & ClaveEntidad.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Numero Credito
                    '-----------------
                    dato = dato & NumeroCredito.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Clave Folio
                    '-----------------
                    dato = dato & ClaveFolio.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Tipo Credito
                    '-----------------
                    dato = dato & TipoCredito.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----factor
                    '-----------------
                    dato = dato & IIf(Not IsDBNull(dr("campo12")), dr("campo12"), 0) & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----DiasLaborados
                    '-----------------
                    dato = dato & DiasLaborados.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Exhibicion
                    '-----------------
                    dato = dato & Exhibicion.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----IngresoX10
                    '-----------------
                    dato = dato & IngresoX10.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Ingreso8S
                    '-----------------
                    dato = dato & Ingreso8S.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----IngresoParaISR
                    '-----------------
                    dato = dato & IngresoParaISR.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ISRMTOA
                    '-----------------
                    dato = dato & ISRMTOA.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ISRMTOB
                    '-----------------
                    dato = dato & ISRMTOB.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ISRMTOC
                    '-----------------
                    dato = dato & ISRMTOC.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ISRMTOD
                    '-----------------
                    dato = dato & ISRMTOD.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ISRExhib
                    '-----------------
                    dato = dato & ISRExhib.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----IngresoBoniDVar
                    '-----------------
                    dato = dato & IngresoBoniDVar.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ISRBoniDVar
                    '-----------------
                    dato = dato & ISRBoniDVar.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----Factor
                    '-----------------
                    dato = dato & Factor.Trim() & "|"
                    indicador = indicador + 1

                    '-----------------
                    '-----Reporte Anual 2009
                    '-----------------
                    '------------campo26
                    dato = dato & IIf(Not IsDBNull(dr("campo26")), dr("campo26"), "") & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----SubsidioPagado
                    '-----------------
                    dato = dato & CreditoFiscal.Trim() & "|"
                    indicador = indicador + 1
                    '------------campo28
                    dato = dato & IIf(Not IsDBNull(dr("campo28")), dr("campo28"), "") & "|"
                    indicador = indicador + 1
                    '------------campo29
                    dato = dato & IIf(Not IsDBNull(dr("campo29")), dr("campo29"), "") & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----ExcedeLimite
                    '-----------------
                    dato = dato & SDIF.Trim() & "|"
                    indicador = indicador + 1
                    '-----------------
                    '-----SalarioMensualIntegradoFijo
                    '-----------------
                    dato = dato & SalarioMensualIntegradoFijo.Trim() & "|"
                    ' After this append indicador is 31. campo32 follows without an increment, and
                    ' from campo33 on each increment comes before its append, so whenever a read
                    ' throws, indicador still equals the number of fields already in dato.
                    indicador = indicador + 1
                    '-----------------
                    '-----EsAsimilado
                    '-----------------
                    dato = dato & SDIVFS.Trim() & "|"
                    '-----------------
                    '-----Facila mensual  si
                    '-----------------
                    If SDIF.Trim() = "1" Then

                        ' This block runs only when campo30 trims to exactly "1": a null gives ""
                        ' and skips it, and so does a value such as "1.00". When it runs, it adds
                        ' 18 fields, campo33 to campo50, with nulls written as 0.
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo33")), dr("campo33"), 0) & "|"
                        '-----------------
                        '-----Facila diferencia  si
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo34")), dr("campo34"), 0) & "|"
                        '-----------------
                        '-----SDIF
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo35")), dr("campo35"), 0) & "|"
                        '-----------------
                        '-----limite anterior
                        '-----------------
                        indicador = indicador + 1
                        ' The fields in this block are written strictly in campo order, so a
                        ' reader finds campo36 as the 36th field only on lines where the block was
                        ' written.
                        dato = dato & IIf(Not IsDBNull(dr("campo36")), dr("campo36"), 0) & "|"
                        '-----------------
                        '-----Limite actual
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo37")), dr("campo37"), 0) & "|"
                        '-----------------
                        '-----Exedente anterior
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo38")), dr("campo38"), 0) & "|"
                        '-----------------
                        '-----Exedente ACTUAL
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo39")), dr("campo39"), 0) & "|"
                        '-----------------
                        '-----(ObtenMontoMaximo.Fields("")Factor) 
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo40")), dr("campo40"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Ingresa E trabajador 
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo41")), dr("campo41"), 0) & "|"
                        '-----------------
                        '-----Parte exendente cuota 
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo42")), dr("campo42"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Seguro 
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo43")), dr("campo43"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Retiro
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo44")), dr("campo44"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Cesantia
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo45")), dr("campo45"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Guarderia
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo46")), dr("campo46"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Aport Pat
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo47")), dr("campo47"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Estatal Pat
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo48")), dr("campo48"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Cesantia Pat
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo49")), dr("campo49"), 0) & "|"
                        '-----------------
                        '-----Parte exendente Impuesto Est
                        '-----------------
                        indicador = indicador + 1
                        ' When this block is written, the line holds 50 fields at this point (32
                        ' plus 18); otherwise it holds 32.
                        dato = dato & IIf(Not IsDBNull(dr("campo50")), dr("campo50"), 0) & "|"
                    End If
                    '-----------------
                    '-----Pagos Separacion por indemnizacion
                    '-----------------

                    If AsimiladosSalarios Then

                        ' Controlled by the AsimiladosSalarios argument, so either every line of
                        ' the run has campo51 to campo57 or none does; the same flag was passed to
                        ' the procedure as @asimilados. Nulls are written as 0.
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo51")), dr("campo51"), 0) & "|"
                        '-----------------
                        '-----Pagos Separacion por indemnizacion 90 dias
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo52")), dr("campo52"), 0) & "|"

                        '-----------------
                        '-----Ingreso total antes de la sepracion
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo53")), dr("campo53"), 0) & "|"

                        '-----------------
                        '-----Isr causado A
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo54")), dr("campo54"), 0) & "|"

                        '-----------------
                        '-----IsrMtoB
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo55")), dr("campo55"), 0) & "|"

                        '-----------------
                        '-----IsrMtoC
                        '-----------------
                        indicador = indicador + 1
                        dato = dato & IIf(Not IsDBNull(dr("campo56")), dr("campo56"), 0) & "|"

                        '-----------------
                        '-----IsrMtoD
                        '-----------------
                        indicador = indicador + 1
                        ' After this block a line holds 32, 39, 50 or 57 fields, depending on
                        ' which of the two optional blocks were written.
                        dato = dato & IIf(Not IsDBNull(dr("campo57")), dr("campo57"), 0) & "|"

                    End If

                    '-----------------
                    '-----Totales
                    '-----------------
                    '-----------------
                    '-----IngresoTotalDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    ' The remaining 77 fields, campo58 to campo134, are always written. A line
                    ' therefore has 109 fields with neither optional block, 116 with only the
                    ' AsimiladosSalarios block, 127 with only the campo30 block and 134 with both.
                    ' So the 33rd field is campo33, campo51 or campo58 depending on the case.
                    dato = dato & IIf(Not IsDBNull(dr("campo58")), dr("campo58"), 0) & "|"
                    '-----------------
                    '-----TotalDeduccionDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    ' From here every null is written as 0, so a column the procedure leaves empty
                    ' still takes one position and keeps the later fields aligned.
                    dato = dato & IIf(Not IsDBNull(dr("campo59")), dr("campo59"), 0) & "|"
                    '-----------------
                    '-----SumaTotalDeduccion - SubsidioPagado
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo60")), dr("campo60"), 0) & "|"

                    '-----------------
                    '-----IMSSDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo61")), dr("campo61"), 0) & "|"
                    '-----------------
                    '-----IMSSEnfermedadyMaternidadPatronDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo62")), dr("campo62"), 0) & "|"
                    '-----------------
                    '-----IMSSInvalidezyVidaPatronDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo63")), dr("campo63"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaFijaEmplDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo64")), dr("campo64"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaFijaPatronDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo65")), dr("campo65"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaEnfermedadMaternidadDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo66")), dr("campo66"), 0) & "|"

                    '-----------------
                    '-----IMSSCuotaInvalidezYVidaDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo67")), dr("campo67"), 0) & "|"

                    '-----------------
                    '-----IMSSGuarderiaPrestacionesDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo68")), dr("campo68"), 0) & "|"

                    '-----------------
                    '-----IMSSRetiroDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo69")), dr("campo69"), 0) & "|"

                    '-----------------
                    '-----IMSSCesantiaVejezDiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo70")), dr("campo70"), 0) & "|"

                    '-----------------
                    '-----ImpuestoEstatal1DiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo71")), dr("campo71"), 0) & "|"

                    '-----------------
                    '-----ImpuestoEstatal2DiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo72")), dr("campo72"), 0) & "|"
                    '-----------------
                    '-----ISRExhibicion
                    '-----------------
                    indicador = indicador + 1
                    ' No header or field names are written to the file, so a consumer identifies
                    ' each of these values only by its position in the line.
                    dato = dato & IIf(Not IsDBNull(dr("campo73")), dr("campo73"), 0) & "|"
                    '-----------------
                    '-----ISRCausado5(A)+5(B)+5(C)+5(D)
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo74")), dr("campo74"), 0) & "|"
                    '-----------------
                    '-----ISRBonificacionesDeVariosPeriodos
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo75")), dr("campo75"), 0) & "|"
                    '-----------------
                    '-----IMSSDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo76")), dr("campo76"), 0) & "|"
                    '-----------------
                    '-----IMSSEnfermedadyMaternidadPatronDiasLaboradosDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo77")), dr("campo77"), 0) & "|"
                    '-----------------
                    '-----IMSSInvalidezyVidaPatron10DiasLaborados
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo78")), dr("campo78"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaFijaEmplDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo79")), dr("campo79"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaFijaPatronDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo80")), dr("campo80"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaEnfermedadMaternidadDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo81")), dr("campo81"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaInvalidezYVidaDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo82")), dr("campo82"), 0) & "|"
                    '-----------------
                    '-----IMSSGuarderiaPrestacionesDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo83")), dr("campo83"), 0) & "|"
                    '-----------------
                    '-----IMSSRetiroDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo84")), dr("campo84"), 0) & "|"
                    '-----------------
                    '-----IMSSCesantiaVejezDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo85")), dr("campo85"), 0) & "|"
                    '-----------------
                    '-----ImpuestoEstatal1DiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo86")), dr("campo86"), 0) & "|"
                    '-----------------
                    '-----ImpuestoEstatal2DiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo87")), dr("campo87"), 0) & "|"
                    '-----------------
                    '-----ISRExhibicionX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo88")), dr("campo88"), 0) & "|"
                    '-----------------
                    '-----ISRCAUSADO8SX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo89")), dr("campo89"), 0) & "|"
                    '-----------------
                    '-----ISRBonificVarios X10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo90")), dr("campo90"), 0) & "|"
                    '-----------------
                    '-----IMSS7SDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    ' campo91 and campo92 carry the same label above them, but they are written as
                    ' two separate consecutive fields, one position apart.
                    dato = dato & IIf(Not IsDBNull(dr("campo91")), dr("campo91"), 0) & "|"
                    '-----------------
                    '-----IMSS7SDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo92")), dr("campo92"), 0) & "|"
                    '-----------------
                    '-----IMSS7SInvalidezyVidaPatronDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo93")), dr("campo93"), 0) & "|"
                    '-----------------
                    '-----IMSS7SCuotaFijaEmplDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo94")), dr("campo94"), 0) & "|"
                    '-----------------
                    '-----IMSS7SCuotaFijaPatronDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo95")), dr("campo95"), 0) & "|"
                    '-----------------
                    '-----IMSS7SDiasLaboradosX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo96")), dr("campo96"), 0) & "|"
                    '-----------------
                    '-----IMSSCuotaInvalidezYVidaDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo97")), dr("campo97"), 0) & "|"
                    '-----------------
                    '-----IMSSGuarderiaPrestacionesDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo98")), dr("campo98"), 0) & "|"
                    '-----------------
                    '-----IMSSRetiroDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo99")), dr("campo99"), 0) & "|"
                    '-----------------
                    '-----IMSSCesantiaVejezDiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo100")), dr("campo100"), 0) & "|"
                    '-----------------
                    '-----ImpuestoEstatal1DiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo101")), dr("campo101"), 0) & "|"
                    '-----------------
                    '-----ImpuestoEstatal2DiasLaboradosX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo102")), dr("campo102"), 0) & "|"
                    '-----------------
                    '-----ISRExhibicionX8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo103")), dr("campo103"), 0) & "|"
                    '-----------------
                    '-----ISRCAUSADO7S_X8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo104")), dr("campo104"), 0) & "|"
                    '-----------------
                    '-----ISRBonificVarios_X8
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo105")), dr("campo105"), 0) & "|"
                    '-----------------
                    '-----TOTALISRCAUSADOSDIASLABORADOS
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo106")), dr("campo106"), 0) & "|"
                    '-----------------
                    '-----TOTALIMSSDIASLABORADOS
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo107")), dr("campo107"), 0) & "|"
                    '-----------------
                    '-----TOTALISRCAUSADOSDIASLABORADOSX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo108")), dr("campo108"), 0) & "|"
                    '-----------------
                    '-----TOTALIMSDIASLABORADOSX10
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo109")), dr("campo109"), 0) & "|"
                    '-----------------
                    '-----TOTALISRCAUSADOSDIASLABORADOSX8S
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo110")), dr("campo110"), 0) & "|"
                    '-----------------
                    '-----TOTALIMSSDIASLABORADOSX8S
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo111")), dr("campo111"), 0) & "|"
                    '-----------------
                    '-----IMSS
                    indicador = indicador + 1
                    ' These fields continue the same pattern: each reads one campo column by name,
                    ' writes 0 for a null, and raises indicador first so an error message reports
                    ' the fields completed.
                    dato = dato & IIf(Not IsDBNull(dr("campo112")), dr("campo112"), 0) & "|"
                    '-----------------
                    '-----IMSS7S
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo113")), dr("campo113"), 0) & "|"
                    '-----------------
                    '-----IMSS IngresoParaImssTotal
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo114")), dr("campo114"), 0) & "|"
                    '-----------------
                    '-----IMSS 7S
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo115")), dr("campo115"), 0) & "|"
                    '-----------------
                    '-----PTU
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo116")), dr("campo116"), 0) & "|"
                    '-----------------
                    '-----Subsidio Aplicado LFD al 2008
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo117")), dr("campo117"), 0) & "|"
                    '-----------------
                    '-----Subsidio Aplicado LFD al 2008 X 10
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo118")), dr("campo118"), 0) & "|"
                    '-----------------
                    '-----Subsidio Aplicado LFD al 2008 X 8S
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo119")), dr("campo119"), 0) & "|"
                    '-----------------
                    '-----Subsidio Causado A
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo120")), dr("campo120"), 0) & "|"
                    '-----------------
                    '-----Subsidio Causado B
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo121")), dr("campo121"), 0) & "|"
                    '-----------------
                    '-----Subsidio Causado C
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo122")), dr("campo122"), 0) & "|"
                    '-----------------
                    '-----Subsidio Causado D
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo123")), dr("campo123"), 0) & "|"
                    '-----------------
                    '-----SDIFPromedioR1_25ISR
                    indicador = indicador + 1
                    ' campo124 to campo127 sit at fixed offsets from the end of the line: counting
                    ' back from campo134, campo124 is the eleventh field from the last.
                    dato = dato & IIf(Not IsDBNull(dr("campo124")), dr("campo124"), 0) & "|"
                    '-----------------
                    '-----SDIFPromedio25ISR
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo125")), dr("campo125"), 0) & "|"
                    '-----------------
                    '-----SDIFBimestralR1_25ISR
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo126")), dr("campo126"), 0) & "|"
                    '-----------------
                    '-----SDIFBimestral25ISR
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo127")), dr("campo127"), 0) & "|"
                    '-----------------
                    '-----PTU_2006
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo128")), dr("campo128"), 0) & "|"
                    '-----------------
                    '-----Salario Diario Integrado Promedio Ultimos 5 Bimestres
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo129")), dr("campo129"), 0) & "|"
                    '-----------------
                    '-----AguinaldoPTUFactor
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo130")), dr("campo130"), 0) & "|"
                    '-----------------
                    '-----ISR_AguinalPTUFactor
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo131")), dr("campo131"), 0) & "|"
                    '-----------------
                    '-----IngresoPagadoAguinaldoPTUFactor
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo132")), dr("campo132"), 0) & "|"
                    '-----------------
                    '-----SubsidioPagadoAguinaldoPTUFactor
                    '-----------------
                    indicador = indicador + 1
                    dato = dato & IIf(Not IsDBNull(dr("campo133")), dr("campo133"), 0) & "|"
                    '-----------------
                    '-----DiasTrabajadosAguinaldoPTUFactor
                    '-----------------
                    indicador = indicador + 1
                    ' campo134 is the last field; its trailing "|" means every line ends with a
                    ' delimiter, for example "...|0|", and has one "|" per field.
                    dato = dato & IIf(Not IsDBNull(dr("campo134")), dr("campo134"), 0) & "|"

                    ' WriteLine adds the writer's line terminator after the trailing "|"; the text
                    ' goes into the writer's buffer and isn't necessarily on disk yet.
                    sw.WriteLine(dato)
                    ' Counted after the write, so on error Contador is the number of finished
                    ' lines, and the row being built is not included.
                    Contador = Contador + 1

                Next

                ' Flush writes the buffered text; the last lines reach the file only here. The
                ' writer, and dmp under it, are closed once in Finally.
                sw.Flush()
                ' Assigning to the function name sets the return value; this line is reached only
                ' when every row has been written and the flush has succeeded.
                GeneraArchivoMelretix2009 = Contador

            Catch ex As Exception

                ' Both message boxes are modal, so the Finally cleanup, including closing the file
                ' and connection, waits until the user dismisses them.
                MessageBox.Show("GeneraArchivoMelretix2009 " & ": " & ex.Message)
                ' For example, "Indicador: 57 ;Contador: 3" means three lines were finished and
                ' the fourth row failed after 57 of its fields were built. An error before the
                ' first row shows 0 for both counters and an empty key.
                MessageBox.Show("Indicador: " + indicador.ToString() + " ;Contador: " + Contador.ToString() + " ;Clave: " + clave.Trim())
            Finally
                ' Closing the writer also closes dmp. After an error it keeps the lines already
                ' written.
                If sw IsNot Nothing Then
                    sw.Close()
                ElseIf dmp IsNot Nothing Then
                    ' Reached only when the FileStream opened but the StreamWriter could not be
                    ' created; the file is then closed with nothing written to it.
                    dmp.Close()
                End If
                ' cn stays Nothing only if creating the SqlConnection threw; if Open failed
                ' instead, Close is called on an unopened connection, which SqlConnection allows.
                If cn IsNot Nothing Then cn.Close()
            End Try
        End Function
#End Region

    End Class

End Namespace
