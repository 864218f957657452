' Runs SQL Server stored procedures over gCONFIG.SystemConnectionString and turns employee rows
' into a fixed-width text file with one header line and one detail line per row. SelEmpleados and
' GetDatosAltasGeneral fill and return a DataTable for a company, branch, bank and date range; the
' second also passes product codes. LayOut_Altas_Banorte2 takes such a table, pads or cuts each
' field to its column width, cuts each line to 371 characters, writes it, then opens the file
' through the shell. Form controls txtCliente, txtConsecutivo, txtSucursal and cmbCategorias feed
' some columns, so they must be filled before the file is built. Each method reports its errors in
' a message box instead of throwing them.
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices


Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the preparation procedure for one operation and worker key; the filled table stays
    ''' local, so nothing comes back to the caller.
    ''' </summary>
    Private Sub CargaTrab(ByVal Operacion As String, ByVal Clave As String)
        Dim SQLConnection1 As SqlClient.SqlConnection
        Dim SQLCommand1 As SqlClient.SqlCommand
        Dim SQLAdapter As SqlClient.SqlDataAdapter

        Dim DT As New DataTable
        Dim rc As Integer
        Try
            SQLConnection1 = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SQLConnection1.Open()
            SQLCommand1 = New SqlClient.SqlCommand
            SQLCommand1.Connection = SQLConnection1
            ' CommandTimeout is in seconds, so this waits far longer than the 30-second default.
            SQLCommand1.CommandTimeout = 30000
            SQLCommand1.CommandType = CommandType.StoredProcedure
            SQLCommand1.CommandText = "sp_CLS_LAYOUT_PreparaTrabAfiliacion_"
            SQLCommand1.Parameters.Add("@OPERACION", Operacion.Trim)
            SQLCommand1.Parameters.Add("@CVETRAB", Clave.Trim)
            SQLAdapter = New SqlClient.SqlDataAdapter(SQLCommand1)
            rc = SQLAdapter.Fill(DT)
        Catch ex As Exception
            MessageBox.Show("CargaTrab : " & ex.Message)
        Finally
            ' The Nothing checks cover a failure in the connection constructor, where no object
            ' was ever assigned.
            If Not SQLConnection1 Is Nothing Then SQLConnection1.Close()
            If Not SQLCommand1 Is Nothing Then SQLCommand1.Dispose()
            If Not SQLConnection1 Is Nothing Then SQLConnection1.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the employee rows for the filters, or Nothing when any step fails, so callers must
    ''' check for Nothing before reading rows.
    ''' </summary>
    Private Function SelEmpleados(ByVal FiltroCompania As String, ByVal FiltroSucursal As String, ByVal Banco As String, ByVal FechaI As Date, ByVal FechaF As Date) As DataTable
        '---------------------------------------------------------
        Dim SQLConnection1 As SqlClient.SqlConnection
        Dim SQLCommand1 As SqlClient.SqlCommand
        Dim SQLAdapter1 As SqlClient.SqlDataAdapter
        Dim DT As New DataTable
        Dim rc As Int32


        Try
            'crear conexion
            SQLConnection1 = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            'abrir conexion
            SQLConnection1.Open()
            'crear nuevo comando
            SQLCommand1 = New SqlClient.SqlCommand
            'asignar conexion a el comando
            SQLCommand1.Connection = SQLConnection1
            SQLCommand1.CommandTimeout = 30000
            'asignar tipo de comando, en este caso un procedimiento almacenado
            SQLCommand1.CommandType = CommandType.StoredProcedure
            'asignar el  nombre del procedimiento almacenado
            SQLCommand1.CommandText = "sp_CLS_LAYOUT_GetEmpleadosBI_"
            'agregar parametros

            SQLCommand1.Parameters.Add("@CLAVE_EMPRESA", FiltroCompania.Trim)
            SQLCommand1.Parameters.Add("@FiltroSucursal", FiltroSucursal.Trim)
            SQLCommand1.Parameters.Add("@BANCO", Banco.Trim)
            SQLCommand1.Parameters.Add("@FECHAI", FechaI)
            SQLCommand1.Parameters.Add("@FECHAF", FechaF)

            'crear nuevo adaptador para ejecutar el comando
            SQLAdapter1 = New SqlClient.SqlDataAdapter(SQLCommand1)
            rc = SQLAdapter1.Fill(DT)

            SelEmpleados = DT
        Catch ex As Exception
            MessageBox.Show("SelEmpleados : " & ex.Message)
            ' Leaving here skips the assignment above, which is what makes the result Nothing on
            ' failure.
            Exit Function
        Finally
            ' Dispose also closes the open connection, so no separate Close is needed.
            If Not SQLConnection1 Is Nothing Then SQLConnection1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as SelEmpleados with three more product parameters; on any error the message
    ''' box shows and the result is Nothing.
    ''' </summary>
    Private Function GetDatosAltasGeneral(ByVal FiltroCompania As String, ByVal FiltroSucursal As String, ByVal Banco As String, ByVal FechaI As Date, ByVal FechaF As Date, ByVal Producto As String, ByVal ProdVales As String, ByVal ProdNomina As String) As DataTable
        '---------------------------------------------------------
        Dim SQLConnection1 As SqlClient.SqlConnection
        Dim SQLCommand1 As SqlClient.SqlCommand
        Dim SQLAdapter1 As SqlClient.SqlDataAdapter
        Dim DT As New DataTable
        Dim rc As Int32


        Try
            'crear conexion
            SQLConnection1 = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            'abrir conexion
            SQLConnection1.Open()
            'crear nuevo comando
            SQLCommand1 = New SqlClient.SqlCommand
            'asignar conexion a el comando
            SQLCommand1.Connection = SQLConnection1
            SQLCommand1.CommandTimeout = 30000
            'asignar tipo de comando, en este caso un procedimiento almacenado
            SQLCommand1.CommandType = CommandType.StoredProcedure
            'asignar el  nombre del procedimiento almacenado
            SQLCommand1.CommandText = "sp_CLS_LAYOUT_GetDatosBancosAltas_"
            'agregar parametros

            SQLCommand1.Parameters.Add("@CLAVE_EMPRESA", FiltroCompania.Trim)
            SQLCommand1.Parameters.Add("@FiltroSucursal", FiltroSucursal.Trim)
            SQLCommand1.Parameters.Add("@BANCO", Banco.Trim)
            SQLCommand1.Parameters.Add("@FECHAI", FechaI)
            SQLCommand1.Parameters.Add("@FECHAF", FechaF)
            SQLCommand1.Parameters.Add("@PRODUCTO", Producto.Trim)
            SQLCommand1.Parameters.Add("@PRODVALES", ProdVales.Trim)
            SQLCommand1.Parameters.Add("@PRODNOMINA", ProdNomina.Trim)

            'crear nuevo adaptador para ejecutar el comando
            SQLAdapter1 = New SqlClient.SqlDataAdapter(SQLCommand1)
            rc = SQLAdapter1.Fill(DT)

            GetDatosAltasGeneral = DT
        Catch ex As Exception
            MessageBox.Show("GetDatosAltasGeneral : " & ex.Message)
            Exit Function
        Finally
            If Not SQLConnection1 Is Nothing Then SQLConnection1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' The header count, the detail rows and the company name all come from DatosAlta; the file at
    ''' archivo is overwritten.
    ''' </summary>
    Public Function LayOut_Altas_Banorte2(ByVal DatosAlta As DataTable, ByVal archivo As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Contrato As String, ByVal Cliente As String, ByVal Consecutivo As String, ByVal FechaAplica As Date, ByVal OfiGestora As String, ByVal DescLote As String, ByVal Producto As String, ByVal ProdVales As String, ByVal ProdNomina As String, ByVal SucursalKit As String) As Integer
        Dim ArchivoSalida As StreamWriter
        ' The writer is created outside the Try, so a bad path or locked file raises to the caller
        ' instead of reaching the message box.
        ArchivoSalida = New StreamWriter(archivo.Trim)
        Dim dr As DataRow

        Dim NumEmp As Integer
        Dim sucursal13 As String
        Dim TarjetaNueva As String
        Dim DESCRIP As String

        Dim Linea As String
        Dim Nombre As String
        Dim paterno As String
        Dim materno As String
        Dim FechaNac As String
        Dim calle As String
        Dim numeroi As String
        Dim numeroe As String
        Dim colonia As String
        Dim muni As String
        Dim edo As String
        Dim codpos As String
        Dim tel As String
        Dim rfc As String
        Dim curp As String
        Dim sexo As String
        Dim ESTADO_CIVIL As String
        Dim depto As String
        Dim puesto As String
        Dim empleado As String
        Dim cuenta As String
        Dim tarjeta As String
        Dim sueldo As Double
        Dim plaza As String
        Dim ZEROS As String
        Dim XB As String
        Dim XZEROS As String
        Dim CAMPO As String
        Dim NC As String
        Dim SC As String
        Dim NSC As String
        Dim FechaAplica2 As String

        DESCRIP = ""
        NumEmp = 0
        ' XB holds 50 spaces and XZEROS 50 zeros; Mid over a value joined to XB pads it on the
        ' right, for example "ABC" cut to 5 gives "ABC" and two spaces.
        XB = "                                                  "
        XZEROS = "00000000000000000000000000000000000000000000000000"
        Try
            Linea = ""
            ' First pass only counts the rows for the header record count.
            For Each dr In DatosAlta.Rows
                NumEmp = NumEmp + 1
            Next
            '-------------------HEADER-------------------------------------------------- 
            '                   11111111112222222222333333333344444444445555555555
            '         12345678901234567890123456789012345678901234567890123456789
            Linea = "H"  ' 1
            Linea = Linea & "NE" ' 3
            Linea = Linea & "11111111" ' 11 
            Linea = Linea & Mid(txtCliente.Text.Trim & XB, 1, 5) ' 16
            ' After the counting loop dr still holds the last row, so the company name is taken
            ' from it; on an empty table dr is Nothing and this line throws into the Catch.
            NSC = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("nombre_compania")), dr("nombre_compania").trim, "")
            Linea = Linea & Mid(NSC.Trim & XB, 1, 40) ' 56
            Linea = Linea & Mid(txtConsecutivo.Text.Trim & XB, 1, 2) ' 58

            ' The 6 passed here matches the position 64 noted beside the append, closing the fixed
            ' header fields.
            NC = CLS_LAYOUTS.InsertaCerosEnNumero(NumEmp, 6, 0)
            Linea = Linea & NC.Trim ' 64
            ' Header fields end at 64, and six blocks of 50 spaces plus 7 more add 307, giving
            ' exactly 371.
            Linea = Linea & XB
            Linea = Linea & XB
            Linea = Linea & XB
            Linea = Linea & XB
            Linea = Linea & XB
            Linea = Linea & XB
            Linea = Linea & Mid(XB, 1, 7)
            'RELLENO
            Linea = Mid(Linea, 1, 371)
            ArchivoSalida.WriteLine(Linea)

            '------------------FIN HEADER-----------------------------------------------

            NumEmp = 1
            For Each dr In DatosAlta.Rows
                CAMPO = NumEmp
                NC = CLS_LAYOUTS.InsertaCerosEnNumero(CAMPO, 9, 0)
                '-------------------------------------------------------------------------
                '                   11111111112222222222333333333344444444445555555555
                '         12345678901234567890123456789012345678901234567890123456789
                Nombre = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("nombre")), dr("nombre").trim, "")
                ' Only uppercase Ñ and the # sign are swapped for N before the field is padded to
                ' 20.
                Nombre = Nombre.Replace("Ñ", "N")
                Nombre = Nombre.Replace("#", "N")
                Nombre = Nombre & XB

                Nombre = Mid(Nombre, 1, 20)

                paterno = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("paterno")), dr("paterno").trim, "")
                paterno = paterno.Replace("Ñ", "N")
                paterno = paterno.Replace("#", "N")
                paterno = paterno & XB

                paterno = Mid(paterno, 1, 20)

                materno = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("materno")), dr("materno").trim, "")
                materno = materno.Replace("Ñ", "N")
                materno = materno.Replace("#", "N")
                materno = materno & XB
                materno = Mid(materno, 1, 20)

                calle = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("calle")), dr("calle").trim, "")
                calle = calle & XB
                calle = Mid(calle, 1, 24)

                numeroe = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("numero_exterior")), dr("numero_exterior").trim, "")
                numeroe = numeroe & XB
                numeroe = Mid(numeroe, 1, 7)

                colonia = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("colonia")), dr("colonia").trim, "")
                colonia = colonia & XB   'UNA POSICION MENOS PARA QUE ALCANCE
                colonia = Mid(colonia, 1, 40)

                ' The postal code goes through the helper with width 5, matching the numeric
                ' column it fills.
                codpos = CLS_LAYOUTS.InsertaCerosEnNumero(dr("cod_postal"), 5, 0)

                ' The phone gets a "D0" prefix and is cut to 12, so at most 10 phone characters
                ' survive, for example 5512345678 becomes D05512345678.
                tel = "D0"
                tel = tel & Microsoft.VisualBasic.IIf(Not IsDBNull(dr("tel_particular")), dr("tel_particular").trim, "")
                tel = tel & XB
                tel = Mid(tel, 1, 12)

                rfc = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("rfc")), dr("rfc").trim, "")
                rfc = rfc & XB
                rfc = Mid(rfc, 1, 13)

                curp = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("curp")), dr("curp").trim, "")

                curp = Mid(curp & XB, 1, 18)

                TarjetaNueva = CLS_LAYOUTS.InsertaCerosEnCaracter(dr("numero_tarjeta").trim, 16, 0, "0")

                Linea = "D"
                empleado = dr("CLAVE_TRABAJADOR").Trim
                ' Left-pads the key with zeros to 10, for example "123" gives "0000000123"; a key
                ' longer than 10 makes the length negative, Mid throws, and the file stops at the
                ' Catch.
                empleado = Mid(XZEROS, 1, 10 - Len(empleado)) & empleado

                Linea = Linea & Mid(empleado.Trim & XB, 1, 10)
                Linea = Linea & Nombre
                Linea = Linea & paterno
                Linea = Linea & materno

                depto = dr("CLAVE_DEPTO").Trim
                ' Same zero padding as the employee key, to width 5.
                depto = Mid(XZEROS, 1, 5 - Len(depto)) & depto

                Linea = Linea & Mid(depto.Trim & XB, 1, 5)
                Linea = Linea & "14"

                ' Joins the trimmed first name and paternal surname in one 19-character field, for
                ' example "JUAN PEREZ" plus nine spaces.
                Linea = Linea & Mid(Nombre.Trim & " " & paterno.Trim & XB, 1, 19)
                Linea = Linea & "CA"
                Linea = Linea & calle
                Linea = Linea & numeroe
                Linea = Linea & "01"
                Linea = Linea & "  "
                Linea = Linea & "  "
                Linea = Linea & "    "

                Linea = Linea & colonia
                ' These codes are appended as stored with no padding, so their length shifts every
                ' later column of the line.
                Linea = Linea & dr("cvemun").Trim
                Linea = Linea & dr("cveedo").Trim
                Linea = Linea & codpos
                Linea = Linea & tel


                Linea = Linea & dr("sexo").Trim
                ' Dates are written as eight digits, for example 7 March 1985 gives 19850307.
                Linea = Linea & Format(dr("fecha_nacimiento"), "yyyyMMdd")

                Linea = Linea & "001"

                Linea = Linea & dr("estado_civil").Trim
                ' Marital status takes two characters: the stored code followed by M when it is C,
                ' otherwise a space.
                If dr("estado_civil").Trim = "C" Then
                    Linea = Linea & "M"
                Else
                    Linea = Linea & " "

                End If
                Linea = Linea & "009"
                Linea = Linea & "000"

                ' Only the first character of categoria_factor decides the code, so any value
                ' starting with C gives "10" and every other value gives "03".
                If Mid(dr("categoria_factor").Trim, 1, 1) = "C" Then
                    Linea = Linea & "10"  '2
                Else
                    Linea = Linea & "03"
                End If
                Linea = Linea & rfc '13
                Linea = Linea & curp '18
                Linea = Linea & "01" ' 2 numero 01
                Linea = Linea & "3" '1 numero 
                TarjetaNueva = CLS_LAYOUTS.InsertaCerosEnCaracter(dr("numero_tarjeta").trim, 16, 0, "0")
                Linea = Linea & TarjetaNueva '16 numero 
                Linea = Linea & "0705" '4 numero 
                Linea = Linea & "072" '3 numero
                Linea = Linea & "01" '2 numero
                ' Account number goes through the same helper as the card, with width 18.
                cuenta = CLS_LAYOUTS.InsertaCerosEnCaracter(dr("numero_cuenta").trim, 18, 0, "0")
                Linea = Linea & cuenta '18 numero
                ' The branch comes from the form text box, not from the Sucursal argument, padded
                ' or cut to 4 characters.
                Linea = Linea & Mid(txtSucursal.Text.Trim & "    ", 1, 4) '4
                Linea = Linea & "S"
                sueldo = Microsoft.VisualBasic.IIf(Not IsDBNull(dr("sueldo_diario")), dr("sueldo_diario"), 0)
                ' Daily wage times 100 times 30 gives a monthly amount in cents, for example
                ' 250.50 gives 751500; a null wage gives 0.
                sueldo = (sueldo * 100) * 30
                plaza = CLS_LAYOUTS.InsertaCerosEnCaracter(sueldo, 15, 0, "0")

                Linea = Linea & plaza '15 
                Linea = Linea & "0000000000000000" ' 16
                Linea = Linea & dr("cveedo").Trim
                Linea = Linea & "        "
                ' The same monthly amount is written a second time in this later column.
                Linea = Linea & plaza '15 
                Linea = Linea & Format(dr("fecha_alta"), "yyyyMMdd")
                ' Only the first character of the selected category is written.
                Linea = Linea & Mid(cmbCategorias.Text.Trim, 1, 1)
                'RELLENO
                Linea = Mid(Linea, 1, 371)  'NO SALE 7 ESPACIOS POR TER. ACT. 16
                ArchivoSalida.WriteLine(Linea)
            Next
            ' Closing here flushes the writer before the file is shown and opened.
            ArchivoSalida.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Hands the path to the shell, which opens it with the program tied to its extension.
            Process.Start(archivo)
        Catch ex As Exception
            ' Closing on error releases the file; lines written before the failure stay in it.
            ArchivoSalida.Close()
            MessageBox.Show("LayOut_Altas_Banorte : " & ex.Message)
        End Try
    End Function


End Class
End Namespace
