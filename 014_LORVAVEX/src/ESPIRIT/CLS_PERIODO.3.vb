' Reads period data for a company and checks a closing log, each through one stored procedure
' called on the system connection string from gCONFIG. Each method opens its own connection, sends
' trimmed parameters, reads only the first result row, and replaces database nulls with fixed
' defaults. Any exception is shown in a MessageBox and swallowed, so the caller then gets Nothing
' instead of a value. The Finally blocks release the reader, command, adapter and connection
' whether the call succeeded or not.
#Region " Imports "

Imports System.Data.SqlClient
Imports LORVAVEX.Data

#End Region

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

#Region "Metodos Personalizados"

    ''' <summary>
    ''' Runs sp_CLS_PERIODO_GetPeriodoActualEmpresa_ for the given nomina and company keys and maps
    ''' the first returned row into a new CLS_PERIODO, deriving the special-period flags and the
    ''' numeric accumulation month.
    ''' </summary>
    Public Shared Function GetPeriodoActualEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As CLS_PERIODO
        Dim objConn As SqlConnection
        Dim objCmd As SqlCommand
        Dim objRead As SqlDataReader
        Try
            Dim value As New CLS_PERIODO
            Dim vMesAcumula As String


            objConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConn.Open()

            objCmd = New SqlCommand
            objCmd.Connection = objConn
            ' CommandTimeout is measured in seconds, so this allows 30000 seconds.
            objCmd.CommandTimeout = 30000
            objCmd.CommandType = CommandType.StoredProcedure
            objCmd.CommandText = "sp_CLS_PERIODO_GetPeriodoActualEmpresa_"
            ' Trim is called on both arguments, so a Nothing argument raises an exception that the
            ' Catch block handles.
            objCmd.Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim)
            objCmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            objRead = objCmd.ExecuteReader
            ' The result of Read is not checked, so an empty result makes the first column access
            ' below throw, which ends in the MessageBox path.
            objRead.Read()

            With value
                ' IIf evaluates both branches and returns Object, and each value is converted to
                ' the property's type on assignment. A DBNull column falls back to the default
                ' shown in the same line.
                .Clave = IIf(Not IsDBNull(objRead("CLAVE_PERIODO")), objRead("CLAVE_PERIODO"), "")
                .TipoNomina = IIf(Not IsDBNull(objRead("CLAVE_NOMINA")), objRead("CLAVE_NOMINA"), 0)
                .FechaInicial = IIf(Not IsDBNull(objRead("fecha_inicial")), objRead("fecha_inicial"), Nothing)
                .FechaFinal = IIf(Not IsDBNull(objRead("fecha_final")), objRead("fecha_final"), Nothing)

                .FechaCorteInicial = IIf(Not IsDBNull(objRead("fecha_corte_i")), objRead("fecha_corte_i"), Nothing)
                .FechaCorteFinal = IIf(Not IsDBNull(objRead("fecha_corte_f")), objRead("fecha_corte_f"), Nothing)
                .Dias = IIf(Not IsDBNull(objRead("dias")), objRead("dias"), 0)
                .IsMesInicio = IIf(Not IsDBNull(objRead("mes_inicio")), objRead("mes_inicio"), False)
                .IsMesFin = IIf(Not IsDBNull(objRead("mes_fin")), objRead("mes_fin"), False)
                .IsBimestreInicio = IIf(Not IsDBNull(objRead("bimestre_inicio")), objRead("bimestre_inicio"), False)
                .IsBimestreFin = IIf(Not IsDBNull(objRead("bimestre_fin")), objRead("bimestre_fin"), False)
                .IsAnioInicio = IIf(Not IsDBNull(objRead("anio_inicio")), objRead("anio_inicio"), False)
                .IsAnioFin = IIf(Not IsDBNull(objRead("anio_fin")), objRead("anio_fin"), False)
                .IsEspecial = IIf(Not IsDBNull(objRead("especial1")), objRead("especial1"), False)
                .IsEspecial2 = IIf(Not IsDBNull(objRead("especial2")), objRead("especial2"), False)
                ' Derived from the two special bits. especial1=True with especial2=False gives
                ' IsAguinaldo. False with True gives IsFondoAhorro. True with True gives IsPtu.
                ' False with False sets none of the three, and at most one is ever True.
                .IsAguinaldo = (.IsEspecial = True And .IsEspecial2 = False)
                .IsFondoAhorro = (.IsEspecial = False And .IsEspecial2 = True)
                .IsPtu = (.IsEspecial = True And .IsEspecial2 = True)
                .SecuenciaActual = IIf(Not IsDBNull(objRead("secuencia_actual")), objRead("secuencia_actual"), 0)
                .SecuenciasMes = IIf(Not IsDBNull(objRead("secuencias_mes")), objRead("secuencias_mes"), 0)
                ' A null ejercicio falls back to the current calendar year on the client machine.
                .Ejercicio = IIf(Not IsDBNull(objRead("ejercicio")), objRead("ejercicio"), Now.Year)
                .Categoria = IIf(Not IsDBNull(objRead("categoria")), objRead("categoria"), "")
                .Bimestre = IIf(Not IsDBNull(objRead("bimestre")), objRead("bimestre"), 0)
                .PeriodosBimestre = IIf(Not IsDBNull(objRead("periodosbimestre")), objRead("periodosbimestre"), 0)
                .Incluye_Bajas = IIf(Not IsDBNull(objRead("incluye_bajas")), objRead("incluye_bajas"), "NO")
                .Tabla_Ispt = IIf(Not IsDBNull(objRead("tabla_ispt")), objRead("tabla_ispt"), "99")

                ' The Spanish month name is trimmed and upper-cased before matching, so " marzo "
                ' gives 3. An empty, null or unrecognised name gives 1.
                vMesAcumula = IIf(Not IsDBNull(objRead("mes_acumulacion")), objRead("mes_acumulacion"), "")
                Select Case vMesAcumula.Trim.ToUpper
                    Case "ENERO" : .MesAcumula = 1
                    Case "FEBRERO" : .MesAcumula = 2
                    Case "MARZO" : .MesAcumula = 3
                    Case "ABRIL" : .MesAcumula = 4
                    Case "MAYO" : .MesAcumula = 5
                    Case "JUNIO" : .MesAcumula = 6
                    Case "JULIO" : .MesAcumula = 7
                    Case "AGOSTO" : .MesAcumula = 8
                    Case "SEPTIEMBRE" : .MesAcumula = 9
                    Case "OCTUBRE" : .MesAcumula = 10
                    Case "NOVIEMBRE" : .MesAcumula = 11
                    Case "DICIEMBRE" : .MesAcumula = 12
                    Case Else
                        .MesAcumula = 1
                End Select
            End With

            ' Closing here frees the reader before returning, and the Finally block runs
            ' afterwards anyway.
            objRead.Close()
            Return value

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetPeriodoActualEmpresa : " & ex.Message)
        Finally
            If objRead IsNot Nothing Then objRead.Close()
            If objConn IsNot Nothing Then objConn.Close()
            If objCmd IsNot Nothing Then objCmd.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CAL_ValidaBitacoraCierre_ for a user, company, nomina and period, and returns the
    ''' EXISTE column of the first row. It returns "N" when no row comes back or the value is null.
    ''' </summary>
    Public Shared Function ValidaBitacoraCierre(ByVal Usuario As String, ByVal CveEmp As String, ByVal CveNom As String, ByVal CvePer As String) As String
        Dim objConn As SqlConnection
        Dim objCmd As SqlCommand
        ' The table is created at declaration, so the Finally block can dispose it without a null
        ' check.
        Dim objDataTable As New DataTable
        Dim objDataAdapter As SqlDataAdapter
        Dim objDataRow As DataRow
        Dim vExiste = "N"
        Try
            objConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConn.Open()

            objCmd = New SqlCommand
            objCmd.Connection = objConn
            objCmd.CommandTimeout = 30000
            objCmd.CommandType = CommandType.StoredProcedure
            objCmd.CommandText = "sp_CAL_ValidaBitacoraCierre_"
            objCmd.Parameters.Add("@USUARIO", Usuario.Trim)
            objCmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            objCmd.Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)
            objCmd.Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)

            objDataAdapter = New SqlDataAdapter(objCmd)
            ' The connection is already open here, and Fill leaves it open, so the Finally block
            ' is what closes it.
            objDataAdapter.Fill(objDataTable)

            If Not objDataTable Is Nothing Then
                If objDataTable.Rows.Count > 0 Then
                    objDataRow = objDataTable.Rows(0)
                    ' A first row with EXISTE = "S" returns "S". A null EXISTE keeps "N".
                    vExiste = IIf(Not IsDBNull(objDataRow("EXISTE")), objDataRow("EXISTE"), "N")
                End If
            End If

            Return vExiste

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.ValidaBitacoraCierre : " & ex.Message)
        Finally
            ' The connection is closed before the adapter and command are disposed, then disposed
            ' last.
            If objConn IsNot Nothing Then objConn.Close()
            objDataTable.Dispose()
            If objDataAdapter IsNot Nothing Then objDataAdapter.Dispose()
            If objCmd IsNot Nothing Then objCmd.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function


#End Region
End Class
End Namespace
