' Loads the payroll period a stored procedure returns for a payroll type and company, and maps its
' row onto a new CLS_PERIODO. Each database NULL becomes a fixed default. The special-payment
' flags are combined into aguinaldo, savings-fund and PTU flags. The Spanish month name for
' accumulation becomes a month number. Errors are shown to the user in a message box rather than
' thrown, and the connection, reader and command are released in the Finally block.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PERIODO
    ''' <summary>
    ''' Returns a filled CLS_PERIODO on success. On any exception it shows a message and falls out
    ''' of the Try, so the caller receives Nothing and must check for it.
    ''' </summary>
    Public Shared Function GetPeriodoActualSiguienteEmpresa( _
          ByVal TipoNomina As String, _
          ByVal CveEmpresa As String) As CLS_PERIODO
        ' These three are declared outside the Try so the Finally block can reach whichever of
        ' them were created before a failure.
        Dim _CONN As SqlConnection
        Dim _CMD As SqlCommand
        Dim _LECTOR As SqlDataReader
        Try
            Dim _PER As New CLS_PERIODO
            _CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CONN.Open()

            _CMD = New SqlCommand
            _CMD.Connection = _CONN
            ' CommandTimeout is in seconds, so the procedure may run for a very long time before
            ' ADO.NET gives up.
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CLS_PERIODO_GetPeriodoActualSiguienteEmpresa_"
            'Add the parameters to the command object
            _CMD.Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim)
            _CMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            'Execute command
            _LECTOR = _CMD.ExecuteReader()

            ' Only the first row of the result is read. Any further rows are ignored.
            _LECTOR.Read()
            With _PER
                ' Every field follows the same pattern: the column value if it is not DBNull,
                ' otherwise a type-appropriate default. IIf evaluates both branches, which is
                ' harmless here because each branch is only a read or a constant.
                .Clave = IIf(Not IsDBNull(_LECTOR.Item("CLAVE_PERIODO")), _LECTOR.Item("CLAVE_PERIODO"), "")
                .TipoNomina = IIf(Not IsDBNull(_LECTOR.Item("CLAVE_NOMINA")), _LECTOR.Item("CLAVE_NOMINA"), 0)
                .FechaInicial = IIf(Not IsDBNull(_LECTOR.Item("fecha_inicial")), _LECTOR.Item("fecha_inicial"), Nothing)
                .FechaFinal = IIf(Not IsDBNull(_LECTOR.Item("fecha_final")), _LECTOR.Item("fecha_final"), Nothing)
                .FechaCorteInicial = IIf(Not IsDBNull(_LECTOR.Item("fecha_corte_i")), _LECTOR.Item("fecha_corte_i"), Nothing)
                .FechaCorteFinal = IIf(Not IsDBNull(_LECTOR.Item("fecha_corte_f")), _LECTOR.Item("fecha_corte_f"), Nothing)
                .Dias = IIf(Not IsDBNull(_LECTOR.Item("dias")), _LECTOR.Item("dias"), 0)
                .IsMesInicio = IIf(Not IsDBNull(_LECTOR.Item("mes_inicio")), _LECTOR.Item("mes_inicio"), False)
                .IsMesFin = IIf(Not IsDBNull(_LECTOR.Item("mes_fin")), _LECTOR.Item("mes_fin"), False)
                .IsBimestreInicio = IIf(Not IsDBNull(_LECTOR.Item("bimestre_inicio")), _LECTOR.Item("bimestre_inicio"), False)
                .IsBimestreFin = IIf(Not IsDBNull(_LECTOR.Item("bimestre_fin")), _LECTOR.Item("bimestre_fin"), False)
                .IsAnioInicio = IIf(Not IsDBNull(_LECTOR.Item("anio_inicio")), _LECTOR.Item("anio_inicio"), False)
                .IsAnioFin = IIf(Not IsDBNull(_LECTOR.Item("anio_fin")), _LECTOR.Item("anio_fin"), False)
                .IsEspecial = IIf(Not IsDBNull(_LECTOR.Item("especial1")), _LECTOR.Item("especial1"), False)
                .IsEspecial2 = IIf(Not IsDBNull(_LECTOR.Item("especial2")), _LECTOR.Item("especial2"), False)
                ' The three payment kinds come from the two special flags. True/False gives
                ' aguinaldo, False/True gives fondo de ahorro, and True/True gives PTU.
                ' False/False leaves all three False.
                .IsAguinaldo = .IsEspecial And Not .IsEspecial2
                .IsFondoAhorro = Not .IsEspecial And .IsEspecial2
                .IsPtu = .IsEspecial And .IsEspecial2
                .SecuenciaActual = IIf(Not IsDBNull(_LECTOR.Item("secuencia_actual")), _LECTOR.Item("secuencia_actual"), 0)
                .SecuenciasMes = IIf(Not IsDBNull(_LECTOR.Item("secuencias_mes")), _LECTOR.Item("secuencias_mes"), 0)
                ' A NULL fiscal year falls back to the current calendar year of the machine
                ' running the code.
                .Ejercicio = IIf(Not IsDBNull(_LECTOR.Item("ejercicio")), _LECTOR.Item("ejercicio"), Now.Year)
                .Categoria = IIf(Not IsDBNull(_LECTOR.Item("categoria")), _LECTOR.Item("categoria"), "")
                .Bimestre = IIf(Not IsDBNull(_LECTOR.Item("bimestre")), _LECTOR.Item("bimestre"), 0)
                .PeriodosBimestre = IIf(Not IsDBNull(_LECTOR.Item("periodosbimestre")), _LECTOR.Item("periodosbimestre"), 0)
                .Incluye_Bajas = IIf(Not IsDBNull(_LECTOR.Item("incluye_bajas")), _LECTOR.Item("incluye_bajas"), "NO")
                .Tabla_Ispt = IIf(Not IsDBNull(_LECTOR.Item("tabla_ispt")), _LECTOR.Item("tabla_ispt"), "99")
                .Periodo_Especial1 = IIf(Not IsDBNull(_LECTOR.Item("Periodo_Especial1")), _LECTOR.Item("Periodo_Especial1"), "NO")
                .Periodo_Especial2 = IIf(Not IsDBNull(_LECTOR.Item("Periodo_Especial2")), _LECTOR.Item("Periodo_Especial2"), "NO")
                .Tipo_Periodo = IIf(Not IsDBNull(_LECTOR.Item("Tipo_Periodo")), _LECTOR.Item("Tipo_Periodo"), "NOMINA")

                ' The accumulation month arrives as a Spanish month name and is turned into 1–12
                ' below.
                Dim _MesAux As String = IIf(Not IsDBNull(_LECTOR.Item("mes_acumulacion")), _LECTOR.Item("mes_acumulacion"), "")

                ' The name is trimmed and upper-cased first, so " marzo " matches MARZO and yields
                ' 3.
                Select Case _MesAux.Trim.ToUpper
                    Case "ENERO"
                        .MesAcumula = 1
                    Case "FEBRERO"
                        .MesAcumula = 2
                    Case "MARZO"
                        .MesAcumula = 3
                    Case "ABRIL"
                        .MesAcumula = 4
                    Case "MAYO"
                        .MesAcumula = 5
                    Case "JUNIO"
                        .MesAcumula = 6
                    Case "JULIO"
                        .MesAcumula = 7
                    Case "AGOSTO"
                        .MesAcumula = 8
                    Case "SEPTIEMBRE"
                        .MesAcumula = 9
                    Case "OCTUBRE"
                        .MesAcumula = 10
                    Case "NOVIEMBRE"
                        .MesAcumula = 11
                    Case "DICIEMBRE"
                        .MesAcumula = 12
                    ' An empty, NULL or unrecognised name defaults to January (1).
                    Case Else
                        .MesAcumula = 1
                End Select


            End With
            _LECTOR.Close()
            Return _PER
        Catch ex As Exception
            ' The method name is prefixed so the user can tell where the error came from.
            MessageBox.Show("CLS_PERIODO.GetPeriodoActualSiguienteEmpresa : " & ex.Message)
        Finally
            ' The reader is closed before the connection, and each object is checked for Nothing
            ' because a failure may occur before it is created.
            If _LECTOR IsNot Nothing Then _LECTOR.Close()
            If _CONN IsNot Nothing Then _CONN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            If _CONN IsNot Nothing Then _CONN.Dispose()
        End Try
    End Function
End Class
End Namespace
