' Loads payroll period data from the database named by gCONFIG.CONN_STRING_BOOK and holds one
' period as a plain property bag. Two shared methods return raw DataTables: payroll types with
' their current period, and the period catalogue. The other four each build one CLS_PERIODO from
' the first row of a query. GetPeriodoByTipoNominaFromBook_ only finds a period key and hands it
' to GetPeriodoByClaveFromBook_, so both return the same shape. Every method catches its own
' exceptions, shows the message in a dialog and then returns Nothing, so callers must test for
' Nothing rather than catch.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Public Class CLS_PERIODO
#Region "Propiedades"
    ''' <summary>
    ''' No loader in this class sets Id, so it stays 0 unless the caller assigns it.
    ''' </summary>
    Private nID As Integer = 0
    Private cclave_periodo As String = ""
    ''' <summary>
    ''' The four date fields keep Date's default value until a loader fills them from the fha64,
    ''' fha65, fha538 and fha539 columns.
    ''' </summary>
    Private dfecha_i As Date
    Private dfecha_f As Date
    Private dfechaCorte_i As Date
    Private dfechaCorte_f As Date
    Private ndias As Integer = 0
    ''' <summary>
    ''' The seven flags are filled from 1/0 columns that the loaders compute in SQL from text
    ''' values, so True means the source text was 'SI' or 'S'.
    ''' </summary>
    Private banio_inicio As Boolean = False
    Private banio_fin As Boolean = False
    Private bmes_inicio As Boolean = False
    Private bmes_fin As Boolean = False
    Private bbim_inicio As Boolean = False
    Private bbim_fin As Boolean = False
    Private bespecial As Boolean = False
    ''' <summary>
    ''' Starts at 1, but every loader that builds an object overwrites it with a value from 0 to 12.
    ''' Here 0 means the month column was null or held no recognised month name.
    ''' </summary>
    Private nmes_acumula As Integer = 1
    ''' <summary>
    ''' Only GetPeriodoActualFromBook_ fills this; objects from the key and date lookups leave it at
    ''' 0.
    ''' </summary>
    Private ntipo_nomina As Integer = 0

    Public Property Id() As Integer
        Get
            Return Me.nID
        End Get
        Set(ByVal value As Integer)
            Me.nID = value
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return Me.cclave_periodo
        End Get
        Set(ByVal value As String)
            Me.cclave_periodo = value
        End Set
    End Property

    Public Property FechaInicial() As Date
        Get
            Return Me.dfecha_i
        End Get
        Set(ByVal value As Date)
            Me.dfecha_i = value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return Me.dfecha_f
        End Get
        Set(ByVal value As Date)
            Me.dfecha_f = value
        End Set
    End Property

    Public Property FechaCorteInicial() As Date
        Get
            Return Me.dfechaCorte_i
        End Get
        Set(ByVal value As Date)
            Me.dfechaCorte_i = value
        End Set
    End Property

    Public Property FechaCorteFinal() As Date
        Get
            Return Me.dfechaCorte_f
        End Get
        Set(ByVal value As Date)
            Me.dfechaCorte_f = value
        End Set
    End Property

    Public Property Dias() As Integer
        Get
            Return Me.ndias
        End Get
        Set(ByVal value As Integer)
            Me.ndias = value
        End Set
    End Property

    Public Property AnioInicio() As Boolean
        Get
            Return Me.banio_inicio
        End Get
        Set(ByVal value As Boolean)
            Me.banio_inicio = value
        End Set
    End Property

    Public Property AnioFin() As Boolean
        Get
            Return Me.banio_fin
        End Get
        Set(ByVal value As Boolean)
            Me.banio_fin = value
        End Set
    End Property

    Public Property MesInicio() As Boolean
        Get
            Return Me.bmes_inicio
        End Get
        Set(ByVal value As Boolean)
            Me.bmes_inicio = value
        End Set
    End Property

    Public Property MesFin() As Boolean
        Get
            Return Me.bmes_fin
        End Get
        Set(ByVal value As Boolean)
            Me.bmes_fin = value
        End Set
    End Property

    Public Property BimestreInicio() As Boolean
        Get
            Return Me.bbim_inicio
        End Get
        Set(ByVal value As Boolean)
            Me.bbim_inicio = value
        End Set
    End Property

    Public Property BimestreFin() As Boolean
        Get
            Return Me.bbim_fin
        End Get
        Set(ByVal value As Boolean)
            Me.bbim_fin = value
        End Set
    End Property

    Public Property Especial() As Boolean
        Get
            Return Me.bespecial
        End Get
        Set(ByVal value As Boolean)
            Me.bespecial = value
        End Set
    End Property

    Public Property MesAcumula() As Integer
        Get
            Return Me.nmes_acumula
        End Get
        Set(ByVal value As Integer)
            Me.nmes_acumula = value
        End Set
    End Property

    Public Property TipoNomina() As Integer
        Get
            Return Me.ntipo_nomina
        End Get
        Set(ByVal value As Integer)
            Me.ntipo_nomina = value
        End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Metodos"
    Public Shared Function GetTipoNominasFromBook_() As DataTable
        ' Returns the rows unchanged for the caller to bind or filter; on any exception it shows a
        ' dialog and the function returns Nothing.
        Try
            Dim strSQL As String
            ' The LEFT OUTER JOIN keeps a type header even when no detail row matches its period
            ' key; FECHA_I and FECHA_F are then NULL. Headers whose txt61 is NULL are dropped by
            ' the WHERE clause.
            strSQL = "SELECT E.cve63 AS CLAVE_TIPO_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, " &
            "D.fha64 AS FECHA_I, D.fha65 AS FECHA_F FROM dbo.dbENC46 E " &
            "LEFT OUTER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 WHERE(E.txt61 Is Not NULL)"
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(strSQL, gCONFIG.CONN_STRING_BOOK)
            Return DT
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        End Try
    End Function

    Public Shared Function GetCatalogoPeriodosFromBook_() As DataTable
        ' Returns every detail row with NUM_DOC above zero, with no ordering, and passes the
        ' estado text through as stored.
        Try
            Dim strSQL As String
            strSQL = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, txt388 AS estado FROM dbo.dbDET46 WHERE NUM_DOC>0"
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(strSQL, gCONFIG.CONN_STRING_BOOK)
            Return DT
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        End Try
    End Function

    Public Shared Function GetPeriodoActualFromBook_() As CLS_PERIODO
        Try
            ' The INNER JOINs keep only headers whose period key has a detail row and whose detail
            ' points to a dbENC45 row through num49. Each CASE trims and upper-cases the flag
            ' text, so 'si', 'S ' and 'Si' give 1, while 'N', 'SIN' or NULL give 0.
            Dim strSQL = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," &
        "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," &
        "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," &
        "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," &
        "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," &
        "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," &
        "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," &
        "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial," &
        "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion, E.cve63 AS tipo_nomina " &
        "FROM dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC=D.NUM_DOC AND E.txt61=D.cve64 INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC WHERE(E.NUM_DOC > 0)"
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(strSQL, gCONFIG.CONN_STRING_BOOK)

            Dim strTempMesAcumula As String
            ' With no rows, nothing is returned from inside the If and the function ends with
            ' Nothing.
            If Not (DT Is Nothing) Then
                If DT.Rows.Count > 0 Then
                    Dim DTROW As DataRow
                    ' Only the first row is used; the query has no ORDER BY, so when several
                    ' headers qualify, which one comes first is not fixed by the SQL.
                    DTROW = DT.Rows(0)
                    Dim CLS As New CLS_PERIODO

                    With CLS
                        ' These assignments rely on implicit conversion from the row's object
                        ' values. A DBNull in any of these columns throws a cast error, which the
                        ' catch turns into a dialog and a Nothing result.
                        .Clave = DTROW.Item("CLAVE_PERIODO")
                        .FechaInicial = DTROW.Item("fecha_inicial")
                        .FechaFinal = DTROW.Item("fecha_final")
                        .Dias = DTROW.Item("dias")
                        ' The computed 1/0 integers convert to Boolean, so 1 becomes True and 0
                        ' becomes False.
                        .MesInicio = DTROW.Item("mes_inicia")
                        .MesFin = DTROW.Item("mes_final")
                        .BimestreInicio = DTROW.Item("bim_inicia")
                        .BimestreFin = DTROW.Item("bim_final")
                        .AnioInicio = DTROW.Item("anio_inicia")
                        .AnioFin = DTROW.Item("anio_final")
                        .Especial = DTROW.Item("especial")
                        .FechaCorteInicial = DTROW.Item("fecha_corte_i")
                        .FechaCorteFinal = DTROW.Item("fecha_corte_f")
                        ' TipoNomina is read from the joined header, which the key and date
                        ' lookups do not join.
                        .TipoNomina = DTROW.Item("tipo_nomina")
                        ' A NULL month name becomes 0, which is stored as the text "0" and falls
                        ' to Case Else below. Any other value is stored as its text form.
                        strTempMesAcumula = IIf(Not IsDBNull(DTROW.Item("mes_acumulacion")), DTROW.Item("mes_acumulacion"), 0)
                        ' Trimming lets padded values match; for example ' MARZO ' gives 3. Any
                        ' text that is not one of the twelve names gives 0.
                        Select Case strTempMesAcumula.Trim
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
                            Case Else
                                .MesAcumula = 0
                        End Select
                    End With
                    Return CLS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoActualFromBook_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the period row of the given payroll type and returns its full detail through GetPeriodoByClaveFromBook_,
    ''' so the result carries flags and MesAcumula. TipoNomina is not set on it, and the result is
    ''' Nothing when there are no rows.
    ''' </summary>
    Public Shared Function GetPeriodoByTipoNominaFromBook_(ByVal TipoNomina As String) As CLS_PERIODO
        ' The type key is sent as a SQL parameter, while the period is then fetched with a second
        ' query by key. Flags, cut-off dates and MesAcumula therefore come from
        ' GetPeriodoByClaveFromBook_ rather than from this SELECT.
        Try
            Dim strSQL = "SELECT dbo.dbENC46.cve63 AS CLAVE_TIPO_NOMINA, dbo.dbDET46.cve64 AS CLAVE_PERIODO, dbo.dbDET46.fha64 AS fecha_inicial, dbo.dbDET46.fha65 AS fecha_final, dbo.dbDET46.num48 AS dias, " &
            "dbo.dbDET46.fha538 AS fecha_corte_i, dbo.dbDET46.fha539 AS fecha_corte_f " &
            "FROM dbo.dbENC46 INNER JOIN dbo.dbDET46 ON dbo.dbENC46.NUM_DOC = dbo.dbDET46.NUM_DOC AND dbo.dbENC46.txt61 = dbo.dbDET46.cve64 " &
            "WHERE(dbo.dbENC46.NUM_DOC > 0) AND (dbo.dbENC46.cve63=@TIPO_NOMINA) "
            ' DT is created here, so the Nothing test below always passes; only the row count
            ' decides the outcome.
            Dim DT As New DataTable
            Using da As New SqlDataAdapter(strSQL, gCONFIG.CONN_STRING_BOOK)
                ' The key is trimmed before binding; a Nothing argument throws on Trim, which the
                ' catch reports as a dialog and a Nothing result.
                da.SelectCommand.Parameters.AddWithValue("@TIPO_NOMINA", TipoNomina.Trim)
                da.Fill(DT)
            End Using
            Dim DTROW As DataRow
            Dim strPeriodo As String
            If Not (DT Is Nothing) Then
                If DT.Rows.Count > 0 Then
                    DTROW = DT.Rows(0)
                    ' The key is trimmed again so padding from a fixed-width column does not reach
                    ' the second query's comparison.
                    strPeriodo = Trim(DTROW.Item("CLAVE_PERIODO"))
                    ' Whatever the second lookup returns is passed on, including Nothing if that
                    ' period has no dbENC45 row.
                    Return GetPeriodoByClaveFromBook_(strPeriodo)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByTipoNomina_: " & ex.Message)
        End Try
    End Function

    Public Shared Function GetPeriodoByClaveFromBook_(ByVal ClavePeriodo As String) As CLS_PERIODO
        Try
            ' The key is trimmed and each single quote doubled before being placed in the literal,
            ' so a key O'X is sent as 'O''X'. Only the detail and dbENC45 are joined, so no
            ' payroll type is available and TipoNomina stays 0.
            Dim strSQL = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," &
                    "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," &
                    "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," &
                    "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," &
                    "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," &
                    "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," &
                    "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," &
                    "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial," &
                    "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " &
                    "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC WHERE(D.NUM_DOC > 0) AND (D.cve64='" & ClavePeriodo.Trim.Replace("'", "''") & "')"
            ' Only detail rows with a matching dbENC45 row through num49 are found; a period
            ' without one returns Nothing.
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(strSQL, gCONFIG.CONN_STRING_BOOK)
            ' The object is created before the row check but returned only when a row exists;
            ' otherwise the function ends with Nothing.
            Dim CLS As New CLS_PERIODO
            Dim DTROW As DataRow
            Dim strTempMesAcumula As String
            If Not (DT Is Nothing) Then
                If DT.Rows.Count > 0 Then
                    ' The first matching row is used; if several detail rows share a key, the
                    ' query does not fix which one comes first.
                    DTROW = DT.Rows(0)

                    With CLS
                        ' A DBNull in any of the date, day or flag columns throws on conversion
                        ' and ends in the catch.
                        .Clave = DTROW.Item("CLAVE_PERIODO")
                        .FechaInicial = DTROW.Item("fecha_inicial")
                        .FechaFinal = DTROW.Item("fecha_final")
                        .Dias = DTROW.Item("dias")
                        .MesInicio = DTROW.Item("mes_inicia")
                        .MesFin = DTROW.Item("mes_final")
                        .BimestreInicio = DTROW.Item("bim_inicia")
                        .BimestreFin = DTROW.Item("bim_final")
                        .AnioInicio = DTROW.Item("anio_inicia")
                        .AnioFin = DTROW.Item("anio_final")
                        .Especial = DTROW.Item("especial")
                        .FechaCorteInicial = DTROW.Item("fecha_corte_i")
                        .FechaCorteFinal = DTROW.Item("fecha_corte_f")
                        ' NULL becomes the text "0", which maps to MesAcumula 0 below.
                        strTempMesAcumula = IIf(Not IsDBNull(DTROW.Item("mes_acumulacion")), DTROW.Item("mes_acumulacion"), 0)
                        ' After trimming, an exact month name gives 1 to 12; anything else,
                        ' including "0", gives 0.
                        Select Case strTempMesAcumula.Trim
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
                            Case Else
                                .MesAcumula = 0
                        End Select
                    End With
                    Return CLS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the period whose range contains the given date. Both ends are inclusive because of the
    ''' &lt;= and &gt;= comparisons.
    ''' </summary>
    Public Shared Function GetPeriodoByFechaFromBook_(ByVal Fecha As Date) As CLS_PERIODO
        Try
            ' Fecha is written as eight digits in yyyyMMdd form, which SQL Server reads as a date
            ' regardless of language settings. The LEN(RTRIM(...)) > 3 test skips periods whose
            ' trimmed key is three characters or fewer, so 'ABC' is excluded and 'ABCD' is kept.
            Dim strSQL = "SELECT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," &
                    "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," &
                    "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," &
                    "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," &
                    "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," &
                    "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," &
                    "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," &
                    "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial," &
                    "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " &
                    "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC WHERE(D.NUM_DOC > 0) " &
                    "AND (D.fha64<='" & Format(Fecha, "yyyyMMdd") & "') AND (D.fha65>='" & Format(Fecha, "yyyyMMdd") & "') AND (LEN(RTRIM(D.cve64))>3)"

            ' Only the time-free date part reaches the query, because the format string holds no
            ' time fields.
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(strSQL, gCONFIG.CONN_STRING_BOOK)
            Dim CLS As New CLS_PERIODO
            Dim DTROW As DataRow
            Dim strTempMesAcumula As String
            If Not (DT Is Nothing) Then
                ' With no period covering the date, the function falls through and returns
                ' Nothing.
                If DT.Rows.Count > 0 Then
                    ' Overlapping ranges can match more than one row; without an ORDER BY, which
                    ' row comes first is not fixed by the query.
                    DTROW = DT.Rows(0)

                    With CLS
                        ' As in the other loaders, a DBNull in these columns throws and the catch
                        ' shows a dialog and returns Nothing.
                        .Clave = DTROW.Item("CLAVE_PERIODO")
                        .FechaInicial = DTROW.Item("fecha_inicial")
                        .FechaFinal = DTROW.Item("fecha_final")
                        .Dias = DTROW.Item("dias")
                        .MesInicio = DTROW.Item("mes_inicia")
                        .MesFin = DTROW.Item("mes_final")
                        .BimestreInicio = DTROW.Item("bim_inicia")
                        .BimestreFin = DTROW.Item("bim_final")
                        .AnioInicio = DTROW.Item("anio_inicia")
                        .AnioFin = DTROW.Item("anio_final")
                        .Especial = DTROW.Item("especial")
                        .FechaCorteInicial = DTROW.Item("fecha_corte_i")
                        .FechaCorteFinal = DTROW.Item("fecha_corte_f")
                        ' A NULL month name becomes "0", which falls to Case Else and stores 0.
                        strTempMesAcumula = IIf(Not IsDBNull(DTROW.Item("mes_acumulacion")), DTROW.Item("mes_acumulacion"), 0)
                        ' Trimmed exact month names map to 1 to 12 in calendar order; all other
                        ' text maps to 0.
                        Select Case strTempMesAcumula.Trim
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
                            Case Else
                                .MesAcumula = 0
                        End Select
                    End With
                    ' The object carries no Id or TipoNomina, since this query selects neither.
                    Return CLS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
        End Try
    End Function
#End Region
End Class
