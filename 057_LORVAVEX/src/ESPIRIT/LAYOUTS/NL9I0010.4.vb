Imports LORVAVEX.ESPIRIT.LAYOUTS.CLS_LAYOUTS
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form


#Region "LayOut_BanamexTefD_Altalix"
    ''' <summary>
    ''' Writes four record types in this order: header (1), charge-account total (2), one detail per
    ''' row (3) and summary (4). Each record is joined piece by piece and then cut to its fixed
    ''' width, so every piece must have exactly its stated length or all later fields shift.
    ''' </summary>
    Public Function LayOut_BanamexTefD_Altalix(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As DateTime, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        ' The writer is opened before the Try, so a bad path or a locked file raises to the caller
        ' instead of showing the message box. The file is created or overwritten and written as
        ' UTF-8 without a byte order mark, where characters outside ASCII take more than one byte.
        Dim sw As New StreamWriter(archivo)
        Dim X As Int32
        Dim DatosComapaniaNomina As DataTable
        Dim rowDetalle As DataRow
        Dim Compania As String
        Dim NombreEmpleado As String
        Dim erfc As String
        Dim TituloLayOut As String
        Dim ApellidoPaterno As String
        Dim ApellidoMaterno As String
        Dim Trabajador As String = Nothing
        Dim importe As String
        Dim Total As Double
        Dim Cuenta As String
        Dim contador As Integer
        Dim Tipreg1 As String = ""
        Dim Sustringconv As String
        Dim ImporteConv As String
        Dim TotalReg As String
        Dim ApellidoPatConv As String
        Dim ApellidoMatConv As String
        Dim NombreTrabajadorConv As String
        Dim NombreEmpOSoc As String
        Dim RFC As String
        Dim CURP As String
        Dim ClaveBanco As String
        Dim RefNumerica As String
        Dim TipoMovimiento As String
        Dim PlazaSucursal As String
        Dim SucursalPago As String
        Dim DigControl As String
        Try
            ' First pass over the rows. Only the first row supplies the company name, every row
            ' adds to the total, and a DBNull total counts as 0.0. contador ends one above the
            ' number of rows.
            contador = 1
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each rowDetalle In DatosDetalleNomina.Rows
                    If contador = 1 Then
                        Compania = If(Not IsDBNull(rowDetalle("nombre_compania")), rowDetalle("nombre_compania").trim, "")
                    End If
                    Total += IIf(Not IsDBNull(rowDetalle("total")), rowDetalle("total"), 0.0)
                    contador += 1
                Next
            End If

            ' With no rows Compania is still Nothing, which concatenation treats as empty, so the
            ' field becomes 36 spaces. A 4-character name gets 32 trailing spaces; a name over 36
            ' characters is cut.
            Compania += "                                    "

            Compania = Mid(Compania, 1, 36)

            Tipreg1 = "1" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += InsertaCaracterEnCadena(Emisora.Trim, 12, 0, "0") 'Numero Empresa 12 Position 2-13
            Tipreg1 += Format(FechaAplica, "yyMMdd") 'Fecha de aplicacion 6 Position 14-19
            Tipreg1 += InsertaCaracterEnCadena(Consecutivo.Trim, 4, 0, "0") 'Consecutivo de archivo Position 20-23
            Tipreg1 += Compania 'Nombre de la Empresa Position 24-59
            ' "NOMINA DEL " plus the ddMMyy date is 17 characters, so the cut at 20 leaves 3
            ' trailing spaces. The title uses ddMMyy while the date field at position 14 uses
            ' yyMMdd.
            TituloLayOut = "NOMINA DEL " + Format(FechaAplica, "ddMMyy") + "                  "
            Tipreg1 += Mid(TituloLayOut, 1, 20) 'Identificador del Servicio Position 60-79
            Tipreg1 += "15" 'Tipo de Cuenta Cargo Position 80-81
            Tipreg1 += "D" 'Moneda 1 Position 82-82
            Tipreg1 += "01" 'Grupo de Empresas Position 83-84
            ' 1+12+6+4+36+20+2+1+2 = 84.
            Tipreg1 = Mid(Tipreg1, 1, 84) 'Tamanio total del registro
            sw.WriteLine(Tipreg1)

            Total = Total * 100
            ' TotalReg has to be taken here, before the detail loop reuses Total for each row's
            ' own amount; the summary record writes this same value twice. Amounts go out in
            ' hundredths: totals 1000.50 and 250.25 sum to 1250.75, which becomes 125075.
            TotalReg = InsertaCerosEnNumero(Total, 18, 0)
            Tipreg1 = "2" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += "1" 'Campo Fijo 1 Posicion 2-2
            Tipreg1 += "001" 'Campo Fijo 001 Posicion 3-5

            Tipreg1 += TotalReg 'Importe total Posicion 6-23
            Tipreg1 += "01" 'Campo Fijo 01 Posicion 24-25
            Tipreg1 += InsertaCaracterEnCadena(CtaCargo.Trim, 20, 0, "0") 'Cuenta 20 Posicion 26-45
            ' contador - 1 is the number of detail rows; with 3 rows the first pass leaves
            ' contador at 4, so the count is 3.
            RefNumerica = InsertaCerosEnNumero(contador - 1, 6, 0) 'Referencia Numericas 6 Posicion 46-51
            Tipreg1 += RefNumerica
            ' 1+1+3+18+2+20+6 = 51.
            Tipreg1 = Mid(Tipreg1, 1, 51) 'Tamanio total del renglon
            sw.WriteLine(Tipreg1)

            ' Restarted at 1 so the count taken after this pass matches the one in the charge
            ' record, as long as the table does not change between the two passes.
            contador = 1
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each rowDetalle In DatosDetalleNomina.Rows
                    ' From here on Total holds only this row's amount, not the sum, so nothing
                    ' after this loop may read it as the file total.
                    Total = IIf(Not IsDBNull(rowDetalle("total")), rowDetalle("total"), 0.0)
                    Total = Total * 100
                    ImporteConv = InsertaCerosEnNumero(Total, 18, 0)
                    Cuenta = If(Not IsDBNull(rowDetalle("cuenta")), rowDetalle("cuenta").trim, "")
                    Trabajador = If(Not IsDBNull(rowDetalle("CLAVE_TRABAJADOR")), rowDetalle("CLAVE_TRABAJADOR").trim, "")
                    Trabajador = InsertaCerosEnNumero(Trabajador, 16, 0)
                    NombreTrabajadorConv = If(Not IsDBNull(rowDetalle("nombre")), rowDetalle("nombre").trim, "")
                    ApellidoPatConv = If(Not IsDBNull(rowDetalle("paterno")), rowDetalle("paterno").trim, "")
                    ApellidoMatConv = If(Not IsDBNull(rowDetalle("materno")), rowDetalle("materno").trim, "")
                    ' The name goes out as nombre,paterno/materno, for example A,B/C; the comma
                    ' and slash stay even when a part is empty.
                    NombreEmpOSoc = NombreTrabajadorConv.Trim + "," + ApellidoPatConv.Trim + "/" + ApellidoMatConv.Trim
                    ' Ñ and # are each written as N.
                    NombreEmpOSoc = NombreEmpOSoc.Replace("Ñ", "N")
                    NombreEmpOSoc = NombreEmpOSoc.Replace("#", "N")
                    ' Padded with 55 spaces and then cut to 55, so the name always fills positions
                    ' 67-121 and a longer name loses its tail.
                    NombreEmpOSoc += "                                                       "
                    NombreEmpOSoc = Mid(NombreEmpOSoc, 1, 55)
                    ' These blank literals are the whole content of their fields. Each must keep
                    ' exactly the width in its position comment (35, 35, 35, 35, 14, 8, 80, 50),
                    ' since nothing pads or cuts them one by one.
                    RFC = "                                   "
                    CURP = "                                   "
                    erfc = "                                   "
                    PlazaSucursal = "                                   "
                    DigControl = "              "
                    SucursalPago = "        "
                    NombreEmpleado = "                                                                                "
                    Sustringconv = "                                                  "
                    Tipreg1 = "3" 'Tipo de Registro 1 Postion 1-1
                    Tipreg1 += "0" 'Campo Fijo 0 Posicion 2-2
                    Tipreg1 += "001" 'Campo Fijo 001 Posicion 3-5
                    Tipreg1 += "01" 'Campo Fijo 01 Posicion 6-7
                    Tipreg1 += "001" 'Campo Fijo 001 Posicion 8-10
                    Tipreg1 += ImporteConv 'Importe Posicion 11-28
                    Tipreg1 += "03" 'Documento Posicion 29-30
                    Tipreg1 += InsertaCaracterEnCadena(Cuenta.Trim, 20, 0, "0") 'Cuenta Abono Posicion 31-50
                    Tipreg1 += Trabajador 'Referencia Empleado Posicion 51-66
                    Tipreg1 += NombreEmpOSoc 'Nombre del Trabajador Posicion 67-121
                    Tipreg1 += RFC 'RFC 122-156
                    Tipreg1 += CURP 'CURP 157-191
                    Tipreg1 += erfc 'eRFC 192-226
                    Tipreg1 += PlazaSucursal 'Plaza Sucursal 227-261
                    Tipreg1 += InsertaCaracterEnCadena(Banco.Trim, 4, 0, "0") 'Clave del Banco 262-265
                    Tipreg1 += "00" 'Tipo de Cuenta 266-267
                    Tipreg1 += DigControl 'Digito de control 268-281
                    Tipreg1 += SucursalPago 'Sucursal Bco Pagador 282-289
                    Tipreg1 += NombreEmpleado 'NombreEmpleado 290-369
                    Tipreg1 += Sustringconv 'Prodigy 370-419
                    ' Widths add to 419: 10 fixed, 18 amount, 2 document, 20 account, 16 key, 55
                    ' name, four blocks of 35, 4 bank, 2 account type, 14, 8, 80 and 50.
                    Tipreg1 = Mid(Tipreg1, 1, 419) 'Tamanio total del renglon
                    sw.WriteLine(Tipreg1)
                    contador += 1
                Next
            End If
            ' The count comes from the detail pass; positions 5-10 follow the 4 characters of "4"
            ' and "001".
            RefNumerica = InsertaCerosEnNumero(contador - 1, 6, 0) 'Referencia Numericas 6 Posicion 5-10
            Tipreg1 = "4" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += "001" 'Campo Fijo 001 Posicion 2-4
            Tipreg1 += RefNumerica
            Tipreg1 += TotalReg 'Importe total Posicion 11-28
            Tipreg1 += "000001" 'Campo Fijo 000001 Posicion 29-34
            Tipreg1 += TotalReg 'Importe total Posicion 35-52

            ' 1+3+6+18+6+18 = 52.
            Tipreg1 = Mid(Tipreg1, 1, 52) 'Tamanio total del renglon
            sw.WriteLine(Tipreg1)
            ' Close flushes the buffered lines; it must come before Process.Start, or the opened
            ' file may show an empty or partial layout.
            sw.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the file with the program Windows associates with its extension.
            Process.Start(archivo)
        Catch ex As Exception
            ' Trabajador holds the padded key of the last row reached, so the message points at
            ' the row that failed; before the detail loop it is still Nothing and shows as empty.
            MessageBox.Show("LayOut_BanamexTefD_Altalix :" + ex.Message + "            " + Trabajador)
        Finally
            sw.Close()
        End Try
    End Function
#End Region

#Region "LayOut_BanamexTefD_Dalmemex"
    ''' <summary>
    ''' Same layout and steps as LayOut_BanamexTefD_Altalix; only the error message prefix differs,
    ''' so a change to the format has to be made in all three functions.
    ''' </summary>
    Public Function LayOut_BanamexTefD_Dalmemex(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As DateTime, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(archivo)
        Dim X As Int32
        Dim DatosComapaniaNomina As DataTable
        Dim rowDetalle As DataRow
        Dim Compania As String
        Dim NombreEmpleado As String
        Dim erfc As String
        Dim TituloLayOut As String
        Dim ApellidoPaterno As String
        Dim ApellidoMaterno As String
        Dim Trabajador As String = Nothing
        Dim importe As String
        Dim Total As Double
        Dim Cuenta As String
        Dim contador As Integer
        Dim Tipreg1 As String = ""
        Dim Sustringconv As String
        Dim ImporteConv As String
        Dim TotalReg As String
        Dim ApellidoPatConv As String
        Dim ApellidoMatConv As String
        Dim NombreTrabajadorConv As String
        Dim NombreEmpOSoc As String
        Dim RFC As String
        Dim CURP As String
        Dim ClaveBanco As String
        Dim RefNumerica As String
        Dim TipoMovimiento As String
        Dim PlazaSucursal As String
        Dim SucursalPago As String
        Dim DigControl As String
        Try
            contador = 1
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each rowDetalle In DatosDetalleNomina.Rows
                    If contador = 1 Then
                        Compania = If(Not IsDBNull(rowDetalle("nombre_compania")), rowDetalle("nombre_compania").trim, "")
                    End If
                    Total += IIf(Not IsDBNull(rowDetalle("total")), rowDetalle("total"), 0.0)
                    contador += 1
                Next
            End If

            Compania += "                                    "

            Compania = Mid(Compania, 1, 36)

            Tipreg1 = "1" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += InsertaCaracterEnCadena(Emisora.Trim, 12, 0, "0") 'Numero Empresa 12 Position 2-13
            Tipreg1 += Format(FechaAplica, "yyMMdd") 'Fecha de aplicacion 6 Position 14-19
            Tipreg1 += InsertaCaracterEnCadena(Consecutivo.Trim, 4, 0, "0") 'Consecutivo de archivo Position 20-23
            Tipreg1 += Compania 'Nombre de la Empresa Position 24-59
            TituloLayOut = "NOMINA DEL " + Format(FechaAplica, "ddMMyy") + "                  "
            Tipreg1 += Mid(TituloLayOut, 1, 20) 'Identificador del Servicio Position 60-79
            Tipreg1 += "15" 'Tipo de Cuenta Cargo Position 80-81
            Tipreg1 += "D" 'Moneda 1 Position 82-82
            Tipreg1 += "01" 'Grupo de Empresas Position 83-84
            Tipreg1 = Mid(Tipreg1, 1, 84) 'Tamanio total del registro
            sw.WriteLine(Tipreg1)

            Total = Total * 100
            ' As in LayOut_BanamexTefD_Altalix, TotalReg must be taken before the detail loop
            ' reuses Total; the summary record depends on it.
            TotalReg = InsertaCerosEnNumero(Total, 18, 0)
            Tipreg1 = "2" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += "1" 'Campo Fijo 1 Posicion 2-2
            Tipreg1 += "001" 'Campo Fijo 001 Posicion 3-5

            Tipreg1 += TotalReg 'Importe total Posicion 6-23
            Tipreg1 += "01" 'Campo Fijo 01 Posicion 24-25
            Tipreg1 += InsertaCaracterEnCadena(CtaCargo.Trim, 20, 0, "0") 'Cuenta 20 Posicion 26-45
            RefNumerica = InsertaCerosEnNumero(contador - 1, 6, 0) 'Referencia Numericas 6 Posicion 46-51
            Tipreg1 += RefNumerica
            Tipreg1 = Mid(Tipreg1, 1, 51) 'Tamanio total del renglon
            sw.WriteLine(Tipreg1)

            ' Restarted at 1 so the summary count matches the count in the charge record.
            contador = 1
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each rowDetalle In DatosDetalleNomina.Rows
                    Total = IIf(Not IsDBNull(rowDetalle("total")), rowDetalle("total"), 0.0)
                    Total = Total * 100
                    ImporteConv = InsertaCerosEnNumero(Total, 18, 0)
                    Cuenta = If(Not IsDBNull(rowDetalle("cuenta")), rowDetalle("cuenta").trim, "")
                    Trabajador = If(Not IsDBNull(rowDetalle("CLAVE_TRABAJADOR")), rowDetalle("CLAVE_TRABAJADOR").trim, "")
                    Trabajador = InsertaCerosEnNumero(Trabajador, 16, 0)
                    NombreTrabajadorConv = If(Not IsDBNull(rowDetalle("nombre")), rowDetalle("nombre").trim, "")
                    ApellidoPatConv = If(Not IsDBNull(rowDetalle("paterno")), rowDetalle("paterno").trim, "")
                    ApellidoMatConv = If(Not IsDBNull(rowDetalle("materno")), rowDetalle("materno").trim, "")
                    NombreEmpOSoc = NombreTrabajadorConv.Trim + "," + ApellidoPatConv.Trim + "/" + ApellidoMatConv.Trim
                    NombreEmpOSoc = NombreEmpOSoc.Replace("Ñ", "N")
                    NombreEmpOSoc = NombreEmpOSoc.Replace("#", "N")
                    NombreEmpOSoc += "                                                       "
                    NombreEmpOSoc = Mid(NombreEmpOSoc, 1, 55)
                    RFC = "                                   "
                    CURP = "                                   "
                    erfc = "                                   "
                    PlazaSucursal = "                                   "
                    DigControl = "              "
                    SucursalPago = "        "
                    NombreEmpleado = "                                                                                "
                    Sustringconv = "                                                  "
                    Tipreg1 = "3" 'Tipo de Registro 1 Postion 1-1
                    Tipreg1 += "0" 'Campo Fijo 0 Posicion 2-2
                    Tipreg1 += "001" 'Campo Fijo 001 Posicion 3-5
                    Tipreg1 += "01" 'Campo Fijo 01 Posicion 6-7
                    Tipreg1 += "001" 'Campo Fijo 001 Posicion 8-10
                    Tipreg1 += ImporteConv 'Importe Posicion 11-28
                    Tipreg1 += "03" 'Documento Posicion 29-30
                    Tipreg1 += InsertaCaracterEnCadena(Cuenta.Trim, 20, 0, "0") 'Cuenta Abono Posicion 31-50
                    Tipreg1 += Trabajador 'Referencia Empleado Posicion 51-66
                    Tipreg1 += NombreEmpOSoc 'Nombre del Trabajador Posicion 67-121
                    Tipreg1 += RFC 'RFC 122-156
                    Tipreg1 += CURP 'CURP 157-191
                    Tipreg1 += erfc 'eRFC 192-226
                    Tipreg1 += PlazaSucursal 'Plaza Sucursal 227-261
                    Tipreg1 += InsertaCaracterEnCadena(Banco.Trim, 4, 0, "0") 'Clave del Banco 262-265
                    Tipreg1 += "00" 'Tipo de Cuenta 266-267
                    Tipreg1 += DigControl 'Digito de control 268-281
                    Tipreg1 += SucursalPago 'Sucursal Bco Pagador 282-289
                    Tipreg1 += NombreEmpleado 'NombreEmpleado 290-369
                    Tipreg1 += Sustringconv 'Prodigy 370-419
                    Tipreg1 = Mid(Tipreg1, 1, 419) 'Tamanio total del renglon
                    sw.WriteLine(Tipreg1)
                    contador += 1
                Next
            End If
            RefNumerica = InsertaCerosEnNumero(contador - 1, 6, 0) 'Referencia Numericas 6 Posicion 5-10
            Tipreg1 = "4" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += "001" 'Campo Fijo 001 Posicion 2-4
            Tipreg1 += RefNumerica
            Tipreg1 += TotalReg 'Importe total Posicion 11-28
            Tipreg1 += "000001" 'Campo Fijo 000001 Posicion 29-34
            Tipreg1 += TotalReg 'Importe total Posicion 35-52

            Tipreg1 = Mid(Tipreg1, 1, 52) 'Tamanio total del renglon
            sw.WriteLine(Tipreg1)
            ' Close before Process.Start so the opened file holds every line.
            sw.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            ' Trabajador shows the padded key of the last row reached, or nothing before the
            ' detail loop.
            MessageBox.Show("LayOut_BanamexTefD_Dalmemex :" + ex.Message + "            " + Trabajador)
        Finally
            sw.Close()
        End Try
    End Function
#End Region

#Region "LayOut_BanamexTefD_Promotora"
    ''' <summary>
    ''' Same layout and steps as LayOut_BanamexTefD_Altalix; only the error message prefix differs,
    ''' so a change to the format has to be made in all three functions.
    ''' </summary>
    Public Function LayOut_BanamexTefD_Promotora(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As DateTime, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim sw As New StreamWriter(archivo)
        Dim X As Int32
        Dim DatosComapaniaNomina As DataTable
        Dim rowDetalle As DataRow
        Dim Compania As String
        Dim NombreEmpleado As String
        Dim erfc As String
        Dim TituloLayOut As String
        Dim ApellidoPaterno As String
        Dim ApellidoMaterno As String
        Dim Trabajador As String = Nothing
        Dim importe As String
        Dim Total As Double
        Dim Cuenta As String
        Dim contador As Integer
        Dim Tipreg1 As String = ""
        Dim Sustringconv As String
        Dim ImporteConv As String
        Dim TotalReg As String
        Dim ApellidoPatConv As String
        Dim ApellidoMatConv As String
        Dim NombreTrabajadorConv As String
        Dim NombreEmpOSoc As String
        Dim RFC As String
        Dim CURP As String
        Dim ClaveBanco As String
        Dim RefNumerica As String
        Dim TipoMovimiento As String
        Dim PlazaSucursal As String
        Dim SucursalPago As String
        Dim DigControl As String
        Try
            contador = 1
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each rowDetalle In DatosDetalleNomina.Rows
                    If contador = 1 Then
                        Compania = If(Not IsDBNull(rowDetalle("nombre_compania")), rowDetalle("nombre_compania").trim, "")
                    End If
                    Total += IIf(Not IsDBNull(rowDetalle("total")), rowDetalle("total"), 0.0)
                    contador += 1
                Next
            End If

            Compania += "                                    "

            Compania = Mid(Compania, 1, 36)

            Tipreg1 = "1" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += InsertaCaracterEnCadena(Emisora.Trim, 12, 0, "0") 'Numero Empresa 12 Position 2-13
            Tipreg1 += Format(FechaAplica, "yyMMdd") 'Fecha de aplicacion 6 Position 14-19
            Tipreg1 += InsertaCaracterEnCadena(Consecutivo.Trim, 4, 0, "0") 'Consecutivo de archivo Position 20-23
            Tipreg1 += Compania 'Nombre de la Empresa Position 24-59
            TituloLayOut = "NOMINA DEL " + Format(FechaAplica, "ddMMyy") + "                  "
            Tipreg1 += Mid(TituloLayOut, 1, 20) 'Identificador del Servicio Position 60-79
            Tipreg1 += "15" 'Tipo de Cuenta Cargo Position 80-81
            Tipreg1 += "D" 'Moneda 1 Position 82-82
            Tipreg1 += "01" 'Grupo de Empresas Position 83-84
            Tipreg1 = Mid(Tipreg1, 1, 84) 'Tamanio total del registro
            sw.WriteLine(Tipreg1)

            Total = Total * 100
            ' As in LayOut_BanamexTefD_Altalix, TotalReg must be taken before the detail loop
            ' reuses Total; the summary record depends on it.
            TotalReg = InsertaCerosEnNumero(Total, 18, 0)
            Tipreg1 = "2" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += "1" 'Campo Fijo 1 Posicion 2-2
            Tipreg1 += "001" 'Campo Fijo 001 Posicion 3-5

            Tipreg1 += TotalReg 'Importe total Posicion 6-23
            Tipreg1 += "01" 'Campo Fijo 01 Posicion 24-25
            Tipreg1 += InsertaCaracterEnCadena(CtaCargo.Trim, 20, 0, "0") 'Cuenta 20 Posicion 26-45
            RefNumerica = InsertaCerosEnNumero(contador - 1, 6, 0) 'Referencia Numericas 6 Posicion 46-51
            Tipreg1 += RefNumerica
            Tipreg1 = Mid(Tipreg1, 1, 51) 'Tamanio total del renglon
            sw.WriteLine(Tipreg1)

            ' Restarted at 1 so the summary count matches the count in the charge record.
            contador = 1
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each rowDetalle In DatosDetalleNomina.Rows
                    Total = IIf(Not IsDBNull(rowDetalle("total")), rowDetalle("total"), 0.0)
                    Total = Total * 100
                    ImporteConv = InsertaCerosEnNumero(Total, 18, 0)
                    Cuenta = If(Not IsDBNull(rowDetalle("cuenta")), rowDetalle("cuenta").trim, "")
                    Trabajador = If(Not IsDBNull(rowDetalle("CLAVE_TRABAJADOR")), rowDetalle("CLAVE_TRABAJADOR").trim, "")
                    Trabajador = InsertaCerosEnNumero(Trabajador, 16, 0)
                    NombreTrabajadorConv = If(Not IsDBNull(rowDetalle("nombre")), rowDetalle("nombre").trim, "")
                    ApellidoPatConv = If(Not IsDBNull(rowDetalle("paterno")), rowDetalle("paterno").trim, "")
                    ApellidoMatConv = If(Not IsDBNull(rowDetalle("materno")), rowDetalle("materno").trim, "")
                    NombreEmpOSoc = NombreTrabajadorConv.Trim + "," + ApellidoPatConv.Trim + "/" + ApellidoMatConv.Trim
                    NombreEmpOSoc = NombreEmpOSoc.Replace("Ñ", "N")
                    NombreEmpOSoc = NombreEmpOSoc.Replace("#", "N")
                    NombreEmpOSoc += "                                                       "
                    NombreEmpOSoc = Mid(NombreEmpOSoc, 1, 55)
                    RFC = "                                   "
                    CURP = "                                   "
                    erfc = "                                   "
                    PlazaSucursal = "                                   "
                    DigControl = "              "
                    SucursalPago = "        "
                    NombreEmpleado = "                                                                                "
                    Sustringconv = "                                                  "
                    Tipreg1 = "3" 'Tipo de Registro 1 Postion 1-1
                    Tipreg1 += "0" 'Campo Fijo 0 Posicion 2-2
                    Tipreg1 += "001" 'Campo Fijo 001 Posicion 3-5
                    Tipreg1 += "01" 'Campo Fijo 01 Posicion 6-7
                    Tipreg1 += "001" 'Campo Fijo 001 Posicion 8-10
                    Tipreg1 += ImporteConv 'Importe Posicion 11-28
                    Tipreg1 += "03" 'Documento Posicion 29-30
                    Tipreg1 += InsertaCaracterEnCadena(Cuenta.Trim, 20, 0, "0") 'Cuenta Abono Posicion 31-50
                    Tipreg1 += Trabajador 'Referencia Empleado Posicion 51-66
                    Tipreg1 += NombreEmpOSoc 'Nombre del Trabajador Posicion 67-121
                    Tipreg1 += RFC 'RFC 122-156
                    Tipreg1 += CURP 'CURP 157-191
                    Tipreg1 += erfc 'eRFC 192-226
                    Tipreg1 += PlazaSucursal 'Plaza Sucursal 227-261
                    Tipreg1 += InsertaCaracterEnCadena(Banco.Trim, 4, 0, "0") 'Clave del Banco 262-265
                    Tipreg1 += "00" 'Tipo de Cuenta 266-267
                    Tipreg1 += DigControl 'Digito de control 268-281
                    Tipreg1 += SucursalPago 'Sucursal Bco Pagador 282-289
                    Tipreg1 += NombreEmpleado 'NombreEmpleado 290-369
                    Tipreg1 += Sustringconv 'Prodigy 370-419
                    Tipreg1 = Mid(Tipreg1, 1, 419) 'Tamanio total del renglon
                    sw.WriteLine(Tipreg1)
                    contador += 1
                Next
            End If
            RefNumerica = InsertaCerosEnNumero(contador - 1, 6, 0) 'Referencia Numericas 6 Posicion 5-10
            Tipreg1 = "4" 'Tipo de Registro 1 Postion 1-1
            Tipreg1 += "001" 'Campo Fijo 001 Posicion 2-4
            Tipreg1 += RefNumerica
            Tipreg1 += TotalReg 'Importe total Posicion 11-28
            Tipreg1 += "000001" 'Campo Fijo 000001 Posicion 29-34
            Tipreg1 += TotalReg 'Importe total Posicion 35-52

            Tipreg1 = Mid(Tipreg1, 1, 52) 'Tamanio total del renglon
            sw.WriteLine(Tipreg1)
            ' Close before Process.Start so the opened file holds every line.
            sw.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            ' Trabajador shows the padded key of the last row reached, or nothing before the
            ' detail loop.
            MessageBox.Show("LayOut_BanamexTefD_Promotora :" + ex.Message + "            " + Trabajador)
        Finally
            sw.Close()
        End Try
    End Function
#End Region

End Class
End Namespace
