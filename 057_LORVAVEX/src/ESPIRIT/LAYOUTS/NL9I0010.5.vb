' Builds fixed-width payroll payment text files for several bank layouts from a DataTable of
' payroll detail rows, one public function per layout. Each function opens a StreamWriter on the
' target path and walks the rows. It pads each field with trailing spaces and cuts it to width
' with Mid, and passes amounts, counters and keys through the zero-filling helpers in CLS_LAYOUTS.
' It closes the file, reports success in a message box and opens the file with Process.Start. Any
' exception is shown in a message box instead of being rethrown. Only the Santander layout adds
' header and summary records around the detail lines.
Imports System.IO
Imports Microsoft.VisualBasic

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes a header line starting with record type "1", one type-"2" line per row with a
    ''' non-zero total, and a type-"3" summary line. Banco, Sucursal, Contrato, Emisora and
    ''' Consecutivo are accepted but not read here.
    ''' </summary>
    Public Function LayOut_Santander(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(archivo)
        Dim i As Integer
        Dim dr As DataRow
        Dim Detalle As String
        Dim NumeroInterface As String
        Dim SumaImportes As String
        Dim TotalRegistros As String
        Dim ApellidoPaterno As String
        Dim ApellidoMaterno As String
        Dim NombreEmpleado As String
        Dim NumeroDeCuenta As String
        Dim NumeroConsecutivo As Integer
        Dim TotalEmpleados As Integer
        Dim Total As Double
        Dim suma As Double
        Dim Importe As Double

        Dim auxConsecutivo As String
        Dim Condicion As String
        suma = 0
        Total = 0
        ' Starts the running line counter at 1 so the first detail line receives sequence 2 and
        ' the summary receives the next number after the last detail line.
        TotalEmpleados = 1
        NumeroConsecutivo = 1
        ' An empty filter makes DataTable.Select return every row, in table order.
        Condicion = ""

        ' The header is the literal "100001", the letter "E", the application date as MMddyyyy,
        ' the first 11 characters of the trimmed charge account, five spaces and the date again.
        Try
            'Encabezado

            sw.WriteLine("100001" & "E" & Format(FechaAplica, "MMddyyyy") & Mid(CtaCargo.Trim, 1, 11) & "     " & Format(FechaAplica, "MMddyyyy"))

            'Detalle
            If DatosDetalleNomina.Rows IsNot Nothing Then
                Dim Relleno As String
                Dim TipoPago As String
                For Each dr In DatosDetalleNomina.Select(Condicion)
                    ' These two values are overwritten by every row, so the summary uses the
                    ' employee count and grand total carried on the last row selected, not a sum
                    ' computed here.
                    TotalEmpleados = dr("total_empleados")
                    suma = dr("suma_total")
                    Detalle = dr("CLAVE_TRABAJADOR")
                    ' The worker key goes through the zero-fill helper with width 7 and fill
                    ' character "0" to produce the 7-character key field.
                    Detalle = CLS_LAYOUTS.InsertaCerosEnCaracter(Detalle.Trim, 7, 0, "0")
                    ' Apellido Paterno
                    ApellidoPaterno = dr("paterno").trim
                    ' Ñ is swapped for N in every name field, and each field then gets trailing
                    ' spaces so the later Mid cut always yields the full width.
                    ApellidoPaterno = ApellidoPaterno.Replace("Ñ", "N")
                    ApellidoPaterno = ApellidoPaterno & Space(30)
                    ' Apellido Materno
                    ApellidoMaterno = dr("materno").trim
                    ApellidoMaterno = ApellidoMaterno.Replace("Ñ", "N")
                    ApellidoMaterno = ApellidoMaterno & Space(20)
                    ' Nombre
                    NombreEmpleado = dr("nombre").trim
                    NombreEmpleado = NombreEmpleado.Replace("Ñ", "N")
                    NombreEmpleado = NombreEmpleado & Space(30)

                    NumeroDeCuenta = dr("Cuenta").trim
                    NumeroDeCuenta = NumeroDeCuenta & Space(11)
                    ' Electronic payments use an 11-character account, 5 spaces of filler and no
                    ' payment type. Any other payment form uses up to 16 account characters,
                    ' blanks the worker-key field with 7 spaces and ends the line with type "01".
                    If FormaPago = "ELECTRONICA" Then
                        NumeroDeCuenta = Mid(NumeroDeCuenta, 1, 11)
                        Relleno = Space(5)
                        TipoPago = ""
                    Else
                        NumeroDeCuenta = Mid(NumeroDeCuenta, 1, 16)
                        Relleno = ""
                        Detalle = Space(7)
                        TipoPago = "01"
                    End If

                    'nombre del empleado 
                    ApellidoPaterno = Mid(ApellidoPaterno, 1, 30)
                    ApellidoMaterno = Mid(ApellidoMaterno, 1, 20)
                    NombreEmpleado = Mid(NombreEmpleado, 1, 30)
                    'si el cliente solo tiene su ombre y el apellido esta vacio los cambiamos
                    If ApellidoPaterno.Trim.Length < 1 Then
                        auxConsecutivo = ApellidoMaterno
                        ApellidoMaterno = ApellidoPaterno
                        ApellidoPaterno = auxConsecutivo
                    End If

                    Total = dr("total")
                    ' Rows whose total is zero produce no line and do not advance the sequence
                    ' number.
                    If Total <> 0 Then
                        ' Amounts are written in cents with no decimal point. For example, a total
                        ' of 1234.56 becomes 123456 before the 18-wide zero fill.
                        Importe = Total * 100
                        SumaImportes = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
                        ' Any minus sign in the filled amount is replaced with "0", so the field
                        ' holds digits only.
                        SumaImportes = SumaImportes.Replace("-", "0")
                        NumeroConsecutivo = NumeroConsecutivo + 1
                        NumeroInterface = CLS_LAYOUTS.InsertaCerosEnCaracter(NumeroConsecutivo.ToString, 5, 0, "0")
                        ' Assembles the detail line as type "2", the 5-digit sequence, the key or
                        ' blanks, the surnames, the name, the account, the filler, the amount and
                        ' the payment type.
                        sw.WriteLine("2" & NumeroInterface & Detalle & ApellidoPaterno & ApellidoMaterno & NombreEmpleado & NumeroDeCuenta & Relleno & SumaImportes & TipoPago)
                    End If

                Next
            End If

            'Sumario
            TotalRegistros = CLS_LAYOUTS.InsertaCerosEnNumero(TotalEmpleados, 5, 0)
            ' The summary total is also scaled to cents and filled to 18 positions, after the
            ' employee count is filled to 5.
            suma = suma * 100
            SumaImportes = CLS_LAYOUTS.InsertaCerosEnNumero(suma, 18, 0)
            NumeroConsecutivo = NumeroConsecutivo + 1
            NumeroInterface = CLS_LAYOUTS.InsertaCerosEnCaracter(NumeroConsecutivo.ToString, 5, 0, "0")
            sw.WriteLine("3" & NumeroInterface & TotalRegistros & SumaImportes)

            ' Closing here flushes the writer before the file is opened. The Finally block closes
            ' it again to cover the error path, and a second Close on a StreamWriter does nothing.
            sw.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the generated file with the program associated with its extension.
            Process.Start(archivo)

        Catch ex As Exception
            MessageBox.Show("LayOut_Santander :" & ex.Message)
        Finally
            sw.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes one line per row, with no header or summary. Each line holds a 9-digit beneficiary
    ''' counter, RFC, a 2-character product code, account, amount in cents, a 40-character name and
    ''' the literal "001001".
    ''' </summary>
    Public Function LayOut_Bancomer(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(archivo.Trim)
        Dim dtDetalles As DataTable
        Dim drDetalle As DataRow
        Dim conts As Integer
        Dim Rfc As String
        Dim Espacios16 As String
        Dim Espacios50 As String
        Dim Espacios56 As String

        Dim NombreBeneficiario As String
        Dim NumeroCta As String
        Dim Gpo As Integer
        Dim ImporteOrdinario As String
        Dim Nombre As String
        Dim ApPaterno As String
        Dim ApMaterno As String
        Dim ApellidosNombres As String
        Dim NumeroBenef As String
        Dim Importe As Double
        Dim Clave As String
        Dim Banco_ As String
        Dim Sucursal_ As String

        Dim FechaEmision As Date
        Dim Referencia As Date
        Dim ConsecutivoPago_ As Integer

        Dim Registros_ As String
        Dim Aux As String

        ApellidosNombres = ""
        ' Despite its name, this holds 50 spaces, which is enough padding for the 20-character
        ' account and the 40-character name below.
        Espacios16 = "                                                  "
        Espacios50 = "00000000000000000000000000000000000000000000000000"
        conts = 0

        Try

            For Each drDetalle In DatosDetalleNomina.Rows
                ' The counter rises for every row, so the beneficiary numbers run from 1 with no
                ' gaps.
                conts = conts + 1

                NumeroBenef = CLS_LAYOUTS.InsertaCerosEnNumero(conts, 9, 0)

                ' A null column becomes an empty string. The RFC is then padded with 16 spaces and
                ' cut to exactly 16 characters.
                Rfc = If(Not IsDBNull(drDetalle.Item("rfc")), drDetalle.Item("rfc").trim, "")
                Rfc = Rfc & "                "
                Rfc = Mid(Rfc, 1, 16)

                NumeroCta = If(Not IsDBNull(drDetalle.Item("cuenta")), drDetalle.Item("cuenta").trim, "")
                NumeroCta = NumeroCta & Espacios16
                NumeroCta = Mid(NumeroCta, 1, 20)

                ' A null total becomes 0. The amount is then written in cents over 15 positions,
                ' so 250.75 becomes 25075 before the fill.
                Importe = IIf(Not IsDBNull(drDetalle.Item("total")), drDetalle.Item("total"), 0)
                Importe = Importe * 100
                ImporteOrdinario = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 15, 0)

                Nombre = If(Not IsDBNull(drDetalle.Item("nombre")), drDetalle.Item("nombre").trim, "")
                Nombre = Nombre.Replace("Ñ", "N")
                ApPaterno = If(Not IsDBNull(drDetalle.Item("paterno")), drDetalle.Item("paterno").trim, "")
                ApPaterno = ApPaterno.Replace("Ñ", "N")
                ApMaterno = If(Not IsDBNull(drDetalle.Item("materno")), drDetalle.Item("materno").trim, "")
                ApMaterno = ApMaterno.Replace("Ñ", "N")
                ' Joins name, paternal and maternal surname with single spaces, then pads and cuts
                ' the result to 40 characters. An empty surname still leaves its separating space.
                ApellidosNombres = Nombre & " " & ApPaterno & " " & ApMaterno
                ApellidosNombres = ApellidosNombres & Espacios16
                ApellidosNombres = Mid(ApellidosNombres, 1, 40)


                Clave = If(Not IsDBNull(drDetalle.Item("CLAVE_PRODUCTO")), drDetalle.Item("CLAVE_PRODUCTO").trim, "")

                ' Product key "0230" maps to code "99" and every other key, including a missing
                ' one, maps to "97".
                If Clave.Trim = "0230" Then
                    Clave = "99"
                Else
                    Clave = "97"
                End If

                sw.WriteLine(NumeroBenef & Rfc & Clave.Trim & NumeroCta & ImporteOrdinario & ApellidosNombres & "001001")

            Next

            sw.Close()

            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)

        Catch ex As Exception
            MessageBox.Show("LayOut_Bancomer :" & ex.Message)
        Finally
            sw.Close()
        End Try


    End Function


    ''' <summary>
    ''' Writes a line per row made of "01", a 16-position account, a 20-character name and a
    ''' 15-position amount in cents. The file is created at the path held in the form's txtPath text
    ''' box, while the message and Process.Start use the archivo argument.
    ''' </summary>
    Public Function LayOut_Bancomer_I(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(txtPath.Text)
        Dim dtDetalles As DataTable
        Dim drDetalle As DataRow
        Dim NombreBeneficiario As String = ""
        Dim Apellidos As String
        Dim NumeroCta As String
        Dim ImporteOrdinario As String
        Dim Clave As String

        Dim Importe As Double

        Try

            For Each drDetalle In DatosDetalleNomina.Rows

                Clave = If(Not IsDBNull(drDetalle.Item("CLAVE_TRABAJADOR")), drDetalle.Item("CLAVE_TRABAJADOR").trim, "")

                NombreBeneficiario = If(Not IsDBNull(drDetalle.Item("nombre_completo")), drDetalle.Item("nombre_completo").trim, "")
                NombreBeneficiario = NombreBeneficiario.Replace("Ñ", "N")
                ' Both Ñ and # become N before the name is padded with 20 spaces and cut to 20
                ' characters.
                NombreBeneficiario = NombreBeneficiario.Replace("#", "N")
                NombreBeneficiario = NombreBeneficiario & "                    "
                NombreBeneficiario = Mid(NombreBeneficiario, 1, 20)

                NumeroCta = If(Not IsDBNull(drDetalle.Item("cuenta")), drDetalle.Item("cuenta").trim, "")

                ' An empty account is written as the number 0 through the same 16-position fill
                ' used for filled accounts.
                If NumeroCta = "" Then
                    NumeroCta = CLS_LAYOUTS.InsertaCerosEnNumero(0, 16, 0)
                Else
                    NumeroCta = CLS_LAYOUTS.InsertaCerosEnNumero(NumeroCta, 16, 0)
                End If
                ' IIf evaluates both branches. Reading the column is harmless here because a null
                ' cell returns DBNull rather than throwing, and the null case yields 0.
                Importe = IIf(Not IsDBNull(drDetalle.Item("total")), drDetalle.Item("total"), 0)

                Importe *= 100
                ImporteOrdinario = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 15, 0)

                sw.WriteLine("01" & NumeroCta & NombreBeneficiario & ImporteOrdinario)

            Next

            sw.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)

        Catch ex As Exception
            MessageBox.Show("LayOut_Bancomer_I :" & ex.Message)
        Finally
            sw.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes a line per row with a 9-digit sequence from 1, sixteen zeros, group code 99, a
    ''' 20-character account, a 15-position amount in cents, a 40-character name, then the trimmed
    ''' bank and branch values as given.
    ''' </summary>
    Public Function LayOut_Bancomer_II(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(archivo.Trim)
        Dim drDetalle As DataRow
        Dim Ceros As String
        Dim Secuencia As String
        Dim NumeroCta As String
        Dim Gpo As Integer
        Dim ImporteOrdinario As String
        Dim Nombre As String
        Dim ApellidosNombres As String = ""
        Dim ConsecutivoPago As Integer = 1
        Dim Banco_ As String
        Dim Sucursal_ As String
        Dim Importe As Double
        Dim Clave As String

        Try

            For Each drDetalle In DatosDetalleNomina.Rows

                ' The Integer counter is turned into a string and then zero-filled to 9 positions.
                ' The counter advances once per row after the line is written.
                Secuencia = ConsecutivoPago
                Secuencia = CLS_LAYOUTS.InsertaCerosEnNumero(Secuencia, 9, 0)

                Ceros = "0000000000000000"
                Gpo = 99
                NumeroCta = If(Not IsDBNull(drDetalle.Item("cuenta")), drDetalle.Item("cuenta").trim, "")
                ' Both branches pad the account with 40 spaces and keep the first 20 characters,
                ' so an empty account becomes 20 blanks.
                If NumeroCta = "" Then
                    NumeroCta = NumeroCta & Space(40)
                    NumeroCta = Mid(NumeroCta, 1, 20)
                Else
                    NumeroCta = NumeroCta & Space(40)
                    NumeroCta = Mid(NumeroCta, 1, 20)
                End If
                Importe = IIf(Not IsDBNull(drDetalle.Item("total")), drDetalle.Item("total"), 0)
                Importe *= 100
                ImporteOrdinario = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 15, 0)

                Clave = If(Not IsDBNull(drDetalle.Item("CLAVE_TRABAJADOR")), drDetalle.Item("CLAVE_TRABAJADOR").trim, "")

                Nombre = If(Not IsDBNull(drDetalle.Item("nombre_completo")), drDetalle.Item("nombre_completo").trim, "")
                Nombre = Nombre.Replace("Ñ", "N")
                Nombre = Nombre.Replace("#", "N")
                ' Forty trailing spaces guarantee the Mid cut yields exactly 40 characters
                ' whatever the name length.
                Nombre = Nombre & Space(40)
                Nombre = Mid(Nombre, 1, 40)

                Banco_ = Banco.Trim

                ' The branch value written is the trimmed Sucursal argument, which replaces the
                ' "001" assigned just before.
                Sucursal_ = "001"
                Sucursal_ = Sucursal.Trim

                ' Bank and branch are appended without padding, so the line length depends on the
                ' lengths of those arguments.
                sw.WriteLine(Secuencia & Ceros & Gpo & NumeroCta & ImporteOrdinario & Nombre & Banco_ & Sucursal_)

                ConsecutivoPago = ConsecutivoPago + 1
            Next

            sw.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)

        Catch ex As Exception
            MessageBox.Show("LayOut_Bancomer_II : " & ex.Message)
        Finally
            sw.Close()
        End Try

    End Function


    ''' <summary>
    ''' Builds the same kind of per-row line as the other Bancomer writers. It uses a 9-digit
    ''' counter, then the fixed 18-character block "000000000000000098", a 20-character account, a
    ''' 15-position amount in cents and a 40-character full name, followed by the trimmed bank and
    ''' branch.
    ''' </summary>
    Public Function LayOut_Bancomer_III(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(archivo.Trim)
        Dim drDetalle As DataRow
        Dim conts As Integer
        Dim Rfc As String
        Dim Espacios16 As String
        Dim Espacios50 As String
        Dim Espacios56 As String

        Dim NombreBeneficiario As String
        Dim NumeroCta As String
        Dim Gpo As Integer
        Dim ImporteOrdinario As String
        Dim Nombre As String
        Dim ApPaterno As String
        Dim ApMaterno As String
        Dim ApellidosNombres As String
        Dim NumeroBenef As String
        Dim Importe As Double
        Dim Clave As String
        Dim Banco_ As String
        Dim Sucursal_ As String

        Dim FechaEmision As Date
        Dim Referencia As Date
        Dim ConsecutivoPago_ As Integer

        Dim Registros_ As String
        Dim Aux As String

        ApellidosNombres = ""
        Espacios16 = "                                                  "
        Espacios50 = "00000000000000000000000000000000000000000000000000"
        conts = 0

        Try

            For Each drDetalle In DatosDetalleNomina.Rows
                ' Incremented before use, so the first row gets beneficiary number 1.
                conts = conts + 1

                NumeroBenef = CLS_LAYOUTS.InsertaCerosEnNumero(conts, 9, 0)

                NumeroCta = If(Not IsDBNull(drDetalle.Item("cuenta")), drDetalle.Item("cuenta").trim, "")
                ' Espacios16 holds 50 spaces, so any account is padded well past 20 before being
                ' cut to 20.
                NumeroCta = NumeroCta & Espacios16
                NumeroCta = Mid(NumeroCta, 1, 20)

                ' A null total counts as 0 and is scaled to cents before the 15-position fill.
                Importe = IIf(Not IsDBNull(drDetalle.Item("total")), drDetalle.Item("total"), 0)
                Importe = Importe * 100
                ImporteOrdinario = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 15, 0)

                Nombre = If(Not IsDBNull(drDetalle.Item("nombre_completo")), drDetalle.Item("nombre_completo").trim, "")
                Nombre = Nombre.Replace("Ñ", "N")
                ' Ñ and # are both rewritten to N. The name is then padded with 40 spaces and cut
                ' to 40.
                Nombre = Nombre.Replace("#", "N")
                Nombre = Nombre & "                                        "
                Nombre = Mid(Nombre, 1, 40)

                Banco_ = Banco.Trim

                Sucursal_ = "001"
                ' The trimmed Sucursal argument overrides the "001" default, and bank and branch
                ' are written unpadded at the end of the line.
                Sucursal_ = Sucursal.Trim

                sw.WriteLine(NumeroBenef & "000000000000000098" & NumeroCta & ImporteOrdinario & Nombre & Banco_ & Sucursal_)

            Next

            ' The explicit Close flushes the file before it is shown and opened. The Finally
            ' block's extra Close is harmless on the success path.
            sw.Close()

            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)

        Catch ex As Exception
            MessageBox.Show("LayOut_Bancomer_III :" & ex.Message)
        Finally
            sw.Close()
        End Try


    End Function

End Class
End Namespace
