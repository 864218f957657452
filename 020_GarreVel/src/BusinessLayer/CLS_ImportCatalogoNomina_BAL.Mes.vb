Imports System.Data.SqlClient
Imports System.IO
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace BusinessLayer
''' <summary>
''' La carga de acumulados de VeltaRix desde el archivo de texto (xINC140011/xINC140012): PrepareNew lee el .txt del
''' layout (las columnas de la hoja de Prepare), deja en DataError los renglones que no se pueden leer y prepara los
''' demás con Prepare; la sustitución por mes (SustituirAcumByMonth / ExectStoredMigrationbyMonth) y los años y meses
''' que la pantalla ofrece.
''' </summary>
Partial Public Class CLS_ImportCatalogoNomina_BAL

    Private Shared ReadOnly MesesLayout As String() = {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}

    ''' <summary>Los renglones del archivo que no se pudieron leer (INDEX = número de línea), con los campos del layout.</summary>
    Public Property DataError As DataTable = NuevaTablaLayout(True, True)

    Private Shared Function ColumnasLayout(ByVal ConClaveSAT As Boolean) As String()
        Dim Columnas As New List(Of String) From {"CLAVE_TRABAJADOR"}
        If ConClaveSAT Then Columnas.Add("CLAVE_SAT")
        Columnas.AddRange({"RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO"})
        Columnas.AddRange(MesesLayout)
        Return Columnas.ToArray()
    End Function

    Private Shared Function NuevaTablaLayout(ByVal ConClaveSAT As Boolean, ByVal ConIndice As Boolean) As DataTable
        Dim Tabla As New DataTable("Acumulados")
        If ConIndice Then Tabla.Columns.Add("INDEX", GetType(Integer))
        For Each Columna As String In ColumnasLayout(ConClaveSAT)
            Tabla.Columns.Add(Columna, GetType(String))
        Next
        Return Tabla
    End Function

    ''' <summary>
    ''' Prepara los acumulados del archivo de texto Path (campos separados por "|", tabulador o coma, en el orden del
    ''' layout; un primer renglón de encabezados se salta). Si Data trae renglones se preparan ésos. Los renglones con
    ''' otro número de campos o importes que no son números van a DataError y se avisan con TXTERROR sin preparar nada;
    ''' si todos se leen, Prepare los pasa a la tabla de paso, los valida y avisa FINISHED.
    ''' </summary>
    Public Sub PrepareNew(ByVal CallBack As CLS_BackgroundCallBack, ByVal Path As String, ByVal ByRFC As Boolean, ByVal Data As DataTable)
        Try
            Me.CallBack = CallBack
            If Data IsNot Nothing AndAlso Data.Rows.Count > 0 Then
                Prepare(CallBack, Path, ByRFC, Data)
                Exit Sub
            End If
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Leyendo archivo", .MssgDet = "Este proceso puede demorar varios minutos."})
            Dim ConClaveSAT As Boolean = New CLS_NorberiaConfig_BAL().GetConfig().ClavesAT
            Dim Columnas As String() = ColumnasLayout(ConClaveSAT)
            Dim Leidos As DataTable = NuevaTablaLayout(ConClaveSAT, False)
            DataError = NuevaTablaLayout(True, True)
            Dim Lineas As String() = File.ReadAllLines(Path, Text.Encoding.Default)
            For i As Integer = 0 To Lineas.Length - 1
                Dim Linea As String = Lineas(i)
                If String.IsNullOrWhiteSpace(Linea) Then Continue For
                Dim Separador As Char = If(Linea.Contains("|"), "|"c, If(Linea.Contains(vbTab), CChar(vbTab), ","c))
                Dim Campos As String() = Linea.Split(Separador).Select(Function(c) c.Trim()).ToArray()
                If i = 0 AndAlso Campos(0).Equals("CLAVE_TRABAJADOR", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim Correcto As Boolean = (Campos.Length = Columnas.Length)
                If Correcto Then
                    For Each Mes As String In MesesLayout
                        Dim Importe As Decimal
                        Dim Texto As String = Campos(Array.IndexOf(Columnas, Mes))
                        If Texto <> "" AndAlso Not Decimal.TryParse(Texto, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, Importe) Then Correcto = False
                    Next
                End If
                If Correcto Then
                    Dim Renglon As DataRow = Leidos.NewRow()
                    For j As Integer = 0 To Columnas.Length - 1
                        Renglon(Columnas(j)) = If(Array.IndexOf(MesesLayout, Columnas(j)) >= 0 AndAlso Campos(j) = "", "0", Campos(j))
                    Next
                    Leidos.Rows.Add(Renglon)
                Else
                    Dim Renglon As DataRow = DataError.NewRow()
                    Renglon("INDEX") = i + 1
                    For j As Integer = 0 To Math.Min(Campos.Length, Columnas.Length) - 1
                        Renglon(Columnas(j)) = Campos(j)
                    Next
                    DataError.Rows.Add(Renglon)
                End If
            Next
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "CLOSESPLASIMA"})
            If DataError.Rows.Count > 0 Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "TXTERROR", .TableValue = DataError,
                                   .MssgDet = String.Format("Error en TXT. Revisar las siguientes {0} lineas:", DataError.Rows.Count)})
                Exit Sub
            End If
            If Leidos.Rows.Count = 0 Then Throw New Exception("El archivo no tiene renglones.")
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "COUNTTOTAL", .IntValue = Leidos.Rows.Count})
            Prepare(CallBack, Path, ByRFC, Leidos)
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = String.Format("PrepareNew:{0}", ex.Message)})
        End Try
    End Sub

    ''' <summary>
    ''' Revisa que se puedan sustituir los acumulados del mes (@MES_SOURCE, @BIMESTRE, @ANIO_SOURCE): True si el
    ''' procedimiento contesta Res = "1"; otro Res es el error.
    ''' </summary>
    Public Function SustituirAcumByMonth(ByVal Param As Hashtable) As Boolean
        Try
            Dim Valida As DataTable = SqlHelper.GetTableFromStoredProcedure("usp_RPT_REVERTACUMSBYMONTH", Param, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If Valida.Rows.Count = 0 Then Return False
            If Valida.Rows(0)("Res").ToString.Equals("1") Then Return True
            Throw New Exception(Valida.Rows(0)("Res").ToString)
        Catch ex As Exception
            Throw New Exception(String.Format("SustituirAcumByMonth:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Importa los acumulados preparados sólo en el mes y bimestre de Param (como ExectStoredMigration): FINISHED y
    ''' limpia la tabla de paso si el procedimiento contesta Res = "1", si no ERRORIMPORT con su respuesta.
    ''' </summary>
    Public Sub ExectStoredMigrationbyMonth(ByVal Param As Hashtable)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Importando Acumulados Nomina", .MssgDet = "Este proceso puede demorar varios minutos."})
            Dim dt As DataTable = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINABYMONTH", Param, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            Dim Result As String = dt.Rows(0)("Res").ToString
            If Result.Equals("1") Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .TableValue = Nothing})
                TruncateBookAcum()
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERRORIMPORT", .MssgError = Result})
            End If
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>Los años con recibos de nómina importados (NumeroAnio), el más reciente primero; el año en curso si no hay.</summary>
    Public Function GetYears() As DataTable
        Try
            Dim Anios As DataTable = SqlHelper.ExecuteDatatable("SELECT DISTINCT YEAR(FechaPago) AS NumeroAnio FROM ComplementoNomina_INV WHERE FechaPago IS NOT NULL ORDER BY 1 DESC",
                                                                [GLOBAL].CONFIG.SystemConnectionString)
            If Anios.Rows.Count = 0 Then Anios.Rows.Add(Now.Year)
            Return Anios
        Catch ex As Exception
            Throw New Exception(String.Format("GetYears:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>Los meses del libro "Meses" (NumeroMes, NombreMes) de enero a diciembre.</summary>
    Public Function GetMonths() As DataTable
        Try
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
            Dim Tabla As String = Maestra.GetHeaderTableName(CLS_MesesDAL.BookName)
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT NumeroMes, NombreMes FROM {0} WHERE NUM_DOC > 0 ORDER BY NumeroMes", Tabla),
                                              [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetMonths:{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
