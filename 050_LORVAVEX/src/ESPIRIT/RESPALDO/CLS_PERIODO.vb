' CLS_PERIODO holds one period record: key, start and end dates, cutoff dates, day count,
' start/end flags, an accumulation month and TipoNomina. Its shared functions read the dbENC46,
' dbDET46 and dbENC45 tables through gCONFIG.CONN_STRING_BOOK. Two of them return raw DataTables,
' and the rest build a CLS_PERIODO from the first result row. GetPeriodoByTipoNominaFromBook_ only
' resolves a period key and then delegates to GetPeriodoByClaveFromBook_. Every function catches
' its own exceptions and shows them in a MessageBox, then returns Nothing. It also returns Nothing
' when no row matches, so callers must check for Nothing.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.RESPALDO
Public Class CLS_PERIODO
    ''' <summary>
    ''' None of the loaders in this class assign this field, so objects they return keep the 0 set
    ''' by the constructor.
    ''' </summary>
    Dim nID As Integer
    Dim cclave_periodo As String
    Dim dfecha_i As Date
    Dim dfecha_f As Date
    ''' <summary>
    ''' The cutoff dates are read from fha538 and fha539, separately from the period dates fha64 and
    ''' fha65.
    ''' </summary>
    Dim dfechaCorte_i As Date
    Dim dfechaCorte_f As Date
    Dim ndias As Integer
    ''' <summary>
    ''' The loaders fill these flags from SQL CASE expressions that yield 1 only when the column,
    ''' upper-cased and right-trimmed, equals 'SI' or 'S'. For example, 'si  ' becomes 'SI' and
    ''' gives True, while 'NO', an empty value or NULL falls to ELSE 0 and gives False.
    ''' </summary>
    Dim banio_inicio As Boolean
    Dim banio_fin As Boolean
    Dim bmes_inicio As Boolean
    Dim bmes_fin As Boolean
    Dim bbim_inicio As Boolean
    Dim bbim_fin As Boolean
    Dim bespecial As Boolean
    ''' <summary>
    ''' The constructor sets this to 1, but every loader overwrites it with 1–12 from a month name,
    ''' or with 0 when the name is not recognised.
    ''' </summary>
    Dim nmes_acumula As Integer
    ''' <summary>
    ''' Only GetPeriodoActualFromBook_ sets this, so periods from the other loaders keep 0.
    ''' </summary>
    Dim ntipo_nomina As Integer

    Property Id() As Integer
        Get
            Return nID
        End Get
        Set(ByVal value As Integer)
            nID = value
        End Set
    End Property

    Property Clave() As String
        Get
            Return cclave_periodo
        End Get
        Set(ByVal value As String)
            cclave_periodo = value
        End Set
    End Property
    Property FechaInicial() As Date
        Get
            Return dfecha_i
        End Get
        Set(ByVal value As Date)
            dfecha_i = value
        End Set
    End Property
    Property FechaFinal() As Date
        Get
            Return dfecha_f
        End Get
        Set(ByVal value As Date)
            dfecha_f = value
        End Set
    End Property
    Property FechaCorteInicial() As Date
        Get
            Return dfechaCorte_i
        End Get
        Set(ByVal value As Date)
            dfechaCorte_i = value
        End Set
    End Property
    Property FechaCorteFinal() As Date
        Get
            Return dfechaCorte_f
        End Get
        Set(ByVal value As Date)
            dfechaCorte_f = value
        End Set
    End Property
    Property Dias() As Integer
        Get
            Return ndias
        End Get
        Set(ByVal value As Integer)
            ndias = value
        End Set
    End Property
    Property AnioInicio() As Boolean
        Get
            Return banio_inicio
        End Get
        Set(ByVal value As Boolean)
            banio_inicio = value
        End Set
    End Property
    Property AnioFin() As Boolean
        Get
            Return banio_fin
        End Get
        Set(ByVal value As Boolean)
            banio_fin = value
        End Set
    End Property
    Property MesInicio() As Boolean
        Get
            Return bmes_inicio
        End Get
        Set(ByVal value As Boolean)
            bmes_inicio = value
        End Set
    End Property
    Property MesFin() As Boolean
        Get
            Return bmes_fin
        End Get
        Set(ByVal value As Boolean)
            bmes_fin = value
        End Set
    End Property
    Property BimestreInicio() As Boolean
        Get
            Return bbim_inicio
        End Get
        Set(ByVal value As Boolean)
            bbim_inicio = value
        End Set
    End Property
    Property BimestreFin() As Boolean
        Get
            Return bbim_fin
        End Get
        Set(ByVal value As Boolean)
            bbim_fin = value
        End Set
    End Property
    Property Especial() As Boolean
        Get
            Return bespecial
        End Get
        Set(ByVal value As Boolean)
            bespecial = value
        End Set
    End Property
    Property MesAcumula() As Integer
        Get
            Return nmes_acumula
        End Get
        Set(ByVal value As Integer)
            nmes_acumula = value
        End Set
    End Property
    Property TipoNomina() As Integer
        Get
            Return ntipo_nomina
        End Get
        Set(ByVal value As Integer)
            ntipo_nomina = value
        End Set
    End Property

    ''' <summary>
    ''' The Date fields are not assigned here, so they keep Date's default value until a loader or
    ''' caller sets them.
    ''' </summary>
    Sub New()
        Me.nID = 0
        Me.cclave_periodo = ""
        Me.ndias = 0
        Me.banio_inicio = False
        Me.banio_fin = False
        Me.bmes_inicio = False
        Me.bmes_fin = False
        Me.bbim_inicio = False
        Me.bbim_fin = False
        Me.bespecial = False
        Me.nmes_acumula = 1
        Me.ntipo_nomina = 0
    End Sub

    ''' <summary>
    ''' The LEFT OUTER JOIN keeps header rows that have no matching detail, so FECHA_I and FECHA_F
    ''' come back as DBNull for them. The join needs both NUM_DOC and the header's txt61 key to
    ''' match cve64, so only the detail row for the header's current key is attached.
    ''' </summary>
    Public Shared Function GetTipoNominasFromBook_() As DataTable
        Try
            Dim sql_ As String = "SELECT E.cve63 AS CLAVE_TIPO_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, D.fha64 AS FECHA_I, D.fha65 AS FECHA_F FROM dbo.dbENC46 E LEFT OUTER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 WHERE(E.txt61 Is Not NULL)"
            Dim dt_ As DataTable = SqlHelper.ExecuteDatatable(sql_, gCONFIG.CONN_STRING_BOOK)
            Return dt_
        Catch ex As Exception
            ' After the message the function falls off its end, so callers receive Nothing rather
            ' than an empty table.
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This lists every detail row with NUM_DOC above zero, with no join to the header. Rows are
    ''' therefore not limited to the header's current key.
    ''' </summary>
    Public Shared Function GetCatalogoPeriodosFromBook_() As DataTable
        Try
            Dim sql_ As String = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, txt388 AS estado FROM dbo.dbDET46 WHERE NUM_DOC>0"
            Dim dt_ As DataTable = SqlHelper.ExecuteDatatable(sql_, gCONFIG.CONN_STRING_BOOK)
            Return dt_
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The header is inner-joined to the detail row whose cve64 equals the header's txt61, then to
    ''' dbENC45 through num49. A header whose detail or dbENC45 row is missing yields nothing. There
    ''' is no ORDER BY, so when several headers qualify, the period returned is whichever row the
    ''' server lists first.
    ''' </summary>
    Public Shared Function GetPeriodoActualFromBook_() As CLS_PERIODO
        Try
            Dim sql_ As String = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
                "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," & _
                "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," & _
                "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," & _
                "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial,D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion, E.cve63 AS tipo_nomina FROM dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC=D.NUM_DOC AND E.txt61=D.cve64 INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC WHERE(E.NUM_DOC > 0)"
            Dim dt_ As DataTable = SqlHelper.ExecuteDatatable(sql_, gCONFIG.CONN_STRING_BOOK)
            If dt_ IsNot Nothing Then
                ' With zero rows the If blocks are skipped and the function ends without a Return,
                ' giving Nothing.
                If dt_.Rows.Count > 0 Then
                    Dim row As DataRow = dt_.Rows(0)

                    Dim per As New CLS_PERIODO
                    ' These assignments rely on implicit late conversion from Object. A DBNull in
                    ' any of these columns throws InvalidCastException, which the Catch below
                    ' reports, and then Nothing is returned. The 1/0 flag columns convert to
                    ' True/False.
                    per.Clave = row("CLAVE_PERIODO")
                    per.FechaInicial = row("fecha_inicial")
                    per.FechaFinal = row("fecha_final")
                    per.Dias = row("dias")
                    per.MesInicio = row("mes_inicia")
                    per.MesFin = row("mes_final")
                    per.BimestreInicio = row("bim_inicia")
                    per.BimestreFin = row("bim_final")
                    per.AnioInicio = row("anio_inicia")
                    per.AnioFin = row("anio_final")
                    per.Especial = row("especial")
                    per.FechaCorteInicial = row("fecha_corte_i")
                    per.FechaCorteFinal = row("fecha_corte_f")
                    per.TipoNomina = row("tipo_nomina")
                    ' IIf evaluates both branches. A NULL column yields the number 0, which
                    ' becomes the string "0" and lands in Case Else below.
                    Dim mes_acumula As String = IIf(Not IsDBNull(row("mes_acumulacion")), row("mes_acumulacion"), 0)

                    ' Trim lets padded names match, so "MARZO   " maps to 3.
                    Select Case mes_acumula.Trim
                        Case "ENERO" : per.MesAcumula = 1
                        Case "FEBRERO" : per.MesAcumula = 2
                        Case "MARZO" : per.MesAcumula = 3
                        Case "ABRIL" : per.MesAcumula = 4
                        Case "MAYO" : per.MesAcumula = 5
                        Case "JUNIO" : per.MesAcumula = 6
                        Case "JULIO" : per.MesAcumula = 7
                        Case "AGOSTO" : per.MesAcumula = 8
                        Case "SEPTIEMBRE" : per.MesAcumula = 9
                        Case "OCTUBRE" : per.MesAcumula = 10
                        Case "NOVIEMBRE" : per.MesAcumula = 11
                        Case "DICIEMBRE" : per.MesAcumula = 12
                        ' Any unrecognised text, including the "0" produced for NULL, sets 0 and
                        ' replaces the constructor's default of 1.
                        Case Else : per.MesAcumula = 0
                    End Select
                    Return per
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoActualFromBook_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This uses the header/detail join only to find the current period key for the given
    ''' TipoNomina. It then re-reads the full period through GetPeriodoByClaveFromBook_, so the
    ''' dates selected here are discarded and the result's TipoNomina stays 0.
    ''' </summary>
    Public Shared Function GetPeriodoByTipoNominaFromBook_(ByVal TipoNomina As String) As CLS_PERIODO
        Try
            Dim sql_ As String = "SELECT dbo.dbENC46.cve63 AS CLAVE_TIPO_NOMINA, dbo.dbDET46.cve64 AS CLAVE_PERIODO, " & _
                "dbo.dbDET46.fha64 AS fecha_inicial, dbo.dbDET46.fha65 AS fecha_final, " & _
                "dbo.dbDET46.num48 AS dias, dbo.dbDET46.fha538 AS fecha_corte_i, dbo.dbDET46.fha539 AS fecha_corte_f " & _
                "FROM dbo.dbENC46 INNER JOIN dbo.dbDET46 " & _
                "ON dbo.dbENC46.NUM_DOC = dbo.dbDET46.NUM_DOC AND dbo.dbENC46.txt61 = dbo.dbDET46.cve64 " & _
                "WHERE(dbo.dbENC46.NUM_DOC > 0) AND (dbo.dbENC46.cve63=@TIPO_NOMINA) "

            Dim dt_ As New DataTable
            ' The adapter builds its own connection from the string. Fill opens and closes that
            ' connection itself, and Using disposes the adapter afterwards.
            Using da As New SqlDataAdapter(sql_, gCONFIG.CONN_STRING_BOOK)
                ' The value is trimmed before binding. A Nothing argument makes Trim throw, which
                ' the Catch reports before the function returns Nothing.
                da.SelectCommand.Parameters.AddWithValue("@TIPO_NOMINA", TipoNomina.Trim)
                da.Fill(dt_)
            End Using
            If dt_ IsNot Nothing Then
                If dt_.Rows.Count > 0 Then
                    Dim row As DataRow = dt_.Rows(0)
                    ' The key is trimmed before the second lookup, so trailing padding in cve64
                    ' does not stop the = comparison there from matching.
                    Dim perAct As String = Trim(row("CLAVE_PERIODO"))

                    ' If the key has no row in that lookup, for example because dbENC45 has no row
                    ' for its num49, this returns Nothing too.
                    Dim per As CLS_PERIODO = GetPeriodoByClaveFromBook_(perAct)
                    Return per
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByTipoNomina_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Single quotes in the key are doubled before it is concatenated into the SQL, so O'X is sent
    ''' as 'O''X'. The query does not join the header, so a matching detail row from any document
    ''' above zero qualifies, and the first one returned is used. The inner join means a detail row
    ''' without a dbENC45 match is not found.
    ''' </summary>
    Public Shared Function GetPeriodoByClaveFromBook_(ByVal ClavePeriodo As String) As CLS_PERIODO
        Try
            Dim sql_ As String = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
                "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," & _
                "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," & _
                "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," & _
                "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial,D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC WHERE(D.NUM_DOC > 0) AND (D.cve64='" & ClavePeriodo.Trim.Replace("'", "''") & "')"

            ' An empty result table leads past both If blocks to an implicit Nothing, the same as
            ' a failed query.
            Dim dt_ As DataTable = SqlHelper.ExecuteDatatable(sql_, gCONFIG.CONN_STRING_BOOK)

            If dt_ IsNot Nothing Then
                If dt_.Rows.Count > 0 Then

                    ' The row is mapped field by field in the same way as in
                    ' GetPeriodoActualFromBook_, except that TipoNomina is not read because this
                    ' query does not select it.
                    Dim row As DataRow = dt_.Rows(0)
                    Dim per As New CLS_PERIODO
                    per.Clave = row("CLAVE_PERIODO")
                    per.FechaInicial = row("fecha_inicial")
                    per.FechaFinal = row("fecha_final")
                    per.Dias = row("dias")
                    per.MesInicio = row("mes_inicia")
                    per.MesFin = row("mes_final")
                    per.BimestreInicio = row("bim_inicia")
                    per.BimestreFin = row("bim_final")
                    per.AnioInicio = row("anio_inicia")
                    per.AnioFin = row("anio_final")
                    per.Especial = row("especial")
                    per.FechaCorteInicial = row("fecha_corte_i")
                    per.FechaCorteFinal = row("fecha_corte_f")

                    ' The NULL-to-"0" handling and the month-name mapping are the same as in the
                    ' other loaders, so the same names and fallbacks apply.
                    Dim mes_acumula As String = IIf(Not IsDBNull(row("mes_acumulacion")), row("mes_acumulacion"), 0)

                    Select Case mes_acumula.Trim
                        Case "ENERO" : per.MesAcumula = 1
                        Case "FEBRERO" : per.MesAcumula = 2
                        Case "MARZO" : per.MesAcumula = 3
                        Case "ABRIL" : per.MesAcumula = 4
                        Case "MAYO" : per.MesAcumula = 5
                        Case "JUNIO" : per.MesAcumula = 6
                        Case "JULIO" : per.MesAcumula = 7
                        Case "AGOSTO" : per.MesAcumula = 8
                        Case "SEPTIEMBRE" : per.MesAcumula = 9
                        Case "OCTUBRE" : per.MesAcumula = 10
                        Case "NOVIEMBRE" : per.MesAcumula = 11
                        Case "DICIEMBRE" : per.MesAcumula = 12
                        Case Else : per.MesAcumula = 0
                    End Select
                    Return per
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The date is written as an eight-digit yyyyMMdd literal, a format SQL Server reads the same
    ''' way under any language setting. Both bounds are inclusive, so a date equal to fha64 or fha65
    ''' matches. The LEN(RTRIM(cve64))&gt;3 filter drops rows whose key has three or fewer
    ''' characters: 'ABC' is excluded and 'ABCD' is kept. If periods overlap the date, the first row
    ''' returned wins.
    ''' </summary>
    Public Shared Function GetPeriodoByFechaFromBook_(ByVal Fecha As Date) As CLS_PERIODO
        Try
            Dim sql_ As String = "SELECT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
                "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," & _
                "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," & _
                "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," & _
                "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," & _
                "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial,D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " & _
                "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC " & _
                "WHERE(D.NUM_DOC > 0) AND (D.fha64<='" & Format(Fecha, "yyyyMMdd") & "') AND (D.fha65>='" & Format(Fecha, "yyyyMMdd") & "') " & _
                "AND (LEN(RTRIM(D.cve64))>3)"


            ' The query text is rebuilt on every call because the date is embedded in the string
            ' rather than passed as a parameter.
            Dim dt_ As DataTable = SqlHelper.ExecuteDatatable(sql_, gCONFIG.CONN_STRING_BOOK)

            If dt_ IsNot Nothing Then
                If dt_.Rows.Count > 0 Then

                    ' The period is built from the first matching row with the same mapping as the
                    ' other loaders. A DBNull date or key throws and is caught below.
                    Dim row As DataRow = dt_.Rows(0)
                    Dim per As New CLS_PERIODO
                    per.Clave = row("CLAVE_PERIODO")
                    per.FechaInicial = row("fecha_inicial")
                    per.FechaFinal = row("fecha_final")
                    per.Dias = row("dias")
                    per.MesInicio = row("mes_inicia")
                    per.MesFin = row("mes_final")
                    per.BimestreInicio = row("bim_inicia")
                    per.BimestreFin = row("bim_final")
                    per.AnioInicio = row("anio_inicia")
                    per.AnioFin = row("anio_final")
                    per.Especial = row("especial")
                    per.FechaCorteInicial = row("fecha_corte_i")
                    per.FechaCorteFinal = row("fecha_corte_f")

                    Dim mes_acumula As String = IIf(Not IsDBNull(row("mes_acumulacion")), row("mes_acumulacion"), 0)

                    Select Case mes_acumula.Trim
                        Case "ENERO" : per.MesAcumula = 1
                        Case "FEBRERO" : per.MesAcumula = 2
                        Case "MARZO" : per.MesAcumula = 3
                        Case "ABRIL" : per.MesAcumula = 4
                        Case "MAYO" : per.MesAcumula = 5
                        Case "JUNIO" : per.MesAcumula = 6
                        Case "JULIO" : per.MesAcumula = 7
                        Case "AGOSTO" : per.MesAcumula = 8
                        Case "SEPTIEMBRE" : per.MesAcumula = 9
                        Case "OCTUBRE" : per.MesAcumula = 10
                        Case "NOVIEMBRE" : per.MesAcumula = 11
                        Case "DICIEMBRE" : per.MesAcumula = 12
                        Case Else : per.MesAcumula = 0
                    End Select
                    ' Only reached when a row matched. Otherwise, or after a caught exception, the
                    ' function returns Nothing.
                    Return per
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
        End Try
    End Function
End Class
End Namespace
