' Builds two fixed-width text files for bank upload from DataTable rows: an enrollment file of
' 430-character lines, with one "01" header and then one "02" line per row, and a payroll payment
' file of 232-character lines, with one "1" header carrying the row count and summed amount and
' then one "3" line per row. Each function builds its lines by joining fields that are padded with
' blanks and cut to a set width with Mid, and it uses the helpers InsertaCerosEnNumero,
' InsertaCerosEnCaracter, InsertaCaracterEnCadena and QuitaEspeciales for numeric and text fields.
' Each writes through a StreamWriter opened on the trimmed path. When the file is complete, it is
' closed, a confirmation box is shown and the file is opened with Process.Start.
Imports LORVAVEX.ESPIRIT.CLS_LAYOUTS
Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes the enrollment file: a header built from the parameters and the row count, then one
    ''' detail line per row of DatosAlta in table order.
    ''' </summary>
    Public Function LayOut_Altas_Bancomer_Net_Cash(ByVal DatosAlta As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Cliente As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal OfiGestora As String, ByVal DescLote As String, ByVal Producto As String, ByVal ProdVales As String, ByVal ProdNomina As String, ByVal SucursalKit As String) As Integer
        ' The writer is created before the Try, so a path that cannot be opened raises to the
        ' caller without the message box or the file deletion below.
        Dim Salidas As New System.IO.StreamWriter(archivo.Trim)
        Dim RowPagos As DataRow
        Dim counter As Integer
        Dim Rfc_company As String
        counter = 0
        Try
            ' This first pass only counts the rows for the header's four-digit count. It also
            ' leaves Rfc_company holding the value from the last row, or thirteen blanks when that
            ' row's rfc_compania is null.
            For Each RowPagos In DatosAlta.Rows
                Rfc_company = If(Not IsDBNull(RowPagos("rfc_compania")), RowPagos("rfc_compania").trim, "             ")
                counter += 1
            Next
            Dim cadena As String = ""

            cadena = "01" ''''   identifica el registro maestro

            ' Padding with fifty blanks and then cutting with Mid gives a fixed ten positions. For
            ' example, "123" becomes "123" followed by seven blanks, and anything longer than ten
            ' is cut off.
            cadena = cadena & Mid(Contrato.Trim & "                                                  ", 1, 10)

            ' The product code is ProdNomina only when Producto is exactly "NOMINA". Any other
            ' value, including a different case, selects ProdVales.
            cadena = cadena & IIf(Producto = "NOMINA", ProdNomina, ProdVales)
            Dim monto As String
            monto = InsertaCerosEnNumero(CInt(Consecutivo), 9, 0)
            cadena = cadena & monto.Trim


            ' A blank client is written as twelve zeros instead of twelve blanks.
            If Len(Cliente.Trim) = 0 Then Cliente = "000000000000"

            cadena = cadena & Mid(Cliente.Trim & "                                                  ", 1, 12)

            Rfc_company = Rfc_company & "                                                  "

            Rfc_company = Mid(Rfc_company, 1, 13)

            ' A single blank separates the twelve-position client from the thirteen-position RFC.
            cadena = cadena & " " & Rfc_company

            cadena = cadena & Mid(SucursalKit.Trim + "                                                  ", 1, 4)

            DescLote = DescLote & "                                                  "
            DescLote = Mid(DescLote, 1, 30)

            cadena = cadena & DescLote
            cadena = cadena & Format(FechaAplica, "yyyyMMdd")
            ' The counter from the first pass goes into a four-digit field. For example, 37 rows
            ' are written in the format InsertaCerosEnNumero gives for width 4.
            monto = InsertaCerosEnNumero(counter, 4, 0)
            cadena = cadena & monto.Trim
            cadena = cadena & "0000"
            cadena = cadena & "0000"


            ' Eight runs of fifty blanks give 400, and Mid then keeps 327. The fixed header fields
            ' take 101 positions plus the product code's length, so a two-character code makes the
            ' header exactly 101 + 2 + 327 = 430 before the cut below.
            Dim Blancos As String = "                                                  "
            Blancos += "                                                  "
            Blancos += "                                                  "
            Blancos += "                                                  "
            Blancos += "                                                  "
            Blancos += "                                                  "
            Blancos += "                                                  "
            Blancos += "                                                  "

            Blancos = Mid(Blancos, 1, 327)

            cadena += Blancos
            ' Every line of this file is cut to 430 characters. Any excess from a longer product
            ' code is dropped from the trailing blanks.
            cadena = Mid(cadena, 1, 430)
            Salidas.WriteLine(cadena)

            counter = 1

            Dim nombre As String
            Dim paterno As String
            Dim materno As String
            Dim curp As String
            Dim tarjeta As String
            Dim calle As String
            Dim numExt As String
            Dim numInt As String
            Dim CP As String
            Dim poblacion As String
            Dim estado As String
            Dim PaisI As String
            Dim TelFijo As String
            Dim TelOfic As String
            Dim ExtOfic As String
            Dim Contador As String
            Dim ActEmp As String
            Dim CodError As String
            Dim DesError As String
            Dim Lote As Double
            Dim numret As String
            Dim fecha_nacimmiento As Date
            Dim fecha_alta As Date
            Dim SexoBCO As String
            Dim Nacionalidad As String
            Dim Pais As String
            Dim Ocupacion As String
            Dim telefonos As String
            Dim Estado_civil As String
            Dim tipoCliente As String
            Dim Producton As String
            Dim SubProducto As String
            ' Second pass over the same rows, in the same order, producing one "02" detail line
            ' per row.
            For Each RowPagos In DatosAlta.Rows
                Contador = CStr(counter)
                Contador = InsertaCerosEnNumero(CDbl(Contador), 9, 0)


                nombre = If(Not IsDBNull(RowPagos("nombre")), RowPagos("nombre").trim, "")
                ' "Ñ" and "#" become "N" in the name fields before padding to twenty. This
                ' replacement is case-sensitive, so a lowercase "ñ" is kept.
                nombre = nombre.Replace("Ñ", "N")
                nombre = nombre.Replace("#", "N")
                nombre += "                                                  "
                nombre = Mid(nombre, 1, 20)


                paterno = If(Not IsDBNull(RowPagos("paterno")), RowPagos("paterno").trim, "")
                paterno = paterno.Replace("Ñ", "N")
                paterno = paterno.Replace("#", "N")
                paterno += "                                                  "
                paterno = Mid(paterno, 1, 20)


                materno = If(Not IsDBNull(RowPagos("materno")), RowPagos("materno").trim, "")
                materno = materno.Replace("Ñ", "N")
                materno = materno.Replace("#", "N")
                materno += "                                                  "
                materno = Mid(materno, 1, 20)

                curp = If(Not IsDBNull(RowPagos("curp")), RowPagos("curp").trim, "")
                curp += "                                                  "
                curp = Mid(curp, 1, 18)

                calle = If(Not IsDBNull(RowPagos("calle")), RowPagos("calle").trim, "")
                calle += "                                                  "
                calle = Mid(calle, 1, 50)

                numExt = If(Not IsDBNull(RowPagos("numero_exterior")), RowPagos("numero_exterior").trim, "")
                numExt += "                                                  "
                numExt = Mid(numExt, 1, 8)

                numInt = If(Not IsDBNull(RowPagos("numero_interior")), RowPagos("numero_interior").trim, "")
                numInt += "                                                  "
                numInt = Mid(numInt, 1, 8)

                ' Despite the variable name, this holds the colonia text at thirty positions. The
                ' columns below are likewise read from names that differ from their variables.
                CP = If(Not IsDBNull(RowPagos("colonia")), RowPagos("colonia").trim, "")
                CP += "                                                  "
                CP = Mid(CP, 1, 30)

                ' poblacion holds cod_postal at width 5. A null is written as five blanks.
                poblacion = If(IsDBNull(RowPagos("cod_postal")), "     ", InsertaCerosEnNumero(CInt(RowPagos("cod_postal")), 5, 0))

                PaisI = If(Not IsDBNull(RowPagos("poblacion")), RowPagos("poblacion").trim, "")
                PaisI += "                                                  "
                PaisI = Mid(PaisI, 1, 30)

                estado = If(Not IsDBNull(RowPagos("estado")), RowPagos("estado").trim, "")
                estado += "                                                  "
                estado = Mid(estado, 1, 25)


                TelFijo = If(Not IsDBNull(RowPagos("tel_particular")), RowPagos("tel_particular").trim, "")
                TelFijo += "                                                  "
                TelFijo = Mid(TelFijo, 1, 10)

                TelOfic = If(Not IsDBNull(RowPagos("tel_oficina")), RowPagos("tel_oficina").trim, "")
                TelOfic += "                                                  "
                TelOfic = Mid(TelOfic, 1, 10)

                ExtOfic = If(Not IsDBNull(RowPagos("ext_oficina")), RowPagos("ext_oficina").trim, "")
                ExtOfic += "                                                  "
                ExtOfic = Mid(ExtOfic, 1, 4)


                ActEmp = If(Not IsDBNull(RowPagos("actividad_empresa")), RowPagos("actividad_empresa").trim, "")
                ActEmp += "                                                  "
                ActEmp = Mid(ActEmp, 1, 11)

                CodError = If(Not IsDBNull(RowPagos("codigo_error")), RowPagos("codigo_error").trim, "")
                CodError += "                                                  "
                CodError = Mid(CodError, 1, 7)

                DesError = If(Not IsDBNull(RowPagos("descripcion_error")), RowPagos("descripcion_error").trim, "")
                DesError += "                                                  "
                DesError = Mid(DesError, 1, 40)
                ' The amount is multiplied by 100 before being passed to InsertaCerosEnNumero at
                ' width 15, so 1234.56 becomes 123456. A null monto_disperciones is not guarded
                ' here and raises into the Catch.
                Lote = RowPagos("monto_disperciones")
                Lote *= 100
                monto = InsertaCerosEnNumero(Lote, 15, 0)
                ' numero_tdd is not checked for null, unlike the other text columns. It is filled
                ' with "0" to twenty positions.
                numret = InsertaCerosEnCaracter(RowPagos("numero_tdd").trim, 20, 0, "0")
                fecha_nacimmiento = Format(RowPagos("fecha_nacimiento"), "yyyy-MM-dd")


                ' These values are appended at their trimmed length with no padding or cut. The
                ' positions of every field written after them therefore shift with their content.
                Estado_civil = If(Not IsDBNull(RowPagos("estado_civil")), RowPagos("estado_civil").trim, "")
                SexoBCO = If(Not IsDBNull(RowPagos("sexo")), RowPagos("sexo").trim, "")
                Nacionalidad = If(Not IsDBNull(RowPagos("nacionalidad")), RowPagos("nacionalidad").trim, "")
                Pais = If(Not IsDBNull(RowPagos("pais")), RowPagos("pais").trim, "")
                Ocupacion = If(Not IsDBNull(RowPagos("ocupacion")), RowPagos("ocupacion").trim, "")
                fecha_alta = Format(RowPagos("fecha_alta"), "yyyy-MM-dd")
                tipoCliente = If(Not IsDBNull(RowPagos("tipo_cliente")), RowPagos("tipo_cliente").trim, "")
                telefonos = If(Not IsDBNull(RowPagos("numero_disperciones")), RowPagos("numero_disperciones").trim, "")
                ' Appending ten zeros and keeping ten gives a fixed width. For example, "12345"
                ' becomes "1234500000", and a null account becomes ten zeros.
                tarjeta = If(Not IsDBNull(RowPagos("numero_cuenta")), RowPagos("numero_cuenta").trim, "0000000000")
                tarjeta = tarjeta.Trim & "0000000000"
                tarjeta = Mid(tarjeta, 1, 10)

                Producton = If(Not IsDBNull(RowPagos("producto")), RowPagos("producto").trim, "")
                SubProducto = If(Not IsDBNull(RowPagos("subproducto")), RowPagos("subproducto").trim, "")


                cadena = "02"
                cadena += nombre
                cadena += paterno
                cadena += materno
                ' The birth and hire dates are written as yyyy-MM-dd, independent of the machine's
                ' regional settings.
                cadena += Format(fecha_nacimmiento, "yyyy-MM-dd")
                cadena += Estado_civil.Trim
                cadena += curp
                cadena += SexoBCO.Trim
                cadena += Nacionalidad
                cadena += Pais
                cadena += Ocupacion
                cadena += Format(fecha_alta, "yyyy-MM-dd")
                cadena += calle
                cadena += numExt
                cadena += numInt
                cadena += CP
                cadena += poblacion
                cadena += PaisI
                cadena += estado
                cadena += TelFijo
                cadena += TelOfic
                cadena += ExtOfic
                cadena += tipoCliente
                cadena += numret
                ' OfiGestora is written twice, here after numret and again after the subproduct,
                ' each time as four positions.
                cadena += Mid(OfiGestora.Trim + "                                                  ", 1, 4)
                cadena += monto.Trim
                cadena += telefonos
                cadena += ActEmp
                cadena += tarjeta.Trim
                cadena += CodError
                cadena += DesError
                ' Only the first two characters of producto and the first three of subproducto are
                ' kept, padded with blanks when shorter.
                cadena += Mid(Producton + "                                                  ", 1, 2)
                cadena += Mid(SubProducto + "                                                  ", 1, 3)
                cadena += Mid(OfiGestora.Trim + "                                                  ", 1, 4)

                ' Blancos still holds 327 blanks from the header. Adding fifty and keeping twenty
                ' leaves twenty blanks of trailing filler on every detail line.
                Blancos += "                                                  "
                Blancos = Mid(Blancos, 1, 20)
                cadena += Blancos

                ' Detail lines are cut to 430 characters like the header. Text beyond that, from
                ' the unpadded fields above, is dropped at the end of the line.
                cadena = Mid(cadena, 1, 430)
                Salidas.WriteLine(cadena)
            Next
            Salidas.Close()
            ' This point is reached only after all rows are written and the writer has been
            ' closed.
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            ' When any step fails, the partly written file is closed and deleted, so no incomplete
            ' layout is left at the path. The message then names this function.
            If Salidas.BaseStream IsNot Nothing Then
                Salidas.Close()
                System.IO.File.Delete(archivo.Trim)
            End If
            MessageBox.Show("LayOut_Altas_Bancomer_Net_Cash : " & ex.Message)
        Finally
            Salidas.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes the 232-position payroll file: a header with the row count, the summed totals, the
    ''' contract and two dates, then one payment line per row of DatosDetalleNomina.
    ''' </summary>
    Public Function LayOut_Bancomer_Net_Cash_232POS(ByVal DatosDetalleNomina As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Emisora As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal CtaCargo As String, ByVal FormaPago As String, ByVal Producto As String) As Integer
        Dim Salidas As New System.IO.StreamWriter(archivo.Trim)
        Dim RowPagos As DataRow
        Dim counter As Integer
        Dim importe As Double
        Dim cadena As String = ""
        Dim Nombre As String
        Dim NumCuenta As String
        Dim blancos As String = "                                                  "
        Dim SubConsecutivo As String
        Dim monto As String

        Try
            ' aseguramos que no se sume el registro maestro
            counter = 0
            ' The first pass adds up "total" and counts rows. A null total counts as zero but
            ' still increases the row count.
            If DatosDetalleNomina.Rows IsNot Nothing Then
                For Each RowPagos In DatosDetalleNomina.Rows
                    importe += IIf(Not IsDBNull(RowPagos("total")), RowPagos("total"), 0.0)
                    counter += 1
                Next
            End If
            ' Cents are obtained by multiplying the summed total by 100. For example, totals of
            ' 100.50 and 200.25 sum to 300.75 and are written from 30075, filled with "0" to
            ' fifteen positions.
            importe *= 100
            cadena = "1"
            cadena += InsertaCaracterEnCadena(counter.ToString.Trim, 7, 0, "0")
            cadena += InsertaCaracterEnCadena(importe.ToString.Trim, 15, 0, "0")
            cadena += "0000000"
            cadena += "000000000000000"
            cadena += "000000000000"
            ' Contrato is appended at its trimmed length without padding. The fixed codes and
            ' dates after it therefore move if its length changes.
            cadena += Contrato.Trim
            cadena += "R23"
            cadena += "101"
            cadena += "1"
            ' The header carries two dates in yyyyMMdd form: first the day the file is generated,
            ' then the application date passed in.
            cadena += Format(Now.Date, "yyyyMMdd")
            cadena += Format(FechaAplica, "yyyyMMdd")
            cadena += "                                                                                                                                              "
            ' The long run of blanks is filler, and the header is cut to 232 characters.
            cadena = Mid(cadena, 1, 232)
            Salidas.WriteLine(cadena)

            For Each RowPagos In DatosDetalleNomina.Rows
                cadena = "3"
                cadena += "0000000"
                ' The curp column is written into the eighteen-position field after the "0000000"
                ' block, padded with blanks or cut.
                NumCuenta = If(Not IsDBNull(RowPagos("curp")), RowPagos("curp").trim, "")
                NumCuenta += blancos
                NumCuenta = Mid(NumCuenta, 1, 18)
                cadena += NumCuenta
                cadena += "01"
                cadena += "012"
                cadena += "000"
                SubConsecutivo = If(Not IsDBNull(RowPagos("cuenta")), RowPagos("cuenta").trim, "")
                ' The account is passed to InsertaCaracterEnCadena with a width of sixteen and "0"
                ' as fill.
                cadena += InsertaCaracterEnCadena(SubConsecutivo.Trim, 16, 0, "0")
                ' Each row's amount is converted the same way as the header sum: null becomes
                ' zero, then it is multiplied by 100 and filled with "0" to fifteen positions.
                importe = IIf(Not IsDBNull(RowPagos("total")), RowPagos("total"), 0.0)
                importe *= 100
                cadena += InsertaCaracterEnCadena(importe.ToString.Trim, 15, 0, "0")
                cadena += "0000000"
                cadena += "                                                                                "
                Nombre = If(Not IsDBNull(RowPagos("nombre_completo")), RowPagos("nombre_completo").trim, "")
                ' QuitaEspeciales is applied to the name before it is padded and cut to forty
                ' positions.
                Nombre = QuitaEspeciales(Nombre.Trim)
                Nombre += "                                        "
                Nombre = Mid(Nombre, 1, 40)
                cadena += Nombre
                monto = If(Not IsDBNull(RowPagos("CLAVE_TRABAJADOR")), RowPagos("CLAVE_TRABAJADOR").trim, "")
                ' The reference joins the worker key, two blanks, "NOMINA DEL " and FechaAplica as
                ' ddMMyy, then is cut to forty. A worker key longer than about twenty characters
                ' pushes part of the date text out of the field.
                monto = monto & "  NOMINA DEL " & Format(FechaAplica, "ddMMyy") & "                                                                                "
                monto = Mid(monto, 1, 40)
                cadena += monto
                ' Each payment line is cut to 232 characters, matching the header width.
                cadena = Mid(cadena, 1, 232)
                Salidas.WriteLine(cadena)
            Next
            Salidas.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(archivo)
        Catch ex As Exception
            ' Unlike the enrollment function, a failure here only shows the message. The partly
            ' written file is left at the path.
            MessageBox.Show("LayOut_Bancomer_Net_Cash_232POS : " & ex.Message)
        Finally
            ' Close runs again here after the success or failure path.
            Salidas.Close()
        End Try
    End Function

End Class
End Namespace
