' Writes bank payroll payment files from a DataTable of payroll rows, one fixed-width text line
' per record, in two formats. The Scotiabank layout writes two header lines, one detail line per
' row and two trailer lines carrying the row count and the summed amount in cents, and cuts every
' line to 370 characters. The Bancomer layout writes only detail lines, numbered from 1 and cut to
' 108 characters. Both read the cuenta, total, CLAVE_TRABAJADOR and nombre_completo columns plus
' an RFC column, turn amounts into cents, show a confirmation and then open the finished file.
Imports System.IO

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form


#Region "Layouts de Datos Relevantes"


    ''' <summary>
    ''' The writer is opened before the Try, so a bad or unwritable path throws to the caller
    ''' instead of reaching the error message box. Any later failure is shown in a message box and
    ''' swallowed, and the Finally block closes the file.
    ''' </summary>
    Public Function LayOut_Scotiabank(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String) As Integer
        Dim SW As New StreamWriter(archivo.Trim)
        Dim Registro As System.Data.DataRow
        Dim Texto As String = ""
        Dim NumPartida As Integer  ' Número de Partida en Curso
        Dim Cuenta, Nombre, Nombre_Completo, Importe, Sec_Nom, rfc_trabajador, Empresa, Departamento As String
        Dim Fecha_Movto, Fecha_Aplica, Fecha_Aplica_Ceros As String
        Dim Imp_Pago As Double
        Dim TotalPartidas As String
        Dim Total_Importe As Double
        Dim Total_Reg_EETA As String
        ' These are fixed pools of 100 spaces and 100 zeros, and Mid slices give runs of any
        ' shorter length. Appending four Espacios to a record lets it reach the 370-character cut
        ' even when its data fields are short.
        Dim Espacios As String = "                                                                                                    "
        Dim Ceros As String = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        Dim Ceros_Relleno As String = "00000000000000000000"

        NumPartida = 0
        Total_Importe = 0.0

        Try


            'Armando Encabezado
            Dim longitud As Integer = IIf(5 - Len(Contrato.Trim) > 0, 5 - Len(Contrato.Trim), 0)
            ' Left-pads the contract with zeros to five characters, so "123" gets longitud 2 and
            ' becomes "00123". A contract of five or more characters gets longitud 0, Mid returns
            ' nothing, and the value is kept whole rather than truncated.
            Contrato = Mid(Ceros_Relleno, 1, longitud) + Contrato.Trim()
            Texto = "EEHA" + Contrato + Consecutivo.Trim() + Mid(Ceros, 1, 27) + Espacios + Espacios + Espacios + Espacios
            ' Every record is cut to 370 characters, so an overlong Consecutivo shifts the later
            ' fields instead of raising an error.
            Texto = Mid(Texto, 1, 370)
            SW.WriteLine(Texto)
            ' Builds Fecha_Aplica as yyyyMMdd from the year plus a zero-padded month and day; for
            ' example, 5 March 2024 gives "20240305".
            Fecha_Aplica = Year(FechaAplica)
            If Month(FechaAplica) < 10 Then _
                Fecha_Aplica = Fecha_Aplica & "0" & Month(FechaAplica) _
                            Else _
                Fecha_Aplica = Fecha_Aplica & Month(FechaAplica)

            ' These branches also start Fecha_Movto as ddMMyyyy, giving "05032024" for that date.
            ' In the Else branch Fecha_Movto is still Nothing, which VB string concatenation
            ' treats as empty.
            If FechaAplica.Day < 10 Then
                Fecha_Aplica = Fecha_Aplica & "0" & FechaAplica.Day
                Fecha_Movto = "0" & FechaAplica.Day
            Else
                Fecha_Aplica = Fecha_Aplica & FechaAplica.Day
                Fecha_Movto = Fecha_Movto & FechaAplica.Day
            End If

            If Month(FechaAplica) < 10 Then _
                Fecha_Movto = Fecha_Movto & "0" & Month(FechaAplica) _
                            Else _
                Fecha_Movto = Fecha_Movto & Month(FechaAplica)

            Fecha_Movto = Fecha_Movto & Year(FechaAplica)
            Texto = "NOMINA QUINCENA " + Fecha_Movto + "                       "
            longitud = IIf(11 - Len(CtaCargo.Trim) > 0, 11 - Len(CtaCargo.Trim), 0)
            ' The account to charge is left-padded with zeros to 11 characters; longer values pass
            ' through whole.
            CtaCargo = Mid(Ceros_Relleno, 1, longitud) + CtaCargo.Trim()
            longitud = IIf(10 - Len(Fecha_Aplica.Trim) > 0, 10 - Len(Fecha_Aplica.Trim), 0)
            ' Pads the eight-character date to ten, so "20240305" becomes "0020240305" in the EEHB
            ' record.
            Fecha_Aplica_Ceros = Mid(Ceros_Relleno, 1, longitud) + Fecha_Aplica.Trim()
            'Armando Registro B 
            Texto = "EEHB000000" + CtaCargo + Fecha_Aplica_Ceros + "000" + Espacios + Espacios + Espacios + Espacios
            Texto = Mid(Texto, 1, 370)
            SW.WriteLine(Texto)

            rfc_trabajador = "                                                               "
            Empresa = Mid("                                                            ", 1, 22)

            For Each Registro In DatosDetalleNomina.Rows

                ' The RFC is space-padded and cut to exactly 13 characters, and a null becomes 13
                ' spaces.
                rfc_trabajador = If(IsDBNull(Registro("RFC")) = False, Registro("RFC").trim, "")
                rfc_trabajador = rfc_trabajador + "                                        "
                rfc_trabajador = Mid(rfc_trabajador, 1, 13)
                Departamento = Sucursal.Trim()
                Departamento = Departamento + "   "
                Departamento = Mid(Departamento, 1, 3)

                Cuenta = If(IsDBNull(Registro("cuenta")) = False, Registro("cuenta").trim, "")
                Cuenta = CLS_LAYOUTS.InsertaCerosEnNumero(Cuenta, 20, 0)
                ' A null total counts as zero. Multiplying by 100 expresses the amount in cents,
                ' so 1234.56 becomes 123456 both in this row's amount field and in the running
                ' total that the trailers use.
                Imp_Pago = IIf(IsDBNull(Registro("total")) = False, Registro("total"), 0.0)
                Imp_Pago = Imp_Pago * 100
                Importe = CLS_LAYOUTS.InsertaCerosEnNumero(Imp_Pago, 15, 0)
                Total_Importe = Total_Importe + Imp_Pago
                Nombre = If(IsDBNull(Registro("CLAVE_TRABAJADOR")) = False, Registro("CLAVE_TRABAJADOR").trim, "")
                Nombre = Nombre + "                                        "
                Nombre = Mid(Nombre, 1, 20)

                Nombre_Completo = If(IsDBNull(Registro("nombre_completo")) = False, Registro("nombre_completo").trim, "")
                ' Ñ and # are both replaced by N before the name is padded or cut to 40
                ' characters.
                Nombre_Completo = Nombre_Completo.Replace("Ñ", "N")
                Nombre_Completo = Nombre_Completo.Replace("#", "N")
                Nombre_Completo = Nombre_Completo + "                                        "
                Nombre_Completo = Mid(Nombre_Completo, 1, 40)

                ' Forms a sixteen-character field from a fixed ten-digit prefix plus the first six
                ' characters of the padded worker key.
                Sec_Nom = "0000000010" + Mid(Nombre, 1, 6)

                'Armando Registro C

                Texto = "EEDA0400" + Importe + Fecha_Aplica + "01" + Nombre + rfc_trabajador + Nombre_Completo + Sec_Nom + "0000000000" + Cuenta + "00000                                        1 00000044044001" + Mid(Espacios, 1, 50) + Mid(Espacios, 1, 60) + "0000000000000000000000000" + Mid(Espacios, 1, 22) + Espacios
                ' The detail line places the amount in cents and the yyyyMMdd date right after
                ' "EEDA0400". Key, RFC, name and account follow, then fixed filler, and the whole
                ' line is cut to 370 characters.
                Texto = Mid(Texto, 1, 370)
                SW.WriteLine(Texto)
                ' This counts written detail lines for the trailers.
                NumPartida = NumPartida + 1

            Next
            ' Both trailers share the row count, passed through the helper with width 7, and the
            ' summed cents, passed with width 17. With no rows, the helper receives 0 and 0.0.
            TotalPartidas = CLS_LAYOUTS.InsertaCerosEnNumero(NumPartida, 7, 0)
            Total_Reg_EETA = CLS_LAYOUTS.InsertaCerosEnNumero(Total_Importe, 17, 0)
            'Armando Registro Total
            Texto = "EETB" + TotalPartidas + Total_Reg_EETA + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 48) + Mid(Ceros, 1, 48) + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 51) + Espacios + Espacios
            Texto = Mid(Texto, 1, 370)
            SW.WriteLine(Texto)
            'Armando Registro Totalizador

            Texto = "EETA" + TotalPartidas + Total_Reg_EETA + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 48) + Mid(Ceros, 1, 48) + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 24) + Mid(Ceros, 1, 30) + Espacios + Espacios
            ' The EETA line repeats the EETB count and total with a different split of zero runs,
            ' and is written after EETB.
            Texto = Mid(Texto, 1, 370)
            SW.WriteLine(Texto)
            SW.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the written file with the program the system associates with its extension.
            ' This runs only after the success message is dismissed.
            Process.Start(archivo)


        Catch ex As Exception
            MessageBox.Show("LayOut_Scotiabank :" + ex.Message)
        Finally
            SW.Close()
        End Try
    End Function


    ''' <summary>
    ''' Lee el contenido de la tabla DatosDetalleNomina y genera una Interface para el Banco Bancomer en NETCASH
    ''' </summary>
    ''' <param name="DatosDetalleNomina">Tabla de donde se tomará la informacion</param>
    ''' <param name="archivo">Donde almacenará el archivo generado</param>
    ''' <param name="Banco">Banco donde se depositará el dinero (Bancomer)</param>
    ''' <param name="Sucursal">Sucursal de Depósito del dinero</param>
    ''' <param name="Contrato">Número de Contrato con el Banco</param>
    ''' <param name="Emisora">Emisor de la Interface</param>
    ''' <param name="Consecutivo">Número consecutivo para identificar la Interface</param>
    ''' <param name="FechaAplica">Fecha en la que se aplica el Pago Nómina</param>
    ''' <param name="CtaCargo">Cuenta que se Cargada en la Nómina</param>
    ''' <param name="FormaPago">Radio Button( Depósito Bancario o Cheque )</param>
    ''' <remarks>MessageBox Interface Generada en archivo; MessageBox Error al Generar Interface</remarks>
    Public Function LayOut_Bancomer_Net_Cash(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String, ByVal Producto As String) As Integer
        ' A failing path throws to the caller and later errors go to a message box, as in the
        ' Scotiabank layout. No header or trailer lines are written, so an empty table produces an
        ' empty file.
        Dim SW As New StreamWriter(archivo.Trim)
        Dim Registro As System.Data.DataRow
        Dim Texto As String = ""
        Dim Nombre, Sec_Nom As String
        Dim Secuencia As Integer = 1
        Dim Rfc As String
        Dim ClaveProducto As Integer
        Dim Numero_Cuenta As String
        Dim Total As Double
        Dim Secuencia_pago As String
        Dim Descripcion_pago As String
        Dim Linea_grabar_archivo As String
        Dim Banco_destino As String
        Dim Sucursal_destino As String

        Try


            For Each Registro In DatosDetalleNomina.Rows
                ' The sequence starts at 1 and rises by one per row, and is passed through the
                ' shared helper with width 9.
                Secuencia_pago = Secuencia
                Secuencia_pago = CLS_LAYOUTS.InsertaCerosEnNumero(Secuencia_pago, 9, 0)

                ' A null RFC becomes sixteen zeros, and any value is then space-padded and cut to
                ' 16 characters.
                Rfc = If(IsDBNull(Registro("rfc")) = False, Registro("rfc").trim, "0000000000000000")
                Rfc = Rfc + "                "
                Rfc = Mid(Rfc, 1, 16)

                ' IIf yields the string "99" for the NOMINA product and "97" otherwise. It is
                ' stored as an integer and becomes two digits again when concatenated.
                ClaveProducto = IIf(Producto = "NOMINA", "99", "97")

                Numero_Cuenta = If(IsDBNull(Registro("cuenta")) = False, Registro("cuenta").trim, "")
                ' Both branches pad the account with spaces and cut it to 20, so an empty account
                ' becomes 20 spaces.
                If Numero_Cuenta = "" Then
                    Numero_Cuenta = Numero_Cuenta + "                                        "
                    Numero_Cuenta = Mid(Numero_Cuenta, 1, 20)
                Else
                    Numero_Cuenta = Numero_Cuenta + "                                        "
                    Numero_Cuenta = Mid(Numero_Cuenta, 1, 20)
                End If

                ' A null total counts as zero, and the amount is converted to cents, so 850.5
                ' becomes 85050 before the helper applies width 15.
                Total = IIf(IsDBNull(Registro("total")) = False, Registro("total"), 0.0)
                Total = Total * 100
                Sec_Nom = CLS_LAYOUTS.InsertaCerosEnNumero(Total, 15, 0)
                Nombre = If(IsDBNull(Registro("CLAVE_TRABAJADOR")) = False, Registro("CLAVE_TRABAJADOR").trim, "")

                Descripcion_pago = If(IsDBNull(Registro("nombre_completo")) = False, Registro("nombre_completo").trim, "")
                ' QuitaEspeciales is applied to the name before it is padded or cut to 40
                ' characters.
                Descripcion_pago = QuitaEspeciales(Descripcion_pago.Trim())
                Descripcion_pago = Descripcion_pago + "                                        "
                Descripcion_pago = Mid(Descripcion_pago, 1, 40)

                Banco_destino = Banco.Trim
                Sucursal_destino = Sucursal.Trim
                Linea_grabar_archivo = Secuencia_pago & Rfc & ClaveProducto & Numero_Cuenta & Sec_Nom & Descripcion_pago & Banco_destino & Sucursal_destino
                ' If the helper returns exactly 9 and 15 characters, the fixed fields take
                ' 9+16+2+20+15+40 = 102 characters. That leaves 6 of the 108 for bank and branch,
                ' and anything beyond is cut off.
                Linea_grabar_archivo = Mid(Linea_grabar_archivo, 1, 108)
                SW.WriteLine(Linea_grabar_archivo)

                ' Advances the sequence only after the line is written, so numbering follows table
                ' row order.
                Secuencia = Secuencia + 1
            Next

            SW.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " + archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            MessageBox.Show("LayOut_Bancomer_Net_Cash : " + ex.Message)
        Finally
            SW.Close()
        End Try
    End Function

#End Region


End Class
End Namespace
