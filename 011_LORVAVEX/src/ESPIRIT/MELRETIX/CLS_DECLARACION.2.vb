' Writes a pipe-delimited ASCII text file with one line per employee row returned by a stored
' procedure for a given year. Each line joins several kinds of value in a fixed field order: the
' row's own columns, with nulls replaced by 0, "0", "1", "12" or empty text; values the caller
' passes in, which are the same on every line; and literal fields. A block of 18 columns is added
' only for rows whose separation flag is 1. A numeric progress marker and a row counter are
' updated as each line is built, so that an error message can say which stage and which employee
' failed. The file writer and the database connection are closed in Finally whether or not the
' loop completes.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Namespace ESPIRIT.MELRETIX
Partial Public Class CLS_DECLARACION

#Region "DECLARACION ANUAL 2007"
    ''' <summary>
    ''' File is created or overwritten, and Anio goes only to the stored procedure. Zona, Entidad,
    ''' Subcidio and, when AsimiladosSalarios is True, ClaveAsimilados are copied unchanged into
    ''' every line. Errors are shown in message boxes rather than thrown to the caller.
    ''' </summary>
    Public Shared Function GeneraArchivoMelretix2007(ByVal File As String, ByVal Anio As String, ByVal Zona As String, ByVal Entidad As String, ByVal Subcidio As Double, ByVal PagoPatron As Boolean, ByVal PagoSeparacion As Boolean, ByVal AsimiladosSalarios As Boolean, ByVal ClaveAsimilados As String) As Integer
        Dim DtEmpleado As New DataTable
        Dim DrEmpleado As DataRow
        Dim Cnn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter
        Dim Line As String
        Dim FileRepEmp As FileStream
        Dim sw As StreamWriter
        Dim MesIni As Double
        Dim MesFin As Double
        Dim MesInicio As String
        Dim MesFinal As String
        Dim Rfc As String
        Dim Curp As String
        Dim ApePat As String
        Dim ApeMat As String
        Dim Nombre_Pemp As String
        Dim CalculoAnual As Double
        Dim TarifaEje As Double
        Dim Tarifa1991 As Double
        Dim SalarioNorm As Double
        Dim Asimilados As Double
        Dim PagoSep As Double
        ' Counts the lines already written; it starts at 0 and is shown in the error message.
        Dim Ind As Integer
        ' A stage marker stepped through 0, 100, 200 and so on up to 900 as each line is built, so
        ' the error message shows which block of fields was being read or written when the
        ' exception occurred.
        Dim indicador As Integer


        ' Starts as an empty string so the Trim call in Catch still works if the failure happens
        ' before the first row is read.
        Dim ClaveTrab As String = ""

        ' These values are read from the row at stage 800 and written at stage 900. Holding them
        ' as Double means they print through Double.ToString, so 1500 prints as "1500" and 1500.5
        ' as "1500.5".
        Dim UniDuplicados As Double
        Dim UniImportes As Double
        Dim UniAjustesMas As Double
        Dim UniAjustesMenos As Double
        Dim UniPostMortem As Double
        Dim PvDuplicados As Double
        Dim PvImportes As Double
        Dim PvAjustesMas As Double
        Dim PvAjustesMenos As Double
        Dim PvSeparacion As Double
        Dim PvPostMortem As Double
        Dim AsimUniDuplicados As Double
        Dim AsimUniImportes As Double
        Dim AsimUniAjustesMas As Double
        Dim AsimUniAjustesMenos As Double
        Dim AsimPvDuplicados As Double
        Dim AsimPvImportes As Double
        Dim AsimPvAjustesMas As Double
        Dim AsimPvAjustesMenos As Double
        Dim AsimUniSeparacion As Double


        Try
            ' FileMode.Create empties an existing file of this name. With ASCII encoding,
            ' characters outside ASCII, such as accented letters in names, are written as "?".
            FileRepEmp = New FileStream(File, FileMode.Create)
            sw = New StreamWriter(FileRepEmp, Text.Encoding.ASCII)
            Cnn = New SqlConnection(gCONFIG.SystemConnectionString)
            Cnn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Cnn
            ' CommandTimeout is in seconds, so this allows the procedure a very long run before
            ' the call times out.
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CLS_DECLARACION_CalculaDeclaracionAnual_"
            ' The year is passed as the string the caller supplied; it is not converted or checked
            ' here.
            Cmd.Parameters.Add("@anio", Anio)

            Adp = New SqlDataAdapter(Cmd)
            ' Fill loads every row into memory before any line is written. A failure here
            ' therefore leaves the newly created file empty.
            Adp.Fill(DtEmpleado)

            'GENERACIÓN DE LA DECLARACION ANUAL DE LOS EMPLEADOS
            For Each DrEmpleado In DtEmpleado.Rows
                ' Line is rebuilt from scratch for each row, and indicador is reset so a stale
                ' stage marker from the previous row is not reported.
                Line = ""
                indicador = 0
                ' The employee key is read before anything else so that an error later in the row
                ' reports it. A DBNull in this column throws, because DBNull cannot be converted
                ' to String.
                ClaveTrab = DrEmpleado("CLAVE_TRABAJADOR")

                indicador = 100
                ' A null start month becomes 1. IIf evaluates both branches, which is harmless
                ' here because both are plain reads.
                MesIni = IIf(Not IsDBNull(DrEmpleado("mes_inicial")), DrEmpleado("mes_inicial"), 1)
                ' Pads the month to two digits: 3 becomes "03", while 11 stays "11".
                MesInicio = IIf(MesIni < 10, "0" & MesIni.ToString, MesIni.ToString)
                ' A null end month becomes 12.
                MesFin = IIf(Not IsDBNull(DrEmpleado("mes_final")), DrEmpleado("mes_final"), 12)
                MesFinal = IIf(MesFin < 10, "0" & MesFin.ToString, MesFin.ToString)
                ' Null text columns become empty strings and are trimmed when written at stage
                ' 200, so a null RFC yields an empty field between two pipes.
                Rfc = IIf(Not IsDBNull(DrEmpleado("rfc")), DrEmpleado("rfc"), "")
                Curp = IIf(Not IsDBNull(DrEmpleado("curp")), DrEmpleado("curp"), "")
                ApePat = IIf(Not IsDBNull(DrEmpleado("paterno")), DrEmpleado("paterno"), "")
                ApeMat = IIf(Not IsDBNull(DrEmpleado("materno")), DrEmpleado("materno"), "")
                Nombre_Pemp = IIf(Not IsDBNull(DrEmpleado("nombre")), DrEmpleado("nombre"), "")
                ' Null numeric columns become 0 and are printed with Double.ToString in the
                ' current culture.
                CalculoAnual = IIf(Not IsDBNull(DrEmpleado("calculo_anual")), DrEmpleado("calculo_anual"), 0)
                TarifaEje = IIf(Not IsDBNull(DrEmpleado("tarifa_ejer")), DrEmpleado("tarifa_ejer"), 0)
                Tarifa1991 = IIf(Not IsDBNull(DrEmpleado("tarifa_1991")), DrEmpleado("tarifa_1991"), 0)
                ' The flag column is stored as a number and written as a field further down the
                ' line.
                SalarioNorm = IIf(Not IsDBNull(DrEmpleado("is_sindicalizado")), DrEmpleado("is_sindicalizado"), 0)
                Asimilados = IIf(Not IsDBNull(DrEmpleado("is_asimilado")), DrEmpleado("is_asimilado"), 0)
                ' PagoSep decides at stage 400 whether the 18 extra fields are written, and it is
                ' also itself written as a field at stage 300.
                PagoSep = IIf(Not IsDBNull(DrEmpleado("is_pagoSeparacion")), DrEmpleado("is_pagoSeparacion"), 0)

                indicador = 200
                ' The first seven fields come from the row and are trimmed. Zona is written
                ' untrimmed and Entidad is trimmed, so the caller controls any spacing in Zona.
                Line = MesInicio.Trim & "|"
                Line = Line & MesFinal.Trim & "|"
                Line = Line & Rfc.Trim & "|"
                Line = Line & Curp.Trim & "|"
                Line = Line & ApePat.Trim & "|"
                Line = Line & ApeMat.Trim & "|"
                Line = Line & Nombre_Pemp.Trim & "|"
                Line = Line & Zona & "|"
                Line = Line & CalculoAnual.ToString & "|"
                Line = Line & TarifaEje.ToString & "|"
                Line = Line & Tarifa1991.ToString & "|"
                ' Only the subsidy has a fixed format, with four decimals: 0.5 is written as
                ' "0.5000", whereas CalculoAnual 0.5 is written as "0.5".
                Line = Line & Format(Subcidio, "0.0000") & "|"
                Line = Line & SalarioNorm.ToString & "|"
                ' When AsimiladosSalarios is True the caller's key is written exactly as given;
                ' otherwise the field is "0".
                Line = Line & IIf(AsimiladosSalarios = True, ClaveAsimilados, "0") & "|"
                Line = Line & Entidad.Trim & "|"
                ' Ten empty fields follow, each adding a bare "|". Their count fixes the position
                ' of every later field, so removing or adding one shifts them all.
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                Line = Line & "" & "|"
                indicador = 300
                ' PagoSep is followed by the literals "2" and "1" on every line, whatever the row
                ' contains.
                Line = Line & PagoSep.ToString & "|"
                Line = Line & "2" & "|"
                Line = Line & "1" & "|"
                indicador = 400
                ' The comparison is exact, so only a value of exactly 1 adds the 18 fields. Lines
                ' for other rows are 18 fields shorter, which means later fields do not sit at the
                ' same position on every line.
                If PagoSep = 1 Then
                    indicador = 450
                    ' Values in this block are concatenated as the row's objects, so they print in
                    ' the column's own text form; a null becomes the string "0".
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3O")), DrEmpleado("_3O"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3P")), DrEmpleado("_3P"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3Q")), DrEmpleado("_3Q"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3R")), DrEmpleado("_3R"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3S")), DrEmpleado("_3S"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3T")), DrEmpleado("_3T"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3U")), DrEmpleado("_3U"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3V")), DrEmpleado("_3V"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3W")), DrEmpleado("_3W"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3X")), DrEmpleado("_3X"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3a")), DrEmpleado("_3a"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3b")), DrEmpleado("_3b"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3c")), DrEmpleado("_3c"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3d")), DrEmpleado("_3d"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3e")), DrEmpleado("_3e"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3f")), DrEmpleado("_3f"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3g")), DrEmpleado("_3g"), "0") & "|"
                    Line = Line & IIf(Not IsDBNull(DrEmpleado("_3h")), DrEmpleado("_3h"), "0") & "|"
                End If
                ' Stage 500 marks the point just after the optional block, so the error marker
                ' separates failures inside that block from the ones that follow.
                indicador = 500

                If AsimiladosSalarios Then
                End If
                indicador = 600
                ' The block holds 28 numbered pairs, each written as two fields in a fixed order
                ' (first "gr", then "ex"), giving 56 fields, with "0" for any null. The stage
                ' marker changes to 700 at pair 18.
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_1_gr")), DrEmpleado("_5_1_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_1_ex")), DrEmpleado("_5_1_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_2_gr")), DrEmpleado("_5_2_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_2_ex")), DrEmpleado("_5_2_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_3_gr")), DrEmpleado("_5_3_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_3_ex")), DrEmpleado("_5_3_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_4_gr")), DrEmpleado("_5_4_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_4_ex")), DrEmpleado("_5_4_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_5_gr")), DrEmpleado("_5_5_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_5_ex")), DrEmpleado("_5_5_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_6_gr")), DrEmpleado("_5_6_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_6_ex")), DrEmpleado("_5_6_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_7_gr")), DrEmpleado("_5_7_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_7_ex")), DrEmpleado("_5_7_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_8_gr")), DrEmpleado("_5_8_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_8_ex")), DrEmpleado("_5_8_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_9_gr")), DrEmpleado("_5_9_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_9_ex")), DrEmpleado("_5_9_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_10_gr")), DrEmpleado("_5_10_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_10_ex")), DrEmpleado("_5_10_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_11_gr")), DrEmpleado("_5_11_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_11_ex")), DrEmpleado("_5_11_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_12_gr")), DrEmpleado("_5_12_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_12_ex")), DrEmpleado("_5_12_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_13_gr")), DrEmpleado("_5_13_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_13_ex")), DrEmpleado("_5_13_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_14_gr")), DrEmpleado("_5_14_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_14_ex")), DrEmpleado("_5_14_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_15_gr")), DrEmpleado("_5_15_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_15_ex")), DrEmpleado("_5_15_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_16_gr")), DrEmpleado("_5_16_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_16_ex")), DrEmpleado("_5_16_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_17_gr")), DrEmpleado("_5_17_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_17_ex")), DrEmpleado("_5_17_ex"), "0") & "|"

                indicador = 700
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_18_gr")), DrEmpleado("_5_18_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_18_ex")), DrEmpleado("_5_18_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_19_gr")), DrEmpleado("_5_19_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_19_ex")), DrEmpleado("_5_19_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_20_gr")), DrEmpleado("_5_20_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_20_ex")), DrEmpleado("_5_20_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_21_gr")), DrEmpleado("_5_21_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_21_ex")), DrEmpleado("_5_21_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_22_gr")), DrEmpleado("_5_22_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_22_ex")), DrEmpleado("_5_22_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_23_gr")), DrEmpleado("_5_23_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_23_ex")), DrEmpleado("_5_23_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_24_gr")), DrEmpleado("_5_24_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_24_ex")), DrEmpleado("_5_24_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_25_gr")), DrEmpleado("_5_25_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_25_ex")), DrEmpleado("_5_25_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_26_gr")), DrEmpleado("_5_26_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_26_ex")), DrEmpleado("_5_26_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_27_gr")), DrEmpleado("_5_27_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_27_ex")), DrEmpleado("_5_27_ex"), "0") & "|"

                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_28_gr")), DrEmpleado("_5_28_gr"), "0") & "|"
                Line = Line & IIf(Not IsDBNull(DrEmpleado("_5_28_ex")), DrEmpleado("_5_28_ex"), "0") & "|"
                indicador = 800
                ' These 20 columns go through Double variables rather than being concatenated
                ' directly. If a column is decimal, 100.00 therefore prints as "100" here, whereas
                ' a value in the 56-field block above keeps the column's own text.
                UniDuplicados = IIf(Not IsDBNull(DrEmpleado("_6Q1")), DrEmpleado("_6Q1"), 0)
                UniImportes = IIf(Not IsDBNull(DrEmpleado("_6R1")), DrEmpleado("_6R1"), 0)
                UniAjustesMas = IIf(Not IsDBNull(DrEmpleado("_6U1")), DrEmpleado("_6U1"), 0)
                UniAjustesMenos = IIf(Not IsDBNull(DrEmpleado("_6V1")), DrEmpleado("_6V1"), 0)
                PvDuplicados = IIf(Not IsDBNull(DrEmpleado("_6W1")), DrEmpleado("_6W1"), 0)
                PvImportes = IIf(Not IsDBNull(DrEmpleado("_6X1")), DrEmpleado("_6X1"), 0)
                PvAjustesMas = IIf(Not IsDBNull(DrEmpleado("_6Y1")), DrEmpleado("_6Y1"), 0)
                PvAjustesMenos = IIf(Not IsDBNull(DrEmpleado("_6Z1")), DrEmpleado("_6Z1"), 0)
                AsimUniDuplicados = IIf(Not IsDBNull(DrEmpleado("_6a1")), DrEmpleado("_6a1"), 0)
                AsimUniImportes = IIf(Not IsDBNull(DrEmpleado("_6b1")), DrEmpleado("_6b1"), 0)
                AsimPvDuplicados = IIf(Not IsDBNull(DrEmpleado("_6S1")), DrEmpleado("_6S1"), 0)
                AsimPvImportes = IIf(Not IsDBNull(DrEmpleado("_6T1")), DrEmpleado("_6T1"), 0)
                AsimUniAjustesMas = IIf(Not IsDBNull(DrEmpleado("_2I")), DrEmpleado("_2I"), 0)
                AsimUniAjustesMenos = IIf(Not IsDBNull(DrEmpleado("_2J")), DrEmpleado("_2J"), 0)
                AsimPvAjustesMas = IIf(Not IsDBNull(DrEmpleado("_2B")), DrEmpleado("_2B"), 0)
                AsimPvAjustesMenos = IIf(Not IsDBNull(DrEmpleado("_2F")), DrEmpleado("_2F"), 0)
                AsimUniSeparacion = IIf(Not IsDBNull(DrEmpleado("_2G")), DrEmpleado("_2G"), 0)
                UniPostMortem = IIf(Not IsDBNull(DrEmpleado("_2H")), DrEmpleado("_2H"), 0)
                PvSeparacion = IIf(Not IsDBNull(DrEmpleado("_2K")), DrEmpleado("_2K"), 0)
                PvPostMortem = IIf(Not IsDBNull(DrEmpleado("_2L")), DrEmpleado("_2L"), 0)
                indicador = 900
                ' The stored values are written in this fixed order, then one more field and the
                ' literal "0". Reordering these lines changes the file layout.
                Line = Line & UniDuplicados.ToString & "|"
                Line = Line & UniImportes.ToString & "|"
                Line = Line & UniAjustesMas.ToString & "|"
                Line = Line & UniAjustesMenos.ToString & "|"
                Line = Line & PvDuplicados.ToString & "|"
                Line = Line & PvImportes.ToString & "|"
                Line = Line & PvAjustesMas.ToString & "|"
                Line = Line & PvAjustesMenos.ToString & "|"
                Line = Line & AsimUniDuplicados.ToString & "|"
                Line = Line & AsimUniImportes.ToString & "|"
                Line = Line & AsimPvDuplicados.ToString & "|"
                Line = Line & AsimPvImportes.ToString & "|"
                Line = Line & AsimUniAjustesMas.ToString & "|"
                Line = Line & AsimUniAjustesMenos.ToString & "|"
                Line = Line & AsimPvAjustesMas.ToString & "|"
                Line = Line & AsimPvAjustesMenos.ToString & "|"
                Line = Line & AsimUniSeparacion.ToString & "|"
                Line = Line & UniPostMortem.ToString & "|"
                Line = Line & PvSeparacion.ToString & "|"
                Line = Line & PvPostMortem.ToString & "|"
                Line = Line & PvAjustesMenos.ToString & "|"
                'NO SE DECLARAN LOS PAGOS DE SEPARACIÓN DE MANERA INDIVIDUAL
                Line = Line & "0" & "|"
                ' WriteLine adds the platform newline after the trailing "|", so every record ends
                ' with a pipe followed by the line break.
                sw.WriteLine(Line)
                ' The counter goes up only after the write. When an error is reported, Ind equals
                ' the number of lines already written, and the failing row is the next one.
                Ind = Ind + 1
            Next
            ' Flushing writes the buffered lines to the file. The writer, and the FileStream
            ' underneath it, are closed once in Finally.
            sw.Flush()
        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller sees a normal return even
            ' when the file is incomplete.
            MessageBox.Show("GeneraArchivoMelretix2007 : " & ex.Message)
            ' This second message gives the stage marker, the count of lines written and the key
            ' of the last row read, which together locate the failing row and field block.
            MessageBox.Show("Indicador: " & indicador.ToString & " ;Contador: " & Ind.ToString & " ;Clave: " & ClaveTrab.Trim)
        Finally
            ' Closing the writer also closes the FileStream. After an error it keeps the lines
            ' already written.
            If sw IsNot Nothing Then
                sw.Close()
            ElseIf FileRepEmp IsNot Nothing Then
                ' Only reached when the StreamWriter was never created, for example if its
                ' constructor failed, so the file handle is still released.
                FileRepEmp.Close()
            End If
            ' Closing an already closed SqlConnection does nothing, so this line runs on both the
            ' success path and the error path.
            If Cnn IsNot Nothing Then Cnn.Close()
        End Try
    End Function
#End Region


End Class
End Namespace
