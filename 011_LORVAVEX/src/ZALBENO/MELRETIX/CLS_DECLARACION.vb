' Runs the annual-declaration stored procedure for one year and writes one pipe-delimited ASCII
' line per returned row into a file that it creates or overwrites. Each line mixes that row's
' columns with values given once per call (zone, entity, subsidy, assimilated key) and fixed
' placeholder fields, in a fixed order. Null columns become 1 or 12 for the months, empty text for
' names and identifiers, and zero for amounts. On any error the progress marker, the count of
' lines written and the current row key are shown in message boxes. The writer, file stream and
' connection are released in Finally in every case.
Imports System.Data.SqlClient

Namespace ZALBENO.MELRETIX
Partial Public Class CLS_DECLARACION
    Public Shared Function GeneraArchivoMelretix(ByVal File As String, ByVal Anio As String, ByVal Zona As String, ByVal Entidad As String, ByVal Subcidio As Double, ByVal PagoPatron As Boolean, ByVal PagoSeparacion As Boolean, ByVal AsimiladosSalarios As Boolean, ByVal ClaveAsimilados As String) As Integer
        Dim _Table As New DataTable
        Dim _Row As DataRow
        Dim _Conn As SqlConnection = Nothing
        Dim _Cmd As SqlCommand
        Dim _Da As SqlDataAdapter

        ' Both start as Nothing so that Finally can tell which of them was actually created before
        ' a failure.
        Dim FS As System.IO.FileStream = Nothing
        Dim SW As System.IO.StreamWriter = Nothing

        Dim Mes_i As Double
        Dim Mes_f As Double
        Dim mi, mf As String

        Dim cRFC, cCURP As String
        Dim cPaterno, cMaterno As String
        Dim cNombre As String

        Dim _calculo_anual, _tarifa_1989, _tarifa_1991 As Double
        Dim _is_sindicalizado, _is_pagoSeparacion, _is_asimilado As Double

        ' indicador records how far the current row got, from 100 to 900, and contador counts the
        ' lines written so far. Both are shown only in the error message, to locate a failing row
        ' and step.
        Dim indicador, contador As Integer
        Dim Renglon As String
        ' Starts empty so that the error message can still call Trim when the failure happens
        ' before the first row is read.
        Dim Clave As String = ""

        ' These amounts are read into Doubles first so that null becomes 0 and each is printed in
        ' its own slot of the line. _6Z1 is printed twice.
        Dim _6Q1, _6R1, _6U1, _6V1, _6W1, _6X1, _6Y1, _6Z1, _6a1, _6b1 As Double
        Dim _6S1, _6T1 As Double
        Dim _2B, _2F, _2G, _2H, _2I, _2J, _2K, _2L As Double

        Try

            ' FileMode.Create truncates an existing file. The ASCII encoding writes any non-ASCII
            ' character, such as an accented letter in a name, as a question mark.
            FS = New IO.FileStream(File, IO.FileMode.Create)
            SW = New IO.StreamWriter(FS, System.Text.Encoding.ASCII)

            _Conn = New SqlConnection(gCONFIG.SystemConnectionString)
            _Conn.Open()
            _Cmd = New SqlCommand
            _Cmd.Connection = _Conn
            ' CommandTimeout is in seconds, so the procedure may run for a very long time before
            ' the fill gives up.
            _Cmd.CommandTimeout = 30000
            _Cmd.CommandType = CommandType.StoredProcedure

            _Cmd.CommandText = "sp_CLS_DECLARACION_CalculaDeclaracionAnual_"
            ' The year goes in as a string value, and the provider infers the SQL parameter type
            ' from it.
            _Cmd.Parameters.Add("@anio", Anio)

            _Da = New SqlDataAdapter(_Cmd)
            ' The connection is already open, so Fill leaves it open. All rows are loaded before
            ' any line is written.
            _Da.Fill(_Table)

            For Each _Row In _Table.Rows
                Renglon = ""
                indicador = 0
                ' A null key makes CStr throw. The error is then reported with indicador 0 and
                ' ends the whole export.
                Clave = CStr(_Row("CLAVE_TRABAJADOR"))
                indicador = 100
                ' A null start month becomes 1 and a null final month 12, so a row with both months
                ' null reads "01|12". Months below 10 get a leading zero, e.g. 3 gives "03".
                Mes_i = IIf(IsDBNull(_Row("mes_inicial")) = False, _Row("mes_inicial"), 1)
                mi = IIf(Mes_i < 10, "0" & Mes_i.ToString, Mes_i.ToString)
                Mes_f = IIf(IsDBNull(_Row("mes_final")) = False, _Row("mes_final"), 12)
                mf = IIf(Mes_f < 10, "0" & Mes_f.ToString, Mes_f.ToString)

                ' IIf evaluates both branches and returns an Object, which is converted to String
                ' on assignment.
                cRFC = IIf(IsDBNull(_Row("rfc")) = False, _Row("rfc"), "")
                cCURP = IIf(IsDBNull(_Row("curp")) = False, _Row("curp"), "")
                cPaterno = IIf(IsDBNull(_Row("paterno")) = False, _Row("paterno"), "")
                cMaterno = IIf(IsDBNull(_Row("materno")) = False, _Row("materno"), "")
                cNombre = IIf(IsDBNull(_Row("nombre")) = False, _Row("nombre"), "")

                ' Double.ToString uses the current culture. So 1234.5 prints as 1234.5 or as
                ' 1234,5, depending on the culture's decimal separator.
                _calculo_anual = IIf(IsDBNull(_Row("calculo_anual")) = False, _Row("calculo_anual"), 0)
                _tarifa_1989 = IIf(IsDBNull(_Row("tarifa_ejer")) = False, _Row("tarifa_ejer"), 0)
                _tarifa_1991 = IIf(IsDBNull(_Row("tarifa_1991")) = False, _Row("tarifa_1991"), 0)
                _is_sindicalizado = IIf(IsDBNull(_Row("is_sindicalizado")) = False, _Row("is_sindicalizado"), 0)
                _is_asimilado = IIf(IsDBNull(_Row("is_asimilado")) = False, _Row("is_asimilado"), 0)
                _is_pagoSeparacion = IIf(IsDBNull(_Row("is_pagoSeparacion")) = False, _Row("is_pagoSeparacion"), 0)

                'REGISTRO DE INGRESOS NUEVOS PARA USO SAT
                indicador = 200
                ' Every field, including the last, is followed by a pipe, so each line ends with a
                ' pipe. The first fields are start month, end month, RFC, CURP, the three name
                ' parts, zone, the three calculation values, subsidy, union flag, assimilated key
                ' and entity.
                Renglon = mi.Trim & "|"
                Renglon = Renglon & mf.Trim & "|"
                Renglon = Renglon & cRFC.Trim & "|"
                Renglon = Renglon & cCURP.Trim & "|"
                Renglon = Renglon & cPaterno.Trim & "|"
                Renglon = Renglon & cMaterno.Trim & "|"
                Renglon = Renglon & cNombre.Trim & "|"
                Renglon = Renglon & Zona & "|"
                Renglon = Renglon & _calculo_anual.ToString & "|"
                Renglon = Renglon & _tarifa_1989.ToString & "|"
                Renglon = Renglon & _tarifa_1991.ToString & "|"
                ' The subsidy is fixed at four decimals, so 0.5 prints as 0.5000. The separator
                ' still follows the current culture.
                Renglon = Renglon & Format(Subcidio, "0.0000") & "|"
                Renglon = Renglon & _is_sindicalizado.ToString & "|"
                ' With AsimiladosSalarios False, the field is 0 whatever ClaveAsimilados holds.
                Renglon = Renglon & IIf(AsimiladosSalarios = True, ClaveAsimilados, "0") & "|"
                Renglon = Renglon & Entidad.Trim & "|"
                ' Eleven empty fields follow, then a literal 0, then two more empty fields,
                ' keeping later values in their positions.
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "0|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                indicador = 300
                ' The separation flag prints as 1 or 0, followed by the fixed values 2 and 1.
                Renglon = Renglon & _is_pagoSeparacion.ToString & "|"
                Renglon = Renglon & "2|"
                Renglon = Renglon & "1|"
                'INGRESOS A TRAVES DE SENTENCIAS JUDICIALES O EXTRAJUDICIALES DEL ISR
                indicador = 400
                ' Only a flag of exactly 1 adds these eighteen fields. For any other value they
                ' are left out entirely, so lines for such rows have eighteen fewer fields. The
                ' values are written as the column's own text, not through Double, and null
                ' becomes 0.
                If _is_pagoSeparacion = 1 Then
                    indicador = 450
                    'L
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3O")) = False, _Row("_3O"), "0") & "|"
                    'M
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3P")) = False, _Row("_3P"), "0") & "|"
                    'N
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3Q")) = False, _Row("_3Q"), "0") & "|"
                    'O
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3R")) = False, _Row("_3R"), "0") & "|"
                    'P
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3S")) = False, _Row("_3S"), "0") & "|"
                    'Q
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3T")) = False, _Row("_3T"), "0") & "|"
                    'R
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3U")) = False, _Row("_3U"), "0") & "|"
                    'S
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3V")) = False, _Row("_3V"), "0") & "|"
                    'T
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3W")) = False, _Row("_3W"), "0") & "|"
                    'U
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3X")) = False, _Row("_3X"), "0") & "|"
                    'X
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3a")) = False, _Row("_3a"), "0") & "|"
                    'Y
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3b")) = False, _Row("_3b"), "0") & "|"
                    'Z
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3c")) = False, _Row("_3c"), "0") & "|"
                    'AA
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3d")) = False, _Row("_3d"), "0") & "|"
                    'AB
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3e")) = False, _Row("_3e"), "0") & "|"
                    'AC
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3f")) = False, _Row("_3f"), "0") & "|"
                    'AD
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3g")) = False, _Row("_3g"), "0") & "|"
                    'AE
                    Renglon = Renglon & IIf(IsDBNull(_Row("_3h")) = False, _Row("_3h"), "0") & "|"

                End If
                'INGRESOS ACUMULABLES EN SALARIOS Y ASIMILABLES EN OTRAS MODALIDADES
                indicador = 500
                If (AsimiladosSalarios = True) Then
                End If
                'INGRESOS POR SALARIOS Y SUJETOS A DEDUCCIONES PROPIAS DE SALARIOS(2006)
                indicador = 600
                ' Twenty-eight pairs of fields follow, for _5_1 through _5_28, each pair written
                ' as the gr column and then the ex column. That gives fifty-six fields, with null
                ' written as 0.
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_1_gr")) = False, _Row("_5_1_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_1_ex")) = False, _Row("_5_1_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_2_gr")) = False, _Row("_5_2_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_2_ex")) = False, _Row("_5_2_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_3_gr")) = False, _Row("_5_3_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_3_ex")) = False, _Row("_5_3_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_4_gr")) = False, _Row("_5_4_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_4_ex")) = False, _Row("_5_4_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_5_gr")) = False, _Row("_5_5_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_5_ex")) = False, _Row("_5_5_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_6_gr")) = False, _Row("_5_6_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_6_ex")) = False, _Row("_5_6_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_7_gr")) = False, _Row("_5_7_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_7_ex")) = False, _Row("_5_7_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_8_gr")) = False, _Row("_5_8_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_8_ex")) = False, _Row("_5_8_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_9_gr")) = False, _Row("_5_9_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_9_ex")) = False, _Row("_5_9_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_10_gr")) = False, _Row("_5_10_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_10_ex")) = False, _Row("_5_10_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_11_gr")) = False, _Row("_5_11_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_11_ex")) = False, _Row("_5_11_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_12_gr")) = False, _Row("_5_12_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_12_ex")) = False, _Row("_5_12_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_13_gr")) = False, _Row("_5_13_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_13_ex")) = False, _Row("_5_13_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_14_gr")) = False, _Row("_5_14_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_14_ex")) = False, _Row("_5_14_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_15_gr")) = False, _Row("_5_15_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_15_ex")) = False, _Row("_5_15_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_16_gr")) = False, _Row("_5_16_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_16_ex")) = False, _Row("_5_16_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_17_gr")) = False, _Row("_5_17_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_17_ex")) = False, _Row("_5_17_ex"), "0") & "|"
                ' The marker is moved midway through the block so that an error message narrows
                ' the failure to the first or second half of the pairs.
                indicador = 700

                Renglon = Renglon & IIf(IsDBNull(_Row("_5_18_gr")) = False, _Row("_5_18_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_18_ex")) = False, _Row("_5_18_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_19_gr")) = False, _Row("_5_19_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_19_ex")) = False, _Row("_5_19_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_20_gr")) = False, _Row("_5_20_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_20_ex")) = False, _Row("_5_20_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_21_gr")) = False, _Row("_5_21_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_21_ex")) = False, _Row("_5_21_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_22_gr")) = False, _Row("_5_22_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_22_ex")) = False, _Row("_5_22_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_23_gr")) = False, _Row("_5_23_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_23_ex")) = False, _Row("_5_23_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_24_gr")) = False, _Row("_5_24_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_24_ex")) = False, _Row("_5_24_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_25_gr")) = False, _Row("_5_25_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_25_ex")) = False, _Row("_5_25_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_26_gr")) = False, _Row("_5_26_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_26_ex")) = False, _Row("_5_26_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_27_gr")) = False, _Row("_5_27_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_27_ex")) = False, _Row("_5_27_ex"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_28_gr")) = False, _Row("_5_28_gr"), "0") & "|"
                Renglon = Renglon & IIf(IsDBNull(_Row("_5_28_ex")) = False, _Row("_5_28_ex"), "0") & "|"

                indicador = 800
                ' Reading these columns into Double sends every value through Double.ToString.
                ' Their print order below differs from the order they are read in.
                _6Q1 = IIf(IsDBNull(_Row("_6Q1")) = False, _Row("_6Q1"), 0)
                _6R1 = IIf(IsDBNull(_Row("_6R1")) = False, _Row("_6R1"), 0)
                _6U1 = IIf(IsDBNull(_Row("_6U1")) = False, _Row("_6U1"), 0)
                _6V1 = IIf(IsDBNull(_Row("_6V1")) = False, _Row("_6V1"), 0)
                _6W1 = IIf(IsDBNull(_Row("_6W1")) = False, _Row("_6W1"), 0)
                _6X1 = IIf(IsDBNull(_Row("_6X1")) = False, _Row("_6X1"), 0)
                _6Y1 = IIf(IsDBNull(_Row("_6Y1")) = False, _Row("_6Y1"), 0)
                _6Z1 = IIf(IsDBNull(_Row("_6Z1")) = False, _Row("_6Z1"), 0)
                _6a1 = IIf(IsDBNull(_Row("_6a1")) = False, _Row("_6a1"), 0)
                _6b1 = IIf(IsDBNull(_Row("_6b1")) = False, _Row("_6b1"), 0)
                _6S1 = IIf(IsDBNull(_Row("_6S1")) = False, _Row("_6S1"), 0)
                _6T1 = IIf(IsDBNull(_Row("_6T1")) = False, _Row("_6T1"), 0)

                _2I = IIf(IsDBNull(_Row("_2I")) = False, _Row("_2I"), 0)
                _2J = IIf(IsDBNull(_Row("_2J")) = False, _Row("_2J"), 0)
                _2B = IIf(IsDBNull(_Row("_2B")) = False, _Row("_2B"), 0)
                _2F = IIf(IsDBNull(_Row("_2F")) = False, _Row("_2F"), 0)
                _2G = IIf(IsDBNull(_Row("_2G")) = False, _Row("_2G"), 0)
                _2H = IIf(IsDBNull(_Row("_2H")) = False, _Row("_2H"), 0)
                _2K = IIf(IsDBNull(_Row("_2K")) = False, _Row("_2K"), 0)
                _2L = IIf(IsDBNull(_Row("_2L")) = False, _Row("_2L"), 0)
                indicador = 900
                ' The order is: a literal 0, _6U1, five empty fields, then the section-6 and
                ' section-2 values, _6Z1 again, and a final literal 0.
                Renglon = Renglon & "0|"
                Renglon = Renglon & _6U1.ToString & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & "|"
                Renglon = Renglon & _6Z1.ToString & "|"
                Renglon = Renglon & _6Q1.ToString & "|"
                Renglon = Renglon & _6R1.ToString & "|"
                Renglon = Renglon & _6V1.ToString & "|"
                Renglon = Renglon & _6W1.ToString & "|"
                Renglon = Renglon & _6X1.ToString & "|"
                Renglon = Renglon & _6Y1.ToString & "|"
                Renglon = Renglon & _6a1.ToString & "|"
                Renglon = Renglon & _6b1.ToString & "|"
                Renglon = Renglon & _6S1.ToString & "|"
                Renglon = Renglon & _6T1.ToString & "|"
                Renglon = Renglon & _2I.ToString & "|"
                Renglon = Renglon & _2J.ToString & "|"
                Renglon = Renglon & _2B.ToString & "|"
                Renglon = Renglon & _2F.ToString & "|"
                Renglon = Renglon & _2G.ToString & "|"
                Renglon = Renglon & _2H.ToString & "|"
                Renglon = Renglon & _2K.ToString & "|"
                Renglon = Renglon & _2L.ToString & "|"
                Renglon = Renglon & _6Z1.ToString & "|"
                Renglon = Renglon & "0|"

                ' WriteLine ends each record with the writer's newline sequence. contador is
                ' incremented only after the write, so on error it equals the rows already
                ' written, and the failing row is the next one.
                SW.WriteLine(Renglon)
                contador = contador + 1
            Next

            ' Flushing writes the buffered lines. The writer and the file stream are closed once
            ' in Finally.
            SW.Flush()

        Catch ex As Exception
            ' The exception is not rethrown. After the messages, control passes through Finally
            ' and the function returns normally.
            MessageBox.Show("GeneraArchivoMelretix : " & ex.Message)
            MessageBox.Show("Indicador: " & indicador.ToString & " ;Contador: " & contador.ToString & " ;Clave: " & Clave.Trim)
        Finally
            ' Closing the writer also closes the file stream. After an error it keeps the lines
            ' already written.
            If SW IsNot Nothing Then
                SW.Dispose()
            ElseIf FS IsNot Nothing Then
                ' The file stream is disposed directly only when it was opened but the writer
                ' around it was never created.
                FS.Dispose()
            End If
            ' Disposing the connection also closes it, whether or not the procedure call
            ' succeeded.
            If _Conn IsNot Nothing Then _Conn.Dispose()
        End Try
    End Function

End Class
End Namespace
