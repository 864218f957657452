' Builds fixed-width text files for Banorte from DataTables: an enrollment file of 347-character
' records, a payroll file of 165-character records, and a file of 330-character header, detail and
' trailer records. Each function opens a StreamWriter on the given path, writes a header, loops
' over the rows to write one detail record each, closes the stream, reports success in a
' MessageBox and opens the file through Process.Start. Fields are padded or cut with Mid over
' blocks of spaces or zeros, or with InsertaCaracterEnCadena and its related helpers. Every record
' is built by concatenation in a fixed field order, so changing one width moves every later
' position. Exceptions inside each function are shown in a MessageBox and are not passed on to the
' caller.
Imports System.IO

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the enrollment file: one "H" header, then one "D" record per row of DatosAlta, each
    ''' cut to 347 characters. Some values come from form text boxes (txtCliente, txtConsecutivo,
    ''' txtSucursal) rather than from the parameters. The file is created as soon as the
    ''' StreamWriter opens, so an exception partway through leaves the records already written on
    ''' disk.
    ''' </summary>
    Public Function LayOut_Altas_Banorte(ByVal DatosAlta As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Cliente As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal OfiGestora As String, ByVal DescLote As String, ByVal Producto As String, ByVal ProdVales As String, ByVal ProdNomina As String, ByVal SucursalKit As String) As Integer 'Implementacion para la conexón del archivo de texto Banorte. 07/abr.2016
        ' The writer is created before the Try so that Finally can close it; an invalid path
        ' throws here, outside the Catch, and reaches the caller.
        Dim objstream As New StreamWriter(archivo.Trim)
        Dim RFC1 As String
        Dim DR As DataRow
        Dim total As Integer = 0
        Dim Cadena, nombre, registro As String
        Dim Dato As String
        Dim CtaCliente As String
        Dim Paterno As String
        Dim MaternoTemp As String
        ' Fifty spaces and fifty zeros serve as padding sources: Mid(value & Espacios, 1, n) pads
        ' right or cuts to n, e.g. "ABC" with n = 5 gives "ABC  ".
        Dim Espacios As String = "                                                  "
        Dim Ceros As String = "00000000000000000000000000000000000000000000000000"
        Dim DMTemp As Double 'Variables Observación 98-217-IP 0959-STO-01-201308111224 
        Dim CalleTemp As String
        Dim NoExtTemp As String
        Dim ColoniaTemp As String
        Dim CPTemp As String
        Dim CURPTemp As String
        Dim TarjetaTemp As String
        Dim ImporteTemp As String

        Try
            Cadena = ""
            For Each DR In DatosAlta.Rows
                total = total + 1
            Next

            Cadena = "H"
            Cadena = Cadena + "NE"
            Cadena = Cadena + "11111111"
            ' Header fields so far are 1 + 2 + 8 characters; client (5), company name (40),
            ' consecutive (2) and the six-wide count follow.
            Cadena = Cadena & Mid(txtCliente.Text.Trim & Espacios, 1, 5)
            TarjetaTemp = If(IsDBNull(DR("nombre_compania")), "", DR("nombre_compania").trim)
            Cadena = Cadena & Mid(TarjetaTemp.Trim & Espacios, 1, 40)
            Cadena = Cadena & Mid(txtConsecutivo.Text.Trim & Espacios, 1, 2)

            CtaCliente = CLS_LAYOUTS.InsertaCerosEnNumero(total, 6, 0)
            Cadena = Cadena & CtaCliente.Trim
            ' Five blocks of 50 spaces plus 33 more give 283, so with the six-character count the
            ' header adds up to exactly 347 before the Mid.
            Cadena = Cadena & Espacios
            Cadena = Cadena & Espacios
            Cadena = Cadena & Espacios
            Cadena = Cadena & Espacios
            Cadena = Cadena & Espacios
            Cadena = Cadena & Mid(Espacios, 1, 33)

            Cadena = Mid(Cadena, 1, 347)

            objstream.WriteLine(Cadena)

            total = 1

            For Each DR In DatosAlta.Rows

                Dato = CStr(total)
                Dato = CLS_LAYOUTS.InsertaCerosEnNumero(Dato, 9, 0)

                'Nombre
                Paterno = If(IsDBNull(DR("nombre")), "", DR("nombre").trim)
                Paterno = Paterno.Replace("Ñ", "N")
                Paterno = Paterno.Replace("#", "N")
                Paterno = Paterno & Espacios
                Paterno = Mid(Paterno, 1, 20)

                'Paterno
                Nombre = If(IsDBNull(DR("paterno")), "", DR("paterno").trim)
                Nombre = Nombre.Replace("Ñ", "N")
                Nombre = Nombre.Replace("#", "N")
                Nombre = Nombre & Espacios
                Nombre = Mid(Nombre, 1, 20)

                'Materno
                MaternoTemp = If(IsDBNull(DR("materno")), "", DR("materno").trim)
                MaternoTemp = MaternoTemp.Replace("Ñ", "N")
                MaternoTemp = MaternoTemp.Replace("#", "N")
                MaternoTemp = MaternoTemp & Espacios
                MaternoTemp = Mid(MaternoTemp, 1, 20)

                'Calle
                CalleTemp = If(IsDBNull(DR("calle")), "", DR("calle").trim)
                CalleTemp = CalleTemp & Espacios
                CalleTemp = Mid(CalleTemp, 1, 24)

                'Num Exterior
                NoExtTemp = If(IsDBNull(DR("numero_exterior")), "", DR("numero_exterior").trim)
                ' A blank, "S/N" or "0" exterior number is written as "SN"; the result is padded
                ' or cut to 7 characters.
                NoExtTemp = IIf(NoExtTemp.Trim = "", "SN", NoExtTemp)
                NoExtTemp = IIf(NoExtTemp.Trim = "S/N", "SN", NoExtTemp)
                NoExtTemp = IIf(NoExtTemp.Trim = "0", "SN", NoExtTemp)
                NoExtTemp = NoExtTemp & Espacios
                NoExtTemp = Mid(NoExtTemp, 1, 7)

                'COLONIA
                ColoniaTemp = If(IsDBNull(DR("colonia")), "", DR("colonia").trim)
                ColoniaTemp = ColoniaTemp & Espacios
                ColoniaTemp = Mid(ColoniaTemp, 1, 40)

                'CP
                CPTemp = CLS_LAYOUTS.InsertaCerosEnNumero(CInt(DR("cod_postal")), 5, 0)

                'Telefono
                TarjetaTemp = "D0"
                TarjetaTemp = (TarjetaTemp & If(IsDBNull(DR("tel_particular")), "", DR("tel_particular").trim))
                TarjetaTemp = TarjetaTemp & Espacios
                TarjetaTemp = Mid(TarjetaTemp, 1, 12)

                'RFC
                RFC1 = If(IsDBNull(DR("rfc")), "", DR("rfc").trim)
                RFC1 = RFC1 & Espacios
                RFC1 = Mid(RFC1, 1, 13)

                'CURP
                CURPTemp = If(IsDBNull(DR("curp")), "", DR("curp").trim)
                CURPTemp = Mid(CURPTemp, 1, 18)

                CtaCliente = CLS_LAYOUTS.InsertaCerosEnCaracter(DR("numero_tarjeta").trim, 16, 0, "0")

                Cadena = "D"

                'Numero de empleado
                registro = DR("CLAVE_TRABAJADOR").Trim
                registro = Mid(Ceros, 1, 10 - Len(registro)) + registro
                Cadena = Cadena & Mid(registro.Trim & Espacios, 1, 10)

                'Datos del trabajador
                Cadena = Cadena & QuitaEspeciales(Paterno)
                Cadena = Cadena & QuitaEspeciales(Nombre)
                Cadena = Cadena & QuitaEspeciales(MaternoTemp)

                'Clave depto
                registro = DR("CLAVE_DEPTO").Trim
                registro = Mid(Ceros, 1, 5 - Len(registro)) + registro
                Cadena = Cadena & Mid(registro.Trim & Espacios, 1, 5)

                Cadena = Cadena & "14"

                'NOMBRE DEL TRABAJADOR2
                Cadena = Cadena & QuitaEspeciales(Mid(Paterno.Trim & " " & Nombre.Trim & Espacios, 1, 19))


                'Tipo de calle
                Cadena = Cadena & "CA"
                'Calle
                Cadena = Cadena & QuitaEspeciales(CalleTemp)

                'Num ExT
                Cadena = Cadena & NoExtTemp

                'Num int
                Cadena = Cadena & "01"
                Cadena = Cadena & "  "
                'Pais
                Cadena = Cadena & "  "

                'Depto post
                Cadena = Cadena & "    "

                'Colonia
                Cadena = Cadena & QuitaEspeciales(ColoniaTemp)
                'pos 180 al 182 Municipio
                Cadena = Cadena & DR("cvemun").Trim
                'pos 183 a 184 Estado
                Cadena = Cadena & DR("cveedo").Trim
                'cp
                Cadena = Cadena & CPTemp
                'tipo de telefono
                Cadena = Cadena & TarjetaTemp

                'SEXO
                Cadena = Cadena & DR("sexo").Trim
                'FECHA NAC
                Cadena = Cadena & Format(DR("fecha_nacimiento"), "yyyyMMdd")
                'LUGAR NAC
                Cadena = Cadena & "001"

                'ESTADO CIVIL
                Cadena = Cadena & IIf(DR("estado_civil").Trim = "", "S", DR("estado_civil").Trim)
                'REGIMEN MATRIMONIAL
                If DR("estado_civil").Trim = "C" Then
                    Cadena = Cadena & "M"
                Else
                    Cadena = Cadena & " "
                End If

                'NACIONALIDAD
                Cadena = Cadena & "009"
                'ADMINISTRADORA DE FONDOS PENSIONES
                Cadena = Cadena & "000"

                'AFORE
                If Mid(DR("categoria_factor").Trim, 1, 1) = "C" Then
                    Cadena = Cadena & "10"
                Else
                    Cadena = Cadena & "03"
                End If

                'RFC
                Cadena = Cadena & RFC1
                'CURP
                Cadena = Cadena & CURPTemp

                'TIPO DE CUENTA
                Cadena = Cadena & "01"

                'A QUIEN SE LE ENTREGA LA TARJETA
                Cadena = Cadena & "1"

                'NUMERO DE TARJETA
                CtaCliente = CLS_LAYOUTS.InsertaCerosEnCaracter(DR("numero_tarjeta").trim, 16, 0, "0")
                Cadena = Cadena & CtaCliente

                'IMPORTE DEPOSITO
                Cadena = Cadena & "0705"

                'CONCEPTO DE IMPORTE DE DEPOSITO
                Cadena = Cadena & "072"

                'FRECUENCIA DEL DEPOSITO
                Cadena = Cadena & "01"


                'NUMERO DE CUENTA DESTINO

                CtaCliente = CLS_LAYOUTS.InsertaCerosEnCaracter(DR("numero_cuenta").trim, 18, 0, "0")
                Cadena = Cadena & CtaCliente

                ' Branch comes from the txtSucursal text box, padded with spaces or cut to 4.
                Cadena = Cadena & Mid(Me.txtSucursal.Text.Trim & "    ", 1, 4)

                'CLA MONETARIA
                Cadena = Cadena & "S"


                'SALARIO DIARIO
                DMTemp = IIf(IsDBNull(DR("sueldo_diario")), 0, DR("sueldo_diario"))
                DMTemp = DMTemp * 100 * 30
                ImporteTemp = CLS_LAYOUTS.InsertaCerosEnCaracter(DMTemp, 15, 0, "0")
                Cadena = Cadena & ImporteTemp

                Cadena = Cadena & "0000000000000000"

                Cadena = Cadena & "          " 'NUMERO TELEFONICO

                Cadena = Cadena & Espacios

                ' The detail record is cut to the same 347 characters as the header; any text
                ' beyond that, including part of the trailing 50 spaces, is dropped.
                Cadena = Mid(Cadena, 1, 347)
                objstream.WriteLine(Cadena)

            Next

            ' Closing here flushes the text before the file is shown and opened.
            objstream.Close()

            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Process.Start(archivo)

        Catch ex As Exception
            MessageBox.Show("LayOut_Altas_Banorte : " + ex.Message)
        Finally
            ' Runs after success as well as after an exception. Calling Close on a StreamWriter
            ' that is already closed has no effect, so the earlier Close does no harm.
            objstream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes the payroll file: an "H" header holding the row count and the grand total in cents,
    ''' then one "D" record per row of DatosDetalleNomina with the worker key, amount, bank and
    ''' account. Padding is done by InsertaCaracterEnCadena and InsertaCaracterEnNumero with zeros
    ''' or spaces.
    ''' </summary>
    Public Function Layout_Banorte(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer ' Implementacion para la creacion del Layout Banorte-nomina. 12/Abr/2016
        Dim datoRow As DataRow
        Dim Sumatotal As Integer
        Dim SumaTotal2 As String
        Dim Linea, Encabezado As String
        Dim objstream As New StreamWriter(archivo)

        Try
            ' Adds up the total column in cents, e.g. 1234.56 adds 123456. SumaTotal and Sumatotal
            ' are the same Integer, since Visual Basic names ignore case, and a sum beyond the
            ' Integer range raises an OverflowException.
            For Each datoRow In DatosDetalleNomina.Rows
                SumaTotal += (datoRow("total") * 100)
            Next
            SumaTotal2 = InsertaCaracterEnCadena(SumaTotal.ToString.Trim, 15, 0, "0")
            Encabezado = ""
            Encabezado = "H"
            Encabezado = Encabezado & "NE"
            ' Emisora is written unpadded. The other header widths add to 161, so a four-character
            ' Emisora fills the header to exactly 165, and a longer one pushes the final filler
            ' past the Mid cut.
            Encabezado = Encabezado & Emisora
            Encabezado = Encabezado & Format(FechaAplica, "yyyyMMdd")
            Encabezado = Encabezado & InsertaCaracterEnCadena(Consecutivo, 2, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena(DatosDetalleNomina.Rows.Count.ToString, 6, 0, "0")
            Encabezado = Encabezado & SumaTotal2
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 6, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 15, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 6, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 15, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 6, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 5, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena("", 74, 0, " ")
            Encabezado = Mid(Encabezado, 1, 165)
            objstream.WriteLine(Encabezado)
            For Each datoRow In DatosDetalleNomina.Rows
                ' Detail widths 1+8+10+40+40+15+3+2+18+1+1+8+18 add to 165, matching the header,
                ' so no cut is applied.
                Linea = ""
                Linea = Linea & "D"
                Linea = Linea & Format(FechaAplica, "yyyyMMdd")
                Linea = Linea & InsertaCaracterEnCadena(datoRow("CLAVE_TRABAJADOR").ToString(), 10, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena("", 40, 0, " ")
                Linea = Linea & InsertaCaracterEnCadena("", 40, 0, " ")
                ' Row amount in cents, zero-padded to 15, e.g. 850.00 becomes 000000000085000.
                Linea = Linea & InsertaCaracterEnNumero(datoRow("total") * 100, 15, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena(Banco, 3, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena("01", 2, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena(datoRow("cuenta").ToString(), 18, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena("", 1, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena("", 1, 0, " ")
                Linea = Linea & InsertaCaracterEnCadena("", 8, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena("", 18, 0, " ")
                objstream.WriteLine(Linea)
            Next
            objstream.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            MessageBox.Show("Layout_Banorte : " + ex.Message)
        Finally
            objstream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes a file with a "01" header, one "02" record per row and a "09" trailer, each 330
    ''' characters. Every detail record carries half of the row's total in two amount fields and a
    ''' category code taken from CATEGORIA_NOM. The header reads CONTRATO_FA and SUBCONTRATO_FA from
    ''' the first row, and the trailer reads suma_total from the last row.
    ''' </summary>
    Public Function Layout_FA_Banorte(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer ' Implementacion para la creacion del Layout Banorte-nomina. 12/Abr/2016
        Dim datoRow As DataRow
        Dim Linea, Encabezado As String
        Dim objstream As New StreamWriter(archivo)
        Dim NumRegistro As Integer = 0
        Dim Categoria As String
        Dim Monto As Double 'Variables Observación 98-217-IP 0959-STO-01-201308111224 
        Dim NumEmp As String
        Dim Espacios As String

        Try
            ' An empty table makes Rows(0) throw, so the Catch reports it and the file is left
            ' empty.
            datoRow = DatosDetalleNomina.Rows(0)
            Espacios = "                                                  "
            '       Header
            Encabezado = ""
            Encabezado = "01"
            Encabezado = Encabezado & "04"
            Encabezado = Encabezado & Format(FechaAplica, "yyyyMMdd")
            Encabezado = Encabezado & InsertaCaracterEnCadena(Consecutivo, 3, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena(datoRow("CONTRATO_FA").ToString(), 7, 0, "0")
            Encabezado = Encabezado & InsertaCaracterEnCadena(datoRow("SUBCONTRATO_FA").ToString(), 6, 0, "0")
            ' Header fields take 2+2+8+3+7+6 = 28 characters, and six blocks of 50 spaces plus 2
            ' more bring the header to exactly 330.
            Encabezado = Encabezado & Espacios & Espacios & Espacios & Espacios & Espacios & Espacios & "  "
            Encabezado = Mid(Encabezado, 1, 330)
            objstream.WriteLine(Encabezado)
            For Each datoRow In DatosDetalleNomina.Rows
                NumRegistro = NumRegistro + 1
                ' Half the row total, e.g. 1000 gives 500, written below as 50000 cents in each of
                ' two 15-character fields.
                Monto = datoRow("total") / 2
                ' Maps the first letter of the category: S and D give "01", C gives "08", Q gives
                ' "02" and M gives "03". Any other letter keeps the previous row's code; before
                ' the first match Categoria is Nothing, which concatenates as an empty string and
                ' shortens that record by 2.
                If Mid(datoRow("CATEGORIA_NOM").ToString(), 1, 1) = "S" Then
                    Categoria = "01"
                ElseIf Mid(datoRow("CATEGORIA_NOM").ToString(), 1, 1) = "D" Then
                    Categoria = "01"
                ElseIf Mid(datoRow("CATEGORIA_NOM").ToString(), 1, 1) = "C" Then
                    Categoria = "08"
                ElseIf Mid(datoRow("CATEGORIA_NOM").ToString(), 1, 1) = "Q" Then
                    Categoria = "02"
                ElseIf Mid(datoRow("CATEGORIA_NOM").ToString(), 1, 1) = "M" Then
                    Categoria = "03"
                End If
                ' Takes characters 3 to 6 of the trimmed key, e.g. "0012345678" gives "1234",
                ' which is then zero-padded to 20.
                NumEmp = Mid(datoRow("CLAVE_TRABAJADOR").ToString.Trim(), 3, 4)

                Linea = ""
                Linea = Linea & "02"
                Linea = Linea & "04"
                ' NumRegistro counts records from 1 and is also the detail count in the trailer.
                Linea = Linea & InsertaCaracterEnCadena(NumRegistro.ToString, 9, 0, "0")
                Linea = Linea & InsertaCaracterEnCadena(NumEmp.Trim, 20, 0, "0")
                ' Names are padded with spaces to 40 using mode 1, while numeric fields use mode 0
                ' with zeros.
                Linea = Linea & InsertaCaracterEnCadena(datoRow("PATERNO").ToString, 40, 1, " ")
                Linea = Linea & InsertaCaracterEnCadena(datoRow("MATERNO").ToString, 40, 1, " ")
                Linea = Linea & InsertaCaracterEnCadena(datoRow("NOMBRE").ToString, 40, 1, " ")
                Linea = Linea & Format(FechaAplica, "yyyyMMdd")
                Linea = Linea & InsertaCaracterEnNumero(Monto * 100.0, 15, 0, "0")
                Linea = Linea & InsertaCaracterEnNumero(Monto * 100.0, 15, 0, "0")
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & "000000000000000"
                Linea = Linea & " "
                Linea = Linea & "00000"
                Linea = Linea & "00000"
                Linea = Linea & Categoria
                Linea = Linea & "00"
                Linea = Linea & "    "
                ' The detail fields add to exactly 330 when Categoria holds two characters.
                Linea = Mid(Linea, 1, 330)
                objstream.WriteLine(Linea)
            Next
            Linea = ""
            ' The trailer reads suma_total from datoRow, which still refers to the last row after
            ' the loop. It writes that value in cents twice and doubled once, with 142 spaces
            ' padding the trailer to 330.
            Linea = Linea & "09"
            Linea = Linea & "04"
            Linea = Linea & Format(FechaAplica, "yyyyMMdd")
            Linea = Linea & InsertaCaracterEnCadena(Consecutivo, 3, 0, "0")
            Linea = Linea & InsertaCaracterEnNumero(NumRegistro, 8, 0, "0")
            Linea = Linea & InsertaCaracterEnNumero(datoRow("suma_total") * 100, 15, 0, "0")
            Linea = Linea & InsertaCaracterEnNumero(datoRow("suma_total") * 100, 15, 0, "0")
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & "000000000000000"
            Linea = Linea & InsertaCaracterEnNumero(datoRow("suma_total") * 2 * 100, 15, 0, "0")
            Linea = Linea & Espacios & Espacios & Mid(Espacios, 1, 42)
            Linea = Mid(Linea, 1, 330)
            objstream.WriteLine(Linea)
            ' Closing here flushes the text before the success message and before the file is
            ' opened.
            objstream.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            MessageBox.Show("Layout_FA_Banorte : " + ex.Message)
        Finally
            ' Repeats the close so an exception still releases the file; a second Close on the
            ' writer has no effect.
            objstream.Close()
        End Try

    End Function

End Class
End Namespace
