' Builds fixed-width payroll transfer text files from a table of payroll detail rows, in three
' record layouts that share one shape. Each method walks the rows once to take the company name
' from the first row and to sum the total column. It then writes a type 1 header and a type 2
' charge record carrying that sum in hundredths. A second walk writes one type 3 record per row,
' and a type 4 trailer holds the row count and the summed amount. Every record is built by
' appending fixed-width pieces, so each field's position depends on the exact width of every piece
' before it.
Imports System.IO
Imports System.Math
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

#Region "Layouts de Bancos"

#Region "Layouts de BANAMEX"
    '-------------------------------------------------------------------------------------

    Function LayOut_BanamexTefB(ByVal DatosDetalleNomina As DataTable, _
             ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, _
             ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, _
             ByVal CtaCargo As String, ByVal FormaPago As String) As Integer

        Dim str As StreamWriter
        ' Declared outside the Try so the Catch can show the last worker key read. If CDbl fails
        ' on a row, it still holds that row's trimmed raw text.
        Dim Clabe As String

        ' Opened before the Try, so a bad path or a locked file throws straight to the caller with
        ' no message box. An existing file at that path is overwritten.
        str = New StreamWriter(archivo)
        Try

            Dim dtAux As DataTable
            Dim dr As DataRow
            Dim emp As String, cuenta As String, RFC As String, Nombre As String
            Dim Importe As Double, Archivo_LayOut As String
            Dim Registros_Traba As Integer, Codigo_Referencia As String, ClabePatron As String, ImportePatron As String, CtaPatron As String, NomPatron As String
            Dim ImportePatronDetalle As String

            Dim Crear_EOF As String = ""
            Dim Nombre_Layout As String

            'ENCABEZADO
            Registros_Traba = 1
            If Not (DatosDetalleNomina.Rows Is Nothing) Then
                ' In the first pass only the first row sets emp, since the counter is 1 only
                ' there. Every row adds its total, and a DBNull total counts as 0. With no rows,
                ' emp stays Nothing and Importe stays 0.
                For Each dr In DatosDetalleNomina.Rows

                    If Registros_Traba = 1 Then
                        emp = If(Not IsDBNull(dr("nombre_compania")), dr("nombre_compania").trim, "")
                    End If
                    Importe = Importe + IIf(Not IsDBNull(dr("total")), dr("total"), 0.0)
                    Registros_Traba = Registros_Traba + 1
                Next
            End If

            ' Padding with 36 spaces and then cutting to 36 fixes the width either way. A
            ' 6-character name gets 30 trailing spaces, a longer name keeps its first 36, and
            ' Nothing becomes 36 spaces.
            emp = emp & "                                    "
            emp = Mid(emp, 1, 36)

            'Encabezado
            Crear_EOF = "1"
            ' Record type 1. If each helper returns exactly its requested width (12 and 4), the
            ' line is 125 characters: 1+12+6+4+36+20+2+40+1+1+1+1.
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Contrato.Trim, 12, 0, "0")
            Crear_EOF = Crear_EOF & Format(FechaAplica, "ddMMyy")
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Consecutivo.Trim, 4, 0, "0")
            Crear_EOF = Crear_EOF & emp

            ' The 11-character prefix plus the 6-digit date is 17 characters, so the Mid below
            ' keeps 3 of the trailing spaces to fill a 20-character field.
            Nombre_Layout = "NOMINA DEL " & Format(FechaAplica, "ddMMyy") & "                  "

            Crear_EOF = Crear_EOF & Mid(Nombre_Layout, 1, 20)
            Crear_EOF = Crear_EOF & "05"
            Crear_EOF = Crear_EOF & "                                        "
            Crear_EOF = Crear_EOF & "B"
            Crear_EOF = Crear_EOF & "0"
            Crear_EOF = Crear_EOF & "0"
            Crear_EOF = Crear_EOF & " "
            str.WriteLine(Crear_EOF)

            ' Scaled only after the header is written, because only the type 2 and type 4 records
            ' carry the sum. For example, 1234.56 becomes about 123456 before being formatted to
            ' width 18 with 0 decimals.
            Importe = Importe * 100

            'Encabezado 
            ImportePatron = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
            ' Record type 2 holds the scaled sum, Sucursal and CtaCargo. With exact helper widths
            ' it is 70 characters.
            Crear_EOF = "2"
            Crear_EOF = Crear_EOF & "1"
            Crear_EOF = Crear_EOF & "001"
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & "01"
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Sucursal.Trim, 4, 0, "0")
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(CtaCargo.Trim, 20, 0, "0")
            Crear_EOF = Crear_EOF & "                    "
            Crear_EOF = Crear_EOF & " "
            str.WriteLine(Crear_EOF)

            'Detalle
            Registros_Traba = 1
            ' In the second pass the counter restarts at 1, so after N rows it is N+1, which the
            ' trailer turns back into N.
            If Not (DatosDetalleNomina.Rows Is Nothing) Then
                For Each dr In DatosDetalleNomina.Rows
                    ' Each row's amount is scaled the same way as the sum, so a total of 15.5
                    ' becomes 1550 in its 18-wide field.
                    Importe = IIf(Not IsDBNull(dr("total")), dr("total"), 0.0)
                    Importe = Importe * 100
                    ImportePatronDetalle = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
                    cuenta = If(Not IsDBNull(dr("cuenta")), dr("cuenta").trim, "")
                    cuenta = cuenta & "                "
                    ' The account is right-padded with spaces and cut to 16, so a longer account
                    ' loses its trailing characters.
                    cuenta = Mid(cuenta, 1, 16)

                    Clabe = If(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR").trim, "")
                    ' CDbl turns the worker key into a number before it is formatted to width 10.
                    ' An empty or non-numeric key throws, which ends the file at that row and goes
                    ' to the Catch. Lines already written stay in the file.
                    Clabe = CLS_LAYOUTS.InsertaCerosEnNumero(CDbl(Clabe), 10, 0)

                    ' Record type 3. With exact helper widths it is 100 characters:
                    ' 1+1+3+18+2+8+16+10+30+10+1.
                    Crear_EOF = "3"
                    Crear_EOF = Crear_EOF & "0"
                    Crear_EOF = Crear_EOF & "001"
                    Crear_EOF = Crear_EOF & ImportePatronDetalle
                    Crear_EOF = Crear_EOF & "03"
                    Crear_EOF = Crear_EOF & "09840000"
                    Crear_EOF = Crear_EOF & cuenta
                    Crear_EOF = Crear_EOF & Clabe
                    Crear_EOF = Crear_EOF & "                              "
                    Crear_EOF = Crear_EOF & "0000000000"
                    Crear_EOF = Crear_EOF & " "
                    str.WriteLine(Crear_EOF)

                    Registros_Traba = Registros_Traba + 1
                Next

            End If

            'Fin de Archivo
            Dim totalOper As String = CLS_LAYOUTS.InsertaCerosEnNumero(Registros_Traba - 1, 6, 0)
            ' Trailer: with 3 rows the counter ends at 4 and totalOper formats 3. The amount from
            ' record type 2 is written twice, giving 53 characters with the closing space.
            Crear_EOF = "4"
            Crear_EOF = Crear_EOF & "001"
            Crear_EOF = Crear_EOF & totalOper
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & "000001"
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & " "
            str.WriteLine(Crear_EOF)

            ' Closed before the message and Process.Start so that all data is flushed and the file
            ' is released before it is opened.
            str.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Opens the written file by passing its path to Process.Start.
            Process.Start(archivo)

        Catch exc As Exception

            ' The message names the method and appends Clabe, which helps locate the row being
            ' processed when the error occurred.
            MessageBox.Show("LayOut_BanamexTefB :" & exc.Message & "            " & Clabe)

        Finally
            ' Runs on both paths. Closing an already closed StreamWriter has no effect, and on
            ' failure this flushes the lines written so far.
            str.Close()
        End Try


    End Function


    ''' <summary>
    ''' Follows the same flow as the first method, but the header takes Emisora in place of Contrato
    ''' and ends with C. Each detail record adds the beneficiary name and a zero-filled 20-wide
    ''' account. Records 1 and 2 omit the trailing space the first method writes.
    ''' </summary>
    Function LayOut_BanamexTefC(ByVal DatosDetalleNomina As DataTable, _
         ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, _
         ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, _
         ByVal CtaCargo As String, ByVal FormaPago As String) As Integer

        Dim str As StreamWriter
        Dim Dia As Integer
        Dim Mes As String
        Dim Clabe As String

        str = New StreamWriter(archivo)
        Try

            Dim dtAux As DataTable
            Dim dr As DataRow
            Dim Concepto As String
            Dim emp As String, cuenta As String, RFC As String, Nombre As String
            Dim departamento As String
            Dim Tipo As String
            Dim Nomina As String
            Dim Importe As Double
            Dim Archivo_LayOut As String

            Dim Registros_Traba As Integer, Codigo_Referencia As String, ClabePatron As String, ImportePatron As String, CtaPatron As String, NomPatron As String
            Dim ImportePatronDetalle As String

            Dim Crear_EOF As String = ""
            Dim Nombre_Layout As String

            'ENCABEZADO
            Registros_Traba = 1
            If Not (DatosDetalleNomina.Rows Is Nothing) Then
                For Each dr In DatosDetalleNomina.Rows

                    If Registros_Traba = 1 Then
                        emp = If(Not IsDBNull(dr("nombre_compania")), dr("nombre_compania").trim, "")
                    End If
                    Importe = Importe + IIf(Not IsDBNull(dr("total")), dr("total"), 0.0)
                    Registros_Traba = Registros_Traba + 1
                Next
            End If

            emp = emp & "                                    "
            emp = Mid(emp, 1, 36)

            'Encabezado
            Crear_EOF = "1"
            ' The sender is identified by Emisora. With exact helper widths this header is 124
            ' characters, one less than the first method's because it has no closing space.
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Emisora.Trim, 12, 0, "0")
            Crear_EOF = Crear_EOF & Format(FechaAplica, "ddMMyy")
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Consecutivo.Trim, 4, 0, "0")
            Crear_EOF = Crear_EOF & emp

            Nombre_Layout = "NOMINA DEL " & Format(FechaAplica, "ddMMyy") & "                  "

            Crear_EOF = Crear_EOF & Mid(Nombre_Layout, 1, 20)
            Crear_EOF = Crear_EOF & "05"
            Crear_EOF = Crear_EOF & "                                        "
            Crear_EOF = Crear_EOF & "C"
            Crear_EOF = Crear_EOF & "0"
            Crear_EOF = Crear_EOF & "0"
            str.WriteLine(Crear_EOF)

            ' The header total here is multiplied by 100 like each detail amount below, and
            ' rounded to 2 decimals.
            Importe = Math.Round(Importe * 100, 2)

            'Encabezado 
            ImportePatron = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
            Crear_EOF = "2"
            Crear_EOF = Crear_EOF & "1"
            Crear_EOF = Crear_EOF & "001"
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & "01"
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Sucursal.Trim, 4, 0, "0")
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(CtaCargo.Trim, 20, 0, "0")
            Crear_EOF = Crear_EOF & "                    "
            str.WriteLine(Crear_EOF)

            'Detalle
            Registros_Traba = 1
            If Not (DatosDetalleNomina.Rows Is Nothing) Then
                For Each dr In DatosDetalleNomina.Rows
                    ' Detail amounts are scaled by 100 without the Math.Round applied to the
                    ' header sum.
                    Importe = IIf(Not IsDBNull(dr("total")), dr("total"), 0.0)
                    Importe = Importe * 100
                    ImportePatronDetalle = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
                    cuenta = If(Not IsDBNull(dr("cuenta")), dr("cuenta").trim, "")
                    Clabe = If(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR").trim, "")
                    ' Uses the same CDbl conversion and width-10 formatting as the first method,
                    ' so an empty or non-numeric key also throws here.
                    Clabe = CLS_LAYOUTS.InsertaCerosEnNumero(CDbl(Clabe), 10, 0)
                    Nombre = If(Not IsDBNull(dr("Nombre_completo")), dr("Nombre_completo").trim, "")
                    ' Ñ and # both become N before padding. Lowercase ñ is left unchanged.
                    Nombre = Nombre.Replace("Ñ", "N")
                    Nombre = Nombre.Replace("#", "N")
                    Nombre = Nombre & "                                                       "
                    ' Right-padded with spaces and cut to 55. A 20-character name gets 35 spaces,
                    ' and a 60-character name loses its last 5.
                    Nombre = Mid(Nombre, 1, 55)

                    ' With exact helper widths the detail line is 217 characters:
                    ' 1+1+3+18+2+20+10+30+55+40+24+13.
                    Crear_EOF = "3"
                    Crear_EOF = Crear_EOF & "0"
                    Crear_EOF = Crear_EOF & "001"
                    Crear_EOF = Crear_EOF & ImportePatronDetalle
                    Crear_EOF = Crear_EOF & "03"
                    Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(cuenta.Trim, 20, 0, "0")
                    Crear_EOF = Crear_EOF & Clabe
                    Crear_EOF = Crear_EOF & "                              "
                    Crear_EOF = Crear_EOF & Nombre
                    Crear_EOF = Crear_EOF & "                                        "
                    Crear_EOF = Crear_EOF & "                        "
                    Crear_EOF = Crear_EOF & "0000000000000"
                    str.WriteLine(Crear_EOF)

                    Registros_Traba = Registros_Traba + 1
                Next

            End If

            'Fin de Archivo
            Dim totalOper As String = CLS_LAYOUTS.InsertaCerosEnNumero(Registros_Traba - 1, 6, 0)
            ' Same trailer as the first method, built from the second pass's counter and the type
            ' 2 sum.
            Crear_EOF = "4"
            Crear_EOF = Crear_EOF & "001"
            Crear_EOF = Crear_EOF & totalOper
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & "000001"
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & " "
            str.WriteLine(Crear_EOF)

            str.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Process.Start(archivo)

        Catch exc As Exception

            MessageBox.Show("LayOut_BanamexTefC :" & exc.Message & "            " & Clabe)

        Finally
            str.Close()
        End Try


    End Function


    ''' <summary>
    ''' Variant D: the header ends with 15, D and 01, and record type 2 carries the row count.
    ''' Detail records are 419 wide, with a 16-wide worker key and a branch or bank field. Every
    ''' record is cut with Mid to a fixed length.
    ''' </summary>
    Function LayOut_BanamexTefD(ByVal DatosDetalleNomina As DataTable, _
           ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, _
           ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, _
           ByVal CtaCargo As String, ByVal FormaPago As String) As Integer


        Dim str As StreamWriter
        Dim Dia As Integer
        Dim Mes As String
        Dim Clabe As String

        str = New StreamWriter(archivo)
        Try

            Dim dtAux As DataTable
            Dim dr As DataRow
            Dim Concepto As String
            Dim emp As String, cuenta As String, RFC As String, Nombre As String
            Dim departamento As String
            Dim Tipo As String
            Dim Nomina As String
            Dim Importe As Double
            Dim Archivo_LayOut As String

            Dim Registros_Traba As Integer, Codigo_Referencia As String, ClabePatron As String, ImportePatron As String, CtaPatron As String, NomPatron As String
            Dim ImportePatronDetalle As String

            Dim Crear_EOF As String = ""
            Dim Nombre_Layout As String

            Dim NomPatron1 As String
            Dim NomPatron2 As String
            Dim NomPatron3 As String
            Dim NomPatron4 As String

            Dim Banco3 As String
            Dim Plaza4 As String
            Dim Contrato5 As String
            Dim Blanco6 As String
            Dim Blanco7 As String
            Dim Blanco8 As String


            'ENCABEZADO
            Registros_Traba = 1

            Dim serielayout As String = "001"
            Dim summarylayout As String = "03"
            ' The operation and bank codes written in each detail record switch on cmbBancos. The
            ' form's current selection is read at call time, so it decides the codes for the whole
            ' file.
            If cmbBancos.SelectedValue = "14" Then
                serielayout = "002"
                summarylayout = "04"
            End If


            If Not (DatosDetalleNomina.Rows Is Nothing) Then
                For Each dr In DatosDetalleNomina.Rows

                    If Registros_Traba = 1 Then
                        emp = If(Not IsDBNull(dr("nombre_compania")), dr("nombre_compania").trim, "")
                    End If
                    Importe = Importe + IIf(Not IsDBNull(dr("total")), dr("total"), 0.0)
                    Registros_Traba = Registros_Traba + 1
                Next
            End If

            emp = emp & "                                    "
            emp = Mid(emp, 1, 36)

            'Encabezado
            Crear_EOF = "1"
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Emisora.Trim, 12, 0, "0")
            Crear_EOF = Crear_EOF & Format(FechaAplica, "ddMMyy")
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Consecutivo.Trim, 4, 0, "0")
            Crear_EOF = Crear_EOF & emp

            Nombre_Layout = "NOMINA DEL " & Format(FechaAplica, "ddMMyy") & "                  "

            Crear_EOF = Crear_EOF & Mid(Nombre_Layout, 1, 20)
            Crear_EOF = Crear_EOF & "15"
            Crear_EOF = Crear_EOF & "D"
            Crear_EOF = Crear_EOF & "01"
            ' The pieces add up to 84 characters (1+12+6+4+36+20+2+1+2) when the helpers return
            ' their exact widths. Mid only cuts anything longer; it never pads a shorter line.
            Crear_EOF = Mid(Crear_EOF, 1, 84)
            str.WriteLine(Crear_EOF)

            Importe = Importe * 100

            'Encabezado 
            ImportePatron = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
            Crear_EOF = "2"
            Crear_EOF = Crear_EOF & "1"
            Crear_EOF = Crear_EOF & "001"
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & "01"
            Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(CtaCargo.Trim, 20, 0, "0")
            ' Taken from the first pass's counter, which is the row count plus 1 at this point, so
            ' 3 rows give 3. The pieces 1+1+3+18+2+20+6 make the 51 characters kept by Mid.
            Dim totalOper As String = CLS_LAYOUTS.InsertaCerosEnNumero(Registros_Traba - 1, 6, 0)
            Crear_EOF = Crear_EOF & totalOper   '--- registro numero 
            Crear_EOF = Mid(Crear_EOF, 1, 51)
            str.WriteLine(Crear_EOF)

            'Detalle
            Registros_Traba = 1
            If Not (DatosDetalleNomina.Rows Is Nothing) Then
                For Each dr In DatosDetalleNomina.Rows
                    Importe = IIf(Not IsDBNull(dr("total")), dr("total"), 0.0)
                    Importe = Importe * 100
                    ImportePatronDetalle = CLS_LAYOUTS.InsertaCerosEnNumero(Importe, 18, 0)
                    cuenta = If(Not IsDBNull(dr("cuenta")), dr("cuenta").trim, "")
                    Clabe = If(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR").trim, "")
                    ' Formatted to width 16 here instead of the 10 used by the other two methods.
                    Clabe = CLS_LAYOUTS.InsertaCerosEnNumero(CDbl(Clabe), 16, 0)
                    Nombre = If(Not IsDBNull(dr("Nombre_completo")), dr("Nombre_completo").trim, "")
                    Nombre = Nombre.Replace("Ñ", "N")
                    Nombre = Nombre.Replace("#", "N")

                    Nombre = Nombre & "                                                       "
                    Nombre = Mid(Nombre, 1, 55)

                    ' Blank fields are rebuilt for each row: four 35-character legends, then
                    ' fields of 14, 8, 80 and 50 spaces.
                    NomPatron1 = "                                   "
                    NomPatron2 = "                                   "
                    NomPatron3 = "                                   "
                    NomPatron4 = "                                   "
                    Banco3 = "              "
                    Plaza4 = "        "
                    Contrato5 = "                                                                                "
                    Blanco6 = "                                                  "

                    Crear_EOF = "3"
                    Crear_EOF = Crear_EOF & "0"
                    Crear_EOF = Crear_EOF & serielayout.Trim   '-- cve operacion
                    Crear_EOF = Crear_EOF & "01"
                    Crear_EOF = Crear_EOF & "001"  '-- numero de consecutivo del emisor
                    Crear_EOF = Crear_EOF & ImportePatronDetalle
                    Crear_EOF = Crear_EOF & summarylayout.Trim  '--- BANCO 
                    Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(cuenta.Trim, 20, 0, "0")  '--- CUENTA
                    Crear_EOF = Crear_EOF & Clabe    '  CLABE
                    Crear_EOF = Crear_EOF & Nombre
                    Crear_EOF = Crear_EOF & NomPatron1     'Leyenda 1 
                    Crear_EOF = Crear_EOF & NomPatron2     'Leyenda 2 
                    Crear_EOF = Crear_EOF & NomPatron3     'Leyenda 3 
                    Crear_EOF = Crear_EOF & NomPatron4     'Leyenda 4 
                    If cmbBancos.SelectedValue = "14" Then   '--Banregio, Consideraciones especiales
                        ' Takes the first four characters of the account. An account shorter than
                        ' four leaves this field short and shifts every later field left, because
                        ' the final Mid does not pad.
                        Crear_EOF = Crear_EOF & Mid(cuenta.Trim, 1, 4)    ' NUMERO SUCURSAL 
                    Else
                        ' Any other selection writes the Banco parameter, passed to the helper
                        ' with width 4 and fill "0".
                        Crear_EOF = Crear_EOF & InsertaCaracterEnCadena(Banco.Trim, 4, 0, "0")
                    End If

                    Crear_EOF = Crear_EOF & "00"     '--- TIPO DE CUENTA
                    Crear_EOF = Crear_EOF & Banco3         'RFC del Beneficiario No Usar
                    Crear_EOF = Crear_EOF & Plaza4         'ESPACIOS EN BLANCO
                    Crear_EOF = Crear_EOF & Contrato5 ' Correo electronico cuando se deposita en tar.
                    Crear_EOF = Crear_EOF & Blanco6        'Concepto de Pago movimientos en tar
                    ' The widths add up to 419 (1+1+3+2+3+18+2+20+16+55+140+4+2+14+8+80+50), so
                    ' the cut only removes overflow from longer pieces.
                    Crear_EOF = Mid(Crear_EOF, 1, 419)
                    str.WriteLine(Crear_EOF)

                    Registros_Traba = Registros_Traba + 1
                Next

            End If

            'Fin de Archivo
            totalOper = CLS_LAYOUTS.InsertaCerosEnNumero(Registros_Traba - 1, 6, 0)
            ' Recomputed after the second pass; it gives the same row count as in record type 2.
            ' The pieces 1+3+6+18+6+18 make the 52 characters kept, with no closing space.
            Crear_EOF = "4"
            Crear_EOF = Crear_EOF & "001"
            Crear_EOF = Crear_EOF & totalOper
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Crear_EOF & "000001"
            Crear_EOF = Crear_EOF & ImportePatron
            Crear_EOF = Mid(Crear_EOF, 1, 52)
            str.WriteLine(Crear_EOF)

            str.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Process.Start(archivo)

        Catch exc As Exception

            ' Appends the last worker key read, as the other two methods do.
            MessageBox.Show("LayOut_BanamexTefD :" & exc.Message & "            " & Clabe)

        Finally
            ' Closes the writer on both paths, flushing any lines written before a failure.
            str.Close()
        End Try

    End Function

#End Region

    '-------------------------------------------------------------------------------------------------------------------------------
#End Region

End Class
End Namespace
