' Writes a fixed-width Banorte payment dispersion file from payroll rows returned by a stored
' procedure, using filters and an application date set on the object beforehand.
' CreateFilePagoBanorte passes ClaveNomina and the three filter properties to
' GetDatosToTransferBancosBanorte, then sums the total column for the header. It writes one header
' line followed by one detail line per row. The shared padding helpers build every field: each
' fills a value on the left or right up to a given width and never shortens it. FechaAplicacion
' has to be set before the file is created, because its date is printed in both record types.
Imports System.IO
Imports System.Data.SqlClient


Public Class CLS_LAYOUTxp

#Region " VARIABLES PRIVADAS "

    Private dtDATOS As DataTable
    ''' <summary>
    ''' CreateFilePagoBanorte writes to its archivo argument, so this default is only what FileName
    ''' returns.
    ''' </summary>
    Private _fileName As String = "C:\NI2861001.PAG"
    Private _CLAVE_NOMINA As String = ""

    Private _filtroCompania As String = ""
    Private _filtroSucursal As String = ""
    Private _filtroNomina As String = ""
    ''' <summary>
    ''' Holds Date's default value until FechaAplicacion is set.
    ''' </summary>
    Private _fecha_aplicacion As Date

#End Region

#Region " VARIABLES PUBLICAS "

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal Value As String)
            _fileName = Value
        End Set
    End Property
    Public Property FiltroCompania() As String
        Get
            Return _filtroCompania
        End Get
        Set(ByVal Value As String)
            _filtroCompania = Value
        End Set
    End Property
    Public Property FiltroSucursal() As String
        Get
            Return _filtroSucursal
        End Get
        Set(ByVal Value As String)
            _filtroSucursal = Value
        End Set
    End Property
    Public Property FiltroNomina() As String
        Get
            Return _filtroNomina
        End Get
        Set(ByVal Value As String)
            _filtroNomina = Value
        End Set
    End Property

    Public Property Datos() As DataTable
        Get
            Return dtDATOS
        End Get
        Set(ByVal Value As DataTable)
            dtDATOS = Value
        End Set
    End Property

    Public Property ClaveNomina() As String
        Get
            Return _CLAVE_NOMINA
        End Get
        Set(ByVal Value As String)
            _CLAVE_NOMINA = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter parses with CDate and the getter formats with CStr, both under the current
    ''' culture; an unparseable value throws in the setter.
    ''' </summary>
    Public Property FechaAplicacion() As String
        Get
            Return CStr(_fecha_aplicacion)
        End Get
        Set(ByVal Value As String)
            _fecha_aplicacion = CDate(Value)
        End Set
    End Property


#End Region

#Region " FUNCIONES PUBLICAS "

    '24/11/2005
    Public Function CreateFilePagoBanorte(ByVal archivo As String, ByVal Banco As String, ByVal Emisora As String, ByVal Consecutivo As String) As Integer
        ' The writer is created, overwriting any existing file, before the Try, so a bad path
        ' throws to the caller instead of reaching the message box.
        Dim Escritor As System.IO.StreamWriter = New StreamWriter(archivo)
        Dim Registro As String
        Dim TablaCHQ As DataTable
        Dim Row_CHQ As DataRow
        Dim Renglon As String

        Dim Total_Chq As Double

        Try
            '************************
            '*** DATOS DE CHEQUES ***
            TablaCHQ = GetDatosToTransferBancosBanorte(_CLAVE_NOMINA, _filtroCompania, _filtroSucursal, _filtroNomina)

            '*** Monto Total de la dispersion
            '******************

            For Each Row_CHQ In TablaCHQ.Rows
                ' Each row's total is converted implicitly to Double and summed for the header
                ' amount.
                Total_Chq += Row_CHQ.Item("total")
            Next

            'HEADER
            Registro = ""
            ' Header layout: H, NE, Emisora, the date as yyyyMMdd, a 2-digit consecutive, a
            ' 6-digit row count, the 15-digit amount in cents, zero-filled empty fields and 74
            ' spaces.
            Registro = Registro & "H"
            Registro = Registro & "NE"
            Registro = Registro & Emisora
            Registro = Registro & Format(_fecha_aplicacion, "yyyyMMdd")
            Registro = Registro & InsertaCaracterEnCadena(Consecutivo, 2, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena(TablaCHQ.Rows.Count.ToString, 6, 0, "0")
            ' Amounts are written in cents without a decimal point: a total of 1234.5 gives
            ' 123450, padded to 000000000123450.
            Registro = Registro & InsertaCaracterEnNumero(Total_Chq * 100, 15, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 6, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 15, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 6, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 15, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 6, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 5, 0, "0")
            Registro = Registro & InsertaCaracterEnCadena("", 74, 0, " ")

            ' The pieces add up to 161 plus the length of Emisora, so a 4-character Emisora gives
            ' exactly 165; a longer one pushes fields past this cut and loses trailing spaces.
            Registro = Mid(Registro, 1, 165)
            Escritor.WriteLine(Registro)

            'DETALLES DE CHEQUES
            For Each Row_CHQ In TablaCHQ.Rows
                ' Detail layout: D, date, 10-character worker key, two 40-space blanks, 15-digit
                ' amount in cents, 3-character bank, 01, 18-digit account and fillers, totalling
                ' 1+8+10+40+40+15+3+2+18+1+1+8+18 = 165 characters when no value overflows its
                ' slot. Unlike the header, detail lines are not truncated.
                Renglon = ""
                Renglon = Renglon & "D"
                Renglon = Renglon & Format(_fecha_aplicacion, "yyyyMMdd")
                Renglon = Renglon & InsertaCaracterEnCadena(Row_CHQ.Item("CLAVE_TRABAJADOR").ToString, 10, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena("", 40, 0, " ")
                Renglon = Renglon & InsertaCaracterEnCadena("", 40, 0, " ")
                Renglon = Renglon & InsertaCaracterEnNumero(Row_CHQ.Item("total") * 100, 15, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena(Banco, 3, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena("01", 2, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena(Row_CHQ.Item("cuenta").ToString, 18, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena("", 1, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena("", 1, 0, " ")
                Renglon = Renglon & InsertaCaracterEnCadena("", 8, 0, "0")
                Renglon = Renglon & InsertaCaracterEnCadena("", 18, 0, " ")
                Escritor.WriteLine(Renglon)
            Next
            '*****************************

            Escritor.Close()


        Catch ex As Exception
            ' Errors after the writer is opened are shown in a message box; the Finally still
            ' closes the writer, so any lines already written stay on disk.
            MessageBox.Show("CreateFilePagoBanorte : " & ex.Message)
        Finally
            Escritor.Close()
        End Try


    End Function

    ''' <summary>
    ''' Runs the stored procedure with the payroll key and three filters and returns its first
    ''' result set as a DataTable; on error it shows a message box and the function returns Nothing.
    ''' </summary>
    Private Function GetDatosToTransferBancos(ByVal ClaveNomina As String, ByVal FiltroCompania As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String) As DataTable
        Dim dtResultado As New DataTable
        Try
            Dim oconx As New SqlConnection(ESPIRIT.gCONFIG.SystemConnectionString)
            oconx.Open()

            Dim cmd As SqlCommand = New SqlCommand
            cmd.Connection = oconx
            ' CommandTimeout is in seconds, so 30000 allows a little over eight hours.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_LAYOUT_GetDatosToTransferenciaBancos"

            ' Each argument is added as a value parameter whose SQL type is inferred from the .NET
            ' string.
            cmd.Parameters.Add("@CLAVE_NOMINA", ClaveNomina)
            cmd.Parameters.Add("@FiltroCompania", FiltroCompania)
            cmd.Parameters.Add("@FiltroSucursal", FiltroSucursal)
            cmd.Parameters.Add("@FiltroNomina", FiltroNomina)

            Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)

            da.Fill(dtResultado)


            Return dtResultado
        Catch ex As Exception
            MessageBox.Show("GetDatosToTransferBancos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same query pattern for the Banorte procedure. The Using block closes the connection once
    ''' Fill has copied the rows, and the DataTable stays usable afterwards. On error it returns
    ''' Nothing, and CreateFilePagoBanorte then fails on TablaCHQ.Rows and ends in its own Catch.
    ''' </summary>
    Private Function GetDatosToTransferBancosBanorte(ByVal ClaveNomina As String, ByVal FiltroCompania As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String) As DataTable
        Dim dtResultado As New DataTable
        Try
            Using oconx As New SqlConnection(ESPIRIT.gCONFIG.SystemConnectionString)
            oconx.Open()

            Dim cmd As SqlCommand = New SqlCommand
            cmd.Connection = oconx
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_LAYOUT_GetDatosToTransferenciaBanorte"

            cmd.Parameters.Add("@CLAVE_NOMINA", ClaveNomina)
            cmd.Parameters.Add("@FiltroCompania", FiltroCompania)
            cmd.Parameters.Add("@FiltroSucursal", FiltroSucursal)
            cmd.Parameters.Add("@FiltroNomina", FiltroNomina)

            Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)

            da.Fill(dtResultado)
            End Using


            Return dtResultado
        Catch ex As Exception
            MessageBox.Show("GetDatosToTransferBancos : " & ex.Message)
        End Try
    End Function


    Public Sub LayoutHayttRmEmployeeDataInterfase()
        Dim dtEmpleados As DataTable
        Try
            dtEmpleados = GetDataLayoutHayttRmEmployeeDataInterfase()

        Catch ex As Exception
            MessageBox.Show("HayttRmLayoutEmployeeDataInterfase : " & ex.Message)
        End Try
    End Sub

    Private Function GetDataLayoutHayttRmEmployeeDataInterfase() As DataTable
        Dim dtEmpleados As DataTable
        Try

        Catch ex As Exception
            MessageBox.Show("CLS_LAYOUT.GetDataLayoutHayttRmEmployeeDataInterfase : " & ex.Message)
        End Try

    End Function


    '05/09/2005
    '06/08/2005
    Public Shared Function InsertaCerosEnNumero(ByVal Numero As Double, ByVal Longitud As Integer, ByVal Lado As Integer) As String
        Dim i As Integer
        Dim CerosALaDerecha As String = ""
        Dim NumeroCerosALaDerecha As Integer
        If Lado = 0 Then
            NumeroCerosALaDerecha = Longitud - Len(CStr(Numero))
            For i = 0 To NumeroCerosALaDerecha - 1
                CerosALaDerecha = CerosALaDerecha & "0"
            Next
            CerosALaDerecha = CerosALaDerecha & Numero
        Else
            NumeroCerosALaDerecha = Longitud - Len(CStr(Numero))
            For i = 0 To NumeroCerosALaDerecha - 1
                CerosALaDerecha = CerosALaDerecha & "0"
            Next
            CerosALaDerecha = Numero & CerosALaDerecha
        End If
        Return CerosALaDerecha
    End Function
    '31/07/2006
    Public Shared Function InsertaCaracterEnNumero(ByVal Numero As Double, ByVal Longitud As Integer, ByVal Lado As Integer, ByVal Caracter As String) As String
        Dim i As Integer
        Dim CerosALaDerecha As String = ""
        Dim NumeroCerosALaDerecha As Integer
        Caracter = Mid(Caracter, 1, 1)
        If Lado = 0 Then
            NumeroCerosALaDerecha = Longitud - Len(CStr(Numero))
            For i = 0 To NumeroCerosALaDerecha - 1
                CerosALaDerecha = CerosALaDerecha & Caracter
            Next
            CerosALaDerecha = CerosALaDerecha & Numero
        Else
            NumeroCerosALaDerecha = Longitud - Len(CStr(Numero))
            For i = 0 To NumeroCerosALaDerecha - 1
                CerosALaDerecha = CerosALaDerecha & Caracter
            Next
            CerosALaDerecha = Numero & CerosALaDerecha
        End If
        Return CerosALaDerecha
    End Function
    '05/09/2005
    '06/08/2005
    Public Shared Function InsertaCaracterEnCadena(ByVal Cadena As String, ByVal Longitud As Integer, ByVal Lado As Integer, ByVal Caracter As String) As String
        Dim i As Integer
        Dim CerosALaDerecha As String = ""
        Dim NumeroCerosALaDerecha As Integer
        Caracter = Mid(Caracter, 1, 1)
        Cadena = Cadena.Trim
        If Lado = 0 Then
            NumeroCerosALaDerecha = Longitud - Len(Cadena)
            For i = 0 To NumeroCerosALaDerecha - 1
                CerosALaDerecha = CerosALaDerecha & Caracter
            Next
            CerosALaDerecha = CerosALaDerecha & Cadena
        Else
            NumeroCerosALaDerecha = Longitud - Len(Cadena)
            For i = 0 To NumeroCerosALaDerecha - 1
                CerosALaDerecha = CerosALaDerecha & Caracter
            Next
            CerosALaDerecha = Cadena & CerosALaDerecha
        End If
        Return CerosALaDerecha
    End Function

#End Region

End Class
