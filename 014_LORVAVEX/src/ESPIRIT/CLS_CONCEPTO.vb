' Models one payroll concept and runs the SQL Server stored procedures that read and write
' concepts, incidences and calculated payroll. An instance holds a concept's catalog settings
' together with one employee's captures, total and exempt amount, and most amount setters round to
' two decimals before the insert and update methods send the values. The Shared readers either
' return a procedure's raw DataTable or, in GetConceptosByTrabajador and GetNominaByTrabajador,
' first build the full catalog with GetCatalogoConceptos and then overlay one employee's rows onto
' it by trimmed concept key. Each method opens its own connection from gCONFIG.CONN_STRING_SIST
' and closes it in Finally, so calls share no connection or transaction. The write methods
' identify the current user through gUSUARIO.
Imports LORVAVEX.DATOS
Imports System
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT
''' <summary>
''' Business object for one payroll concept (earning or deduction). It holds both the catalog
''' definition and one employee's captured amounts, and its Shared methods run the stored procedures
''' for concepts, incidences and calculated payroll. Every method catches its own errors, shows a
''' message box, and then returns the type's default (0, False or Nothing) instead of throwing.
''' </summary>
Public Class CLS_CONCEPTO

    ''' <summary>
    ''' Backing field for Id. No database method in this class sends or fills it, so it stays 0
    ''' unless a caller assigns it.
    ''' </summary>
    Protected _ID As Integer = 0
    Protected _CLAVE_CONCEPTO As String = ""
    Protected _descripcion As String = ""
    ''' <summary>
    ''' The four capture fields are shared with the aliases Dias, Horas, Monto and Porcentaje, so
    ''' each field has two property names.
    ''' </summary>
    Protected _cap1 As Double = 0
    Protected _cap2 As Double = 0
    Protected _cap3 As Double = 0
    ''' <summary>
    ''' A Double with no initializer still starts at 0, the same as the other three captures.
    ''' </summary>
    Protected _cap4 As Double
    ''' <summary>
    ''' Written only through Total's setter by the code here, so the vigente rule and two-decimal
    ''' rounding apply before it reaches InsertIncidencia or UpdateIncidencia.
    ''' </summary>
    Protected _total As Double = 0
    Private _exento As Double = 0
    ''' <summary>
    ''' Rounded by its setter, but no method in this class sends it to the database.
    ''' </summary>
    Private _gravado As Double = 0
    ''' <summary>
    ''' The only amount field with no rounding. No procedure call in this class reads or writes it.
    ''' </summary>
    Protected _saldo As Double = 0
    Protected _tipo As String = ""
    Private _capturado As Boolean = False
    Private _ordenInsert As Integer = 0
    Private _frecuencia As String = ""
    Private _reglamento As Integer = 0
    ''' <summary>
    ''' Defaults to True for a new instance. GetCatalogoConceptos replaces it with the row's
    ''' totaliza value.
    ''' </summary>
    Private _totaliza As Boolean = True
    ''' <summary>
    ''' Defaults to True. GetCatalogoConceptos overwrites it from the impresion column.
    ''' </summary>
    Private _impresion As Boolean = True
    ''' <summary>
    ''' Filled from maneja_saldo by GetCatalogoConceptos, where a null value gives False.
    ''' </summary>
    Private _is_manejaSaldo As Boolean = False
    Private _is_restaSaldo As Boolean = False
    Private _texto_cap1 As String
    Private _texto_cap2 As String
    Private _texto_cap3 As String
    Private _Estado As String
    Private _seImprime As String
    Private _CtaCredito As String
    Private _CtaCargo As String
    Private _ExPesos As Double
    Private _ExSM As Double
    ''' <summary>
    ''' Variabilidad, Finiquitos, Saldos, Resta and SeTotaliza are sent to the catalog insert as
    ''' they stand, without Trim.
    ''' </summary>
    Private _Variabilidad As String
    Private _Finiquitos As String
    Private _Saldos As String
    Private _Resta As String
    Private _SeTotaliza As String
    Private _AplicaFiniquito As Integer
    Private _MELRETIXRenglon As Integer
    Private _MELRETIXRubro As String
    Private _EGPGrupo As Integer
    ''' <summary>
    ''' These string fields have no initializer and start as Nothing.
    ''' InsertCatalogoConceptosByConcepto calls Trim on most of them, so they must be assigned
    ''' before an insert.
    ''' </summary>
    Private _GastosAusentismo As String
    Private _AplicaPSN As String
    Private _AplicaIETU As String
    Private _RefCruzada As String
    Private _CapturasCeros As String
    Private _ReferenciaSAT As String
    Private _AplicaPoliza As String
    Private _AplicaNomina As String
    Private _ExentoUMA As String
    Private _AplicaPtu As String
    Private _AplicaAguinaldo As String
    Private _AplicaFondoAhorro As String
    Private _AplicaEspecial As String
    Private _AplicaContingencia As String
    Private _AplicaEspecial2 As String
    Private _CriterioCalculo As String
    Private _Rec_NOM As String
    Private _Rec_PA As String
    Private _Rec_SIN As String
    Private _Categoria As String
    Private _AplicaDepto As String
    Private _Auxiliar1 As String
    Private _Auxiliar2 As String
    Private _Desglozar As String
    Private _ClaseCon As String
    Private _PS_Fiscal As String
    Private _AplicaUma As String
    Protected _Topecap1 As Double
    Protected _Topecap2 As Double
    Protected _Topecap3 As Double
    Private _Segmento_Finiquito As Integer
    Private _refneg As String
    Private _Atnom As String
    Private _Atfin As String

    Public Property Atfin As String
        Get
            Return _Atfin
        End Get
        Set(value As String)
            _Atfin = value
        End Set
    End Property

    Public Property Atnom As String
        Get
            Return _Atnom
        End Get
        Set(value As String)
            _Atnom = value
        End Set
    End Property

    Public Property ExentoUMA As String
        Get
            Return _ExentoUMA
        End Get
        Set(value As String)
            _ExentoUMA = value
        End Set
    End Property

    ''' <summary>
    ''' EXENTO_UMA del catálogo ('SI' / 'NO') como lo leen las fórmulas de 002: True cuando el exento
    ''' se topa en UMA y no en salario mínimo.
    ''' </summary>
    Public ReadOnly Property Exento_UMA As Boolean
        Get
            ' VB's Trim turns an unassigned Nothing into an empty string, so an unset field reads
            ' as False rather than raising. " si " reads as True because of the trim and the
            ' case-insensitive compare.
            Return String.Equals(Trim(_ExentoUMA), "SI", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' Backed by _refneg, which the catalog insert trims.
    ''' </summary>
    Public Property RefNeg As String
        Get
            Return _refneg
        End Get
        Set(value As String)
            _refneg = value
        End Set
    End Property

    Public Property Segmento_Finiquito As Integer
        Get
            Return _Segmento_Finiquito
        End Get
        Set(value As Integer)
            _Segmento_Finiquito = value
        End Set
    End Property

    Public Property AplicaUMA As String
        Get
            Return _AplicaUma
        End Get
        Set(value As String)
            _AplicaUma = value
        End Set
    End Property

    Public Property PS_Fiscal As String
        Get
            Return _PS_Fiscal
        End Get
        Set(value As String)
            _PS_Fiscal = value
        End Set
    End Property

    Public Property ClaseCon As String
        Get
            Return _ClaseCon
        End Get
        Set(value As String)
            _ClaseCon = value
        End Set
    End Property

    Public Property Desglozar As String
        Get
            Return _Desglozar
        End Get
        Set(value As String)
            _Desglozar = value
        End Set
    End Property

    Public Property Auxiliar2 As String
        Get
            Return _Auxiliar2
        End Get
        Set(value As String)
            _Auxiliar2 = value
        End Set
    End Property

    Public Property Auxiliar1 As String
        Get
            Return _Auxiliar1
        End Get
        Set(value As String)
            _Auxiliar1 = value
        End Set
    End Property

    Public Property AplicaDepto As String
        Get
            Return _AplicaDepto
        End Get
        Set(value As String)
            _AplicaDepto = value
        End Set
    End Property

    Public Property Categoria As String
        Get
            Return _Categoria
        End Get
        Set(value As String)
            _Categoria = value
        End Set
    End Property

    Public Property Rec_SIN As String
        Get
            Return _Rec_SIN
        End Get
        Set(value As String)
            _Rec_SIN = value
        End Set
    End Property

    Public Property Rec_PA As String
        Get
            Return _Rec_PA
        End Get
        Set(value As String)
            _Rec_PA = value
        End Set
    End Property

    Public Property Rec_NOM As String
        Get
            Return _Rec_NOM
        End Get
        Set(value As String)
            _Rec_NOM = value
        End Set
    End Property

    Public Property CriterioCalculo As String
        Get
            Return _CriterioCalculo
        End Get
        Set(value As String)
            _CriterioCalculo = value
        End Set
    End Property

    Public Property AplicaEspecial As String
        Get
            Return _AplicaEspecial
        End Get
        Set(value As String)
            _AplicaEspecial = value
        End Set
    End Property

    Public Property AplicaEspecial2 As String
        Get
            Return _AplicaEspecial2
        End Get
        Set(value As String)
            _AplicaEspecial2 = value
        End Set
    End Property

    Public Property AplicaContingencia As String
        Get
            Return _AplicaContingencia
        End Get
        Set(value As String)
            _AplicaContingencia = value
        End Set
    End Property

    Public Property AplicaFondoAhorro As String
        Get
            Return _AplicaFondoAhorro
        End Get
        Set(value As String)
            _AplicaFondoAhorro = value
        End Set
    End Property

    Public Property AplicaAguinaldo As String
        Get
            Return _AplicaAguinaldo
        End Get
        Set(value As String)
            _AplicaAguinaldo = value
        End Set
    End Property

    Public Property AplicaPtu As String
        Get
            Return _AplicaPtu
        End Get
        Set(value As String)
            _AplicaPtu = value
        End Set
    End Property

    Public Property AplicaNomina As String
        Get
            Return _AplicaNomina
        End Get
        Set(value As String)
            _AplicaNomina = value
        End Set
    End Property

    Public Property AplicaPoliza As String
        Get
            Return _AplicaPoliza
        End Get
        Set(value As String)
            _AplicaPoliza = value
        End Set
    End Property

    ''' <summary>
    ''' Held only in memory. No procedure here reads or writes it.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Public Property ReferenciaSAT() As String
        Get
            Return _ReferenciaSAT
        End Get
        Set(ByVal Value As String)
            _ReferenciaSAT = Value
        End Set
    End Property

    Public Property CapturasCeros() As String
        Get
            Return _CapturasCeros
        End Get
        Set(ByVal Value As String)
            _CapturasCeros = Value
        End Set
    End Property

    Public Property RefCruzada() As String
        Get
            Return _RefCruzada
        End Get
        Set(ByVal Value As String)
            _RefCruzada = Value
        End Set
    End Property

    Public Property AplicaPSN() As String
        Get
            Return _AplicaPSN
        End Get
        Set(ByVal Value As String)
            _AplicaPSN = Value
        End Set
    End Property

    Public Property AplicaIETU() As String
        Get
            Return _AplicaIETU
        End Get
        Set(ByVal Value As String)
            _AplicaIETU = Value
        End Set
    End Property

    Public Property GastosAusentismo() As String
        Get
            Return _GastosAusentismo
        End Get
        Set(ByVal Value As String)
            _GastosAusentismo = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the key untrimmed. Overlay lookups in this class trim incoming database
    ''' keys, so a padded key set here may fail to match them.
    ''' </summary>
    Public Property Clave() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _descripcion
        End Get
        Set(ByVal Value As String)
            _descripcion = Value
        End Set
    End Property

    Public Property Cap1() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            ' All capture and amount setters round to two decimals with Math.Round's default
            ' to-even midpoint rule. For example, 12.3449 becomes 12.34 and 12.346 becomes 12.35.
            ' Saldo is stored unrounded.
            _cap1 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Cap2() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Cap3() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Cap4() As Double
        Get
            Return _cap4
        End Get
        Set(ByVal Value As Double)
            _cap4 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Total() As Double
        Get
            ' A 0 read here can mean either that no amount was set or that the vigente rule in the
            ' setter forced it to 0.
            Return _total
        End Get
        Set(ByVal Value As Double)
            ' Regla del cálculo (CLS_CONCEPTO.2.vb): un concepto que el cargador marcó no vigente guarda 0.
            If _is_vigente.HasValue AndAlso Not _is_vigente.Value Then Value = 0
            _total = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' The value is read back exactly as the setter trimmed it. GetCatalogoConceptos fills it from
    ''' concepto_pdc.
    ''' </summary>
    Public Property TipoConcepto() As String
        Get
            Return _tipo
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed, so "P  " is stored as "P". Assigning Nothing raises
            ' NullReferenceException.
            _tipo = Value.Trim()
        End Set
    End Property

    Public Property Exento() As Double
        Get
            ' Filled only by callers, because both overlay loaders leave it at the catalog's 0.
            Return _exento
        End Get
        Set(ByVal Value As Double)
            _exento = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Gravado() As Double
        Get
            ' Rounded like Exento, but it stays local to the instance.
            Return _gravado
        End Get
        Set(ByVal Value As Double)
            _gravado = Math.Round(Value, 2)
        End Set
    End Property

    Public Property Saldo() As Double
        Get
            ' May carry more than two decimals, because its setter stores the value unrounded.
            Return _saldo
        End Get
        Set(ByVal Value As Double)
            _saldo = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from maneja_saldo by GetCatalogoConceptos. No database method here sends it.
    ''' </summary>
    Public Property IsManejaSaldo() As Boolean
        Get
            Return _is_manejaSaldo
        End Get
        Set(ByVal Value As Boolean)
            _is_manejaSaldo = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from resta_saldo. A null value yields True, not the field's default of False.
    ''' </summary>
    Public Property IsRestaSaldo() As Boolean
        Get
            Return _is_restaSaldo
        End Get
        Set(ByVal Value As Boolean)
            _is_restaSaldo = Value
        End Set
    End Property

    Public Property Orden() As Integer
        Get
            Return _ordenInsert
        End Get
        Set(ByVal Value As Integer)
            _ordenInsert = Value
        End Set
    End Property

    Public Property Capturado() As Boolean
        Get
            Return _capturado
        End Get
        Set(ByVal Value As Boolean)
            _capturado = Value
        End Set
    End Property

    Public Property Frecuencia() As String
        Get
            Return _frecuencia
        End Get
        Set(ByVal Value As String)
            _frecuencia = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from reglamento with null treated as 0. For example, a stored 3 becomes 3 and a null
    ''' becomes 0.
    ''' </summary>
    Public Property Reglamento() As Integer
        Get
            Return _reglamento
        End Get
        Set(ByVal Value As Integer)
            _reglamento = Value
        End Set
    End Property

    ''' <summary>
    ''' The Boolean flag is filled by GetCatalogoConceptos but is not used by the insert.
    ''' </summary>
    Public Property Impresion() As Boolean
        Get
            Return _impresion
        End Get
        Set(ByVal Value As Boolean)
            _impresion = Value
        End Set
    End Property

    ''' <summary>
    ''' As with Impresion, this Boolean is filled by the catalog loader and is not read by the
    ''' insert.
    ''' </summary>
    Public Property Totaliza() As Boolean
        Get
            Return _totaliza
        End Get
        Set(ByVal Value As Boolean)
            _totaliza = Value
        End Set
    End Property

    ''' <summary>
    ''' Dias is the same storage as Cap1, so setting either one changes both. A row loaded into Cap1
    ''' can be read back as Dias.
    ''' </summary>
    Public Property Dias() As Double
        Get
            ' Returns whatever Cap1 holds, including values loaded through the overlay methods.
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            _cap1 = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' Horas is the same storage as Cap2, so setting either one changes both.
    ''' </summary>
    Public Property Horas() As Double
        Get
            ' Returns the value loaded into Cap2 from the cap2 column.
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' Monto is the same storage as Cap3, so setting either one changes both.
    ''' </summary>
    Public Property Monto() As Double
        Get
            ' Returns the value of Cap3, which the overlay methods fill from cap3.
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' Porcentaje is the same storage as Cap4, so setting either one changes both.
    ''' </summary>
    Public Property Porcentaje() As Double
        Get
            ' Because the overlay methods leave Cap4 at 0, this reads 0 after
            ' GetConceptosByTrabajador.
            Return _cap4
        End Get
        Set(ByVal Value As Double)
            _cap4 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property texto_cap1() As String
        Get
            Return _texto_cap1
        End Get
        Set(ByVal Value As String)
            _texto_cap1 = Value
        End Set
    End Property

    Public Property texto_cap2() As String
        Get
            Return _texto_cap2
        End Get
        Set(ByVal Value As String)
            _texto_cap2 = Value
        End Set
    End Property

    Public Property texto_cap3() As String
        Get
            Return _texto_cap3
        End Get
        Set(ByVal Value As String)
            _texto_cap3 = Value
        End Set
    End Property

    Public Property Estado() As String
        Get
            Return _Estado
        End Get
        Set(ByVal Value As String)
            _Estado = Value
        End Set
    End Property

    ''' <summary>
    ''' The catalog insert reads this string, not the Boolean Impresion.
    ''' </summary>
    Public Property seImprime() As String
        Get
            Return _seImprime
        End Get
        Set(ByVal Value As String)
            _seImprime = Value
        End Set
    End Property

    Public Property CtaCredito() As String
        Get
            Return _CtaCredito
        End Get
        Set(ByVal Value As String)
            _CtaCredito = Value
        End Set
    End Property

    Public Property CtaCargo() As String
        Get
            Return _CtaCargo
        End Get
        Set(ByVal Value As String)
            _CtaCargo = Value
        End Set
    End Property

    Public Property Variabilidad() As String
        Get
            Return _Variabilidad
        End Get
        Set(ByVal Value As String)
            _Variabilidad = Value
        End Set
    End Property

    Public Property Finiquitos() As String
        Get
            Return _Finiquitos
        End Get
        Set(ByVal Value As String)
            _Finiquitos = Value
        End Set
    End Property

    Public Property Saldos() As String
        Get
            Return _Saldos
        End Get
        Set(ByVal Value As String)
            _Saldos = Value
        End Set
    End Property

    Public Property Resta() As String
        Get
            Return _Resta
        End Get
        Set(ByVal Value As String)
            _Resta = Value
        End Set
    End Property

    Public Property SeTotaliza() As String
        Get
            Return _SeTotaliza
        End Get
        Set(ByVal Value As String)
            _SeTotaliza = Value
        End Set
    End Property

    ''' <summary>
    ''' Rounded on set, so 10.005 is stored as 10 under the to-even rule, because the binary double
    ''' lies just below the midpoint.
    ''' </summary>
    Public Property ExPesos() As Double
        Get
            Return _ExPesos
        End Get
        Set(ByVal Value As Double)
            _ExPesos = Math.Round(Value, 2)
        End Set
    End Property

    Public Property ExSM() As Double
        Get
            Return _ExSM
        End Get
        Set(ByVal Value As Double)
            _ExSM = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' Sent as an int parameter, so the procedure receives a whole number.
    ''' </summary>
    Public Property AplicaFiniquito() As Integer
        Get
            Return _AplicaFiniquito
        End Get
        Set(ByVal Value As Integer)
            _AplicaFiniquito = Value
        End Set
    End Property

    Public Property MELRETIXRenglon() As Integer
        Get
            Return _MELRETIXRenglon
        End Get
        Set(ByVal Value As Integer)
            _MELRETIXRenglon = Value
        End Set
    End Property

    Public Property MELRETIXRubro() As String
        Get
            Return _MELRETIXRubro
        End Get
        Set(ByVal Value As String)
            _MELRETIXRubro = Value
        End Set
    End Property

    Public Property EGPGrupo() As Integer
        Get
            Return _EGPGrupo
        End Get
        Set(ByVal Value As Integer)
            _EGPGrupo = Value
        End Set
    End Property

    ''' <summary>
    ''' Rounded to two decimals on set, like the captures.
    ''' </summary>
    Public Property TopeCap1() As Double
        Get
            Return _Topecap1
        End Get
        Set(ByVal Value As Double)
            _Topecap1 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property TopeCap2() As Double
        Get
            Return _Topecap2
        End Get
        Set(ByVal Value As Double)
            _Topecap2 = Math.Round(Value, 2)
        End Set
    End Property

    Public Property TopeCap3() As Double
        Get
            Return _Topecap3
        End Get
        Set(ByVal Value As Double)
            _Topecap3 = Math.Round(Value, 2)
        End Set
    End Property

    ''' <summary>
    ''' Builds an instance from the field initializers only. It does no database work, and
    ''' unassigned string fields stay Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Runs the reference-update procedure with no parameters and reports only whether it ran,
    ''' through the 0 result or the message.
    ''' </summary>
    Public Shared Function ActualizaReferenciaMELRETIX_() As Integer
        ' Declared with no value so the Finally block can reach all three objects whether or not
        ' the Try body got far enough to create them.
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            ' Every method uses this same connection string, so all of them run against one
            ' database.
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours per call (30000 /
            ' 3600). The same value is used by every method in this class.
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CATALOGOS_ActualizaReferenciaMELRETIX_"
            ' Fill is used only to run the procedure, and the returned rows are not read. The
            ' function returns 0 on success, and also after an error, once the message has been
            ' shown.
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return 0
        Catch ex As Exception
            MessageBox.Show("ActualizaReferenciaMELRETIX_ : " & ex.Message)
        Finally
            ' The connection is closed and then disposed, and the command and adapter are disposed
            ' only when they were created.
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds a concept collection with one object per catalog row, carrying its definition flags
    ''' and zero captures. The overlay methods use it as their base.
    ''' </summary>
    Public Shared Function GetCatalogoConceptos() As CLS_COLLECTION_CONCEPTOS
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            ' This connection is separate from any a caller may hold. The overlay methods call
            ' this function while their own connection is still open.
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptos_"
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            ' Fill opens nothing new here, because the connection is already open, and it leaves
            ' the connection open for the Finally block to close.
            oAdapter.Fill(dtConsulta)

            ' When the procedure returns no rows, the function result is never assigned, so the
            ' caller gets Nothing rather than an empty collection. If a row fails partway through,
            ' the message is shown and the caller gets the collection filled up to that row.
            If Not dtConsulta Is Nothing Then
                If dtConsulta.Rows.Count > 0 Then
                    GetCatalogoConceptos = New CLS_COLLECTION_CONCEPTOS
                    ' Every catalog concept starts with zero captures and total, so a caller can
                    ' overlay an employee's values onto a complete list.
                    Dim oDataRow As DataRow
                    For Each oDataRow In dtConsulta.Rows
                        Dim oConceptoNomina As New CLS_CONCEPTO()
                        With oConceptoNomina
                            ' Stored without trimming, so the key keeps whatever padding the
                            ' column returns.
                            .Clave = oDataRow("CLAVE_CONCEPTO")
                            .Descripcion = oDataRow("descripcion")
                            .Cap1 = 0
                            .Cap2 = 0
                            .Cap3 = 0
                            .Cap4 = 0
                            .Total = 0
                            ' The TipoConcepto setter trims this value. A null concepto_pdc would
                            ' fail the conversion before reaching the setter.
                            .TipoConcepto = oDataRow("concepto_pdc")
                            ' ordeninsert, totaliza and impresion are converted implicitly from
                            ' the row's Object. A DBNull in any of them raises, which ends the
                            ' loop and triggers the message.
                            .Orden = oDataRow("ordeninsert")
                            .Totaliza = oDataRow("totaliza")
                            .Impresion = oDataRow("impresion")
                            ' IIf evaluates both branches. This works because reading a DBNull
                            ' cell does not throw. A null reglamento becomes 0 and a null
                            ' maneja_saldo becomes False. A null resta_saldo becomes True, which
                            ' differs from the field's own default of False.
                            .Reglamento = IIf(Not IsDBNull(oDataRow("reglamento")), oDataRow("reglamento"), 0)
                            .IsManejaSaldo = IIf(Not IsDBNull(oDataRow("maneja_saldo")), oDataRow("maneja_saldo"), False)
                            .IsRestaSaldo = IIf(Not IsDBNull(oDataRow("resta_saldo")), oDataRow("resta_saldo"), True)
                        End With
                        ' Each concept is added in the order the procedure returns its rows.
                        GetCatalogoConceptos.Add(oConceptoNomina)
                    Next
                End If
            End If

        Catch ex As Exception
            ' The message prefix carries a trailing underscore that the function name lacks.
            MessageBox.Show("GetCatalogoConceptos_ : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the full catalog with one employee's captured incidences laid over it, so every
    ''' catalog concept is present and those without an incidence read 0.
    ''' </summary>
    Public Shared Function GetConceptosByTrabajador(ByVal ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAL_GetIncidenciasByTrabajador_"
            ' The employee key is sent untrimmed.
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            ' The incidence rows are fetched before the catalog is built, so two connections are
            ' open during the next call.
            oAdapter.Fill(dtConsulta)

            ' The full catalog is loaded first, so concepts the employee has no incidence for
            ' remain in the result with zero values.
            Dim oTrax As CLS_COLLECTION_CONCEPTOS
            Dim oRow As DataRow
            Dim strConcepto As String
            ' If the catalog call fails it returns Nothing, and setting ClaveTrabajador on Nothing
            ' raises here, which leads to the message and a Nothing result.
            oTrax = GetCatalogoConceptos()
            ' Records the employee on the collection so later code can tell whose values it holds.
            oTrax.ClaveTrabajador = ClaveTrabajador
            If Not dtConsulta Is Nothing Then
                For Each oRow In dtConsulta.Rows
                    ' The key is trimmed before the lookup, so padded values from the database
                    ' match catalog keys. For example, "P001  " becomes "P001".
                    strConcepto = Trim(oRow("CLAVE_CONCEPTO"))
                    ' Item is looked up by the trimmed concept key. A row whose key is not in the
                    ' catalog depends on Item's own behavior for a missing key.
                    With oTrax.Item(strConcepto)
                        ' Only cap1, cap2, cap3 and total are overlaid. Cap4 and Exento keep the
                        ' catalog's 0. Each value passes through its setter, so it is rounded to
                        ' two decimals.
                        .Cap1 = IIf(Not IsDBNull(oRow("cap1")), oRow("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(oRow("cap2")), oRow("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(oRow("cap3")), oRow("cap3"), 0)
                        ' Total goes through its setter, so a concept that the loader marked not
                        ' vigente keeps 0 even when the row has an amount.
                        .Total = IIf(Not IsDBNull(oRow("total")), oRow("total"), 0)
                    End With
                Next
            End If
            ' On any error this shows a message and returns Nothing. This includes an empty
            ' catalog, because oTrax is then Nothing. Callers must check for Nothing.
            Return oTrax

        Catch ex As Exception
            MessageBox.Show("GetConceptosByTrabajador : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the catalog and overlays one employee's calculated payroll, with the same shape and
    ''' Nothing-on-failure rules as GetConceptosByTrabajador.
    ''' </summary>
    Public Shared Function GetNominaByTrabajador(ByVal ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_GRL_GetTrabajadorNominaCalculada_"
            ' Sent untrimmed, the same as in GetConceptosByTrabajador.
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Dim oTrax As CLS_COLLECTION_CONCEPTOS
            Dim oRow As DataRow
            Dim strConcepto As String
            ' Loaded after the payroll rows, so the catalog's own connection opens while this one
            ' is still open.
            oTrax = GetCatalogoConceptos()
            oTrax.ClaveTrabajador = ClaveTrabajador
            If Not dtConsulta Is Nothing Then
                For Each oRow In dtConsulta.Rows
                    ' This is the same overlay as GetConceptosByTrabajador, but the values come
                    ' from the calculated payroll instead of captured incidences.
                    strConcepto = Trim(oRow("CLAVE_CONCEPTO"))
                    ' A concept that appears twice in the payroll rows is overwritten by the later
                    ' row, because each pass assigns its values again.
                    With oTrax.Item(strConcepto)
                        .Cap1 = IIf(Not IsDBNull(oRow("cap1")), oRow("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(oRow("cap2")), oRow("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(oRow("cap3")), oRow("cap3"), 0)
                        .Total = IIf(Not IsDBNull(oRow("total")), oRow("total"), 0)
                    End With
                Next
            End If
            ' As in GetConceptosByTrabajador, any error shows a message and returns Nothing.
            Return oTrax

        Catch ex As Exception
            MessageBox.Show("GetNominaByTrabajador : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the detailed calculated payroll rows as a plain table. After an error, the message
    ''' is shown and Nothing is returned.
    ''' </summary>
    Public Shared Function GetNominaByTrabajador2(ByVal ClaveTrabajador As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_GRL_GetTrabajadorNominaCalculadaDetallada_"
            ' The employee key is passed exactly as given.
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("GetNominaByTrabajador2 : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' All three keys are trimmed before they are sent.
    ''' </summary>
    Public Shared Function GetNominaByTrabajador3(ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal ClaveTrabajador As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_GRL_GetTrabajadorNominaCalculadaDetallada3_"
            ' Trim is called on each argument, so passing Nothing for any of the three raises and
            ' leads to the message.
            oComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            oComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("GetNominaByTrabajador3 : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the catalog definition rows for one concept key as a plain table.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosByConcepto(ByVal ClaveConcepto As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosByConcepto_"
            ' The key is upper-cased and trimmed, so " p001 " is sent as "P001".
            oComm.Parameters.Add("@CLAVE_CONCEPTO", ClaveConcepto.ToUpper.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            ' An unknown key gives whatever the procedure returns, usually an empty table. Callers
            ' should check Rows.Count.
            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosByConcepto : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns every catalog concept as a raw table from the alternate procedure.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosTodos() As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            ' This uses the "2_" variant of the catalog procedure, not the one behind
            ' GetCatalogoConceptos and GetCatalogoConceptosTabla.
            oComm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptos2_"
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosTodos : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the confronta concept list as a raw table. The procedure takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosNorberia() As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_GetConceptosConfrontaNorberia_"
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("GetCatalogoConceptosNorberia : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Both filter values are trimmed, so neither may be Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosNorberiaByTipo(ByVal Tipo As String, ByVal TipoCon As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            ' Filters the confronta list by two type codes.
            oComm.CommandText = "sp_GetConceptosConfrontaNorberiaByTipo_"
            ' Trim removes padding, so " A " is sent as "A".
            oComm.Parameters.Add("@TIPO", Tipo.Trim)
            oComm.Parameters.Add("@TIPOCON", TipoCon.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("GetCatalogoConceptosNorberiaByTipo : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw catalog table for callers that bind it directly rather than using concept
    ''' objects.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosTabla() As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            ' This calls the same procedure as GetCatalogoConceptos but returns the raw table
            ' without building concept objects.
            oComm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptos_"
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosTabla : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' All three keys are trimmed before they are sent, so none may be Nothing.
    ''' </summary>
    Public Shared Function GetCapturasNomina(ByVal cveemp As String, ByVal cvecon As String, ByVal cveper As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAP_GetCapturasNomina_"
            ' The parameter order is company, concept, period, which differs from the by-employee
            ' variant below.
            oComm.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            oComm.Parameters.Add("@CLAVE_CONCEPTO", cvecon.Trim)
            oComm.Parameters.Add("@CLAVE_PERIODO", cveper.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCapturasNomina : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns one employee's captures for a company and period. All three keys are trimmed, so
    ''' none may be Nothing.
    ''' </summary>
    Public Shared Function GetCapturasNominaByTrabajador(ByVal cveemp As String, ByVal cveper As String, ByVal cvetra As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAP_GetCapturasNominaByTrabajador_"
            ' The keys here come in the order company, period, employee, not the order used by
            ' GetCapturasNomina.
            oComm.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            oComm.Parameters.Add("@CLAVE_PERIODO", cveper.Trim)
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", cvetra.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCapturasNominaByTrabajador : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the loan concept catalog as a plain table. The procedure takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosPrestamosTabla() As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosPrestamos_"
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosPrestamosTabla : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The employee key is trimmed and must not be Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosPrestamosTablaByTrabajador(ByVal ClaveTrab As String) As DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosPrestamosByTrabajador_"
            ' Padding is removed, so "  00123" is sent as "00123".
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrab.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)

            Return dtConsulta

        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTO.GetCatalogoConceptosPrestamosTablaByTrabajador : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            dtConsulta.Dispose()
            If oAdapter IsNot Nothing Then oAdapter.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the concept definition from this instance's fields and returns the first column of
    ''' the procedure's first row as an Integer. If the procedure produces no result set,
    ''' ExecuteScalar gives Nothing, which becomes 0. After an error the message is shown and 0 is
    ''' returned.
    ''' </summary>
    Public Function InsertCatalogoConceptosByConcepto() As Integer
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim iId As Integer
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CATALOGOS_InsertCatalogoConceptosByConcepto_"
            ' The user is recorded by initials, as in the incidence inserts.
            oComm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' The key is sent as stored. Callers that need a trimmed key must trim it before
            ' setting Clave.
            oComm.Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
            oComm.Parameters.Add("@DESCRIPCION", _descripcion)
            ' These @CAP1 to @CAP3 parameters take the caption texts texto_cap1 to texto_cap3, not
            ' the numeric Cap1 to Cap3 values.
            oComm.Parameters.Add("@CAP1", _texto_cap1)
            oComm.Parameters.Add("@CAP2", _texto_cap2)
            oComm.Parameters.Add("@CAP3", _texto_cap3)
            ' The TipoConcepto setter has already trimmed this value.
            oComm.Parameters.Add("@TIPO", _tipo)
            oComm.Parameters.Add("@VIGENTE", _Estado)
            oComm.Parameters.Add("@FRECUENCIA", _frecuencia)
            ' @IMPRESION takes the string seImprime, not the Boolean Impresion. @CALCULOISR takes
            ' Reglamento.
            oComm.Parameters.Add("@IMPRESION", _seImprime)
            ' Reglamento is an Integer, so this goes as int.
            oComm.Parameters.Add("@CALCULOISR", _reglamento)
            oComm.Parameters.Add("@CTACREDITO", _CtaCredito)
            oComm.Parameters.Add("@CTACARGO", _CtaCargo)
            ' ExPesos and ExSM are already rounded to two decimals by their setters.
            oComm.Parameters.Add("@EXPESOS", _ExPesos)
            oComm.Parameters.Add("@EXSM", _ExSM)
            oComm.Parameters.Add("@ORDEN", _ordenInsert)
            oComm.Parameters.Add("@VARIABILIDAD", _Variabilidad)
            oComm.Parameters.Add("@FINIQUITOS", _Finiquitos)
            oComm.Parameters.Add("@SALDOS", _Saldos)
            oComm.Parameters.Add("@RESTA", _Resta)
            ' @TOTALISA takes the string SeTotaliza, not the Boolean Totaliza.
            oComm.Parameters.Add("@TOTALISA", _SeTotaliza)
            oComm.Parameters.Add("@APLICAFINIQUITO", _AplicaFiniquito)
            oComm.Parameters.Add("@RENGLONDEM", _MELRETIXRenglon)
            oComm.Parameters.Add("@RUBRODEM", _MELRETIXRubro)
            ' Up to here, Nothing values are passed to the command without Trim and do not raise
            ' in this method.
            oComm.Parameters.Add("@EGPGrupo", _EGPGrupo)
            ' From here on, most string fields are trimmed. A field that was never assigned is
            ' Nothing, and Trim on Nothing raises NullReferenceException, which ends the insert
            ' with a message. Every field read here with .Trim must be set before this call.
            oComm.Parameters.Add("@GTOAUSE", _GastosAusentismo.Trim)
            oComm.Parameters.Add("@APLICAPSN", _AplicaPSN.Trim)
            oComm.Parameters.Add("@APLICAIETU", _AplicaIETU.Trim)
            oComm.Parameters.Add("@REFCRUZADA", _RefCruzada.Trim)
            oComm.Parameters.Add("@CAPTURASCEROS", _CapturasCeros.Trim)
            oComm.Parameters.Add("@REFERENCIA_SAT", _ReferenciaSAT.Trim)
            oComm.Parameters.Add("@APLICAPOLIZA", _AplicaPoliza.Trim)
            oComm.Parameters.Add("@APLICANOMINA", _AplicaNomina.Trim)
            oComm.Parameters.Add("@APLICAPTU", _AplicaPtu.Trim)
            oComm.Parameters.Add("@APLICAAGUINALDO", _AplicaAguinaldo.Trim)
            oComm.Parameters.Add("@APLICAFONDOAHORRO", _AplicaFondoAhorro.Trim)
            oComm.Parameters.Add("@APLICAESPECIAL", _AplicaEspecial.Trim)
            oComm.Parameters.Add("@CRITERIOCALCULO", _CriterioCalculo.Trim)
            oComm.Parameters.Add("@REC_NOM", _Rec_NOM.Trim)
            oComm.Parameters.Add("@REC_PA", _Rec_PA.Trim)
            oComm.Parameters.Add("@REC_SIN", _Rec_SIN.Trim)
            oComm.Parameters.Add("@CATEGORIA", _Categoria.Trim)
            oComm.Parameters.Add("@APLICADEPTO", _AplicaDepto.Trim)
            oComm.Parameters.Add("@AUXILIAR1", _Auxiliar1.Trim)
            oComm.Parameters.Add("@AUXILIAR2", _Auxiliar2.Trim)
            oComm.Parameters.Add("@DESGLOZAR", _Desglozar.Trim)
            oComm.Parameters.Add("@CLASECON", _ClaseCon.Trim)
            oComm.Parameters.Add("@PSFISCAL", _PS_Fiscal.Trim)
            oComm.Parameters.Add("@APLICAUMA", _AplicaUma.Trim)
            ' The caps were rounded on set, so a TopeCap1 of 99.999 is sent as 100.
            oComm.Parameters.Add("@TOPECAP1", _Topecap1)
            oComm.Parameters.Add("@TOPECAP2", _Topecap2)
            oComm.Parameters.Add("@TOPECAP3", _Topecap3)
            oComm.Parameters.Add("@SEGMENTO_FINIQUITO", _Segmento_Finiquito)
            oComm.Parameters.Add("@REF_NEG", _refneg.Trim)
            oComm.Parameters.Add("@EXENTOUMA", _ExentoUMA.Trim)
            oComm.Parameters.Add("@APLICACONT", _AplicaContingencia.Trim)
            oComm.Parameters.Add("@ESPECIAL2", _AplicaEspecial2.Trim)
            oComm.Parameters.Add("@ATNOM", _Atnom.Trim)
            oComm.Parameters.Add("@ATFIN", _Atfin.Trim)
            ' The parameter types are inferred from the .NET values. Integers go as int, Doubles
            ' as float and Strings as nvarchar.
            iId = oComm.ExecuteScalar
            ' The scalar is converted implicitly to Integer, so a decimal result such as 12.5
            ' becomes 12 under VB's to-even rounding.
            Return iId
        Catch ex As Exception
            MessageBox.Show("CLS_CONCEPTOS.InsertCatalogoConceptosByConcepto : " & ex.Message)
        Finally
            ' Only the connection and command exist in this method, so there is no adapter or
            ' table to release.
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Records this concept's captures for one employee. The captures are already rounded to two
    ''' decimals by their setters. Cap4 is not sent. The function returns the procedure's scalar
    ''' result, or 0 after an error.
    ''' </summary>
    Public Function InsertIncidencia(ByVal ClaveTrabajador As String) As Integer
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim iId As Integer
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAP_InsertIncidenciaConcepto_"
            ' The employee key is passed as given, without Trim, unlike the company and period
            ' keys in InsertIncidenciaPorEmpresa.
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            oComm.Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
            ' The captures go as float parameters with the two-decimal values their setters
            ' stored.
            oComm.Parameters.Add("@cap1", _cap1)
            oComm.Parameters.Add("@cap2", _cap2)
            oComm.Parameters.Add("@cap3", _cap3)
            ' Total already reflects the vigente rule, so a non-vigente concept is recorded with
            ' total 0.
            oComm.Parameters.Add("@total", _total)
            oComm.Parameters.Add("@exento", _exento)
            ' Capturado is a Boolean, so it is sent as a bit.
            oComm.Parameters.Add("@capturado", _capturado)
            ' The user is identified by initials here. DeleteIncidencia sends the trimmed login
            ' instead.
            oComm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            iId = oComm.ExecuteScalar

            Return iId

        Catch ex As Exception
            MessageBox.Show("InsertIncidencia : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Asks the database whether a concept key exists. The key is trimmed, so Nothing raises and
    ''' the message shows with a False result.
    ''' </summary>
    Public Shared Function ValidaExisteConcepto(ByVal ClaveConcepto As String) As Boolean
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim Existe As Boolean = False
        Dim oAdapter As SqlClient.SqlDataAdapter
        Dim dtConsulta As New DataTable
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CLS_CONCEPTOS_ExisteConcepto_"
            oComm.Parameters.Add("@CVECON ", ClaveConcepto.Trim)
            oAdapter = New SqlClient.SqlDataAdapter(oComm)
            oAdapter.Fill(dtConsulta)
            Dim oDataRow As DataRow
            If Not dtConsulta Is Nothing Then
                If dtConsulta.Rows.Count > 0 Then
                    ' Only the first row is read. If EXISTE comes back numeric, VB treats any
                    ' nonzero value such as 1 as True and 0 as False.
                    oDataRow = dtConsulta.Rows(0)
                    ' The EXISTE value from the first row decides the result. With no rows, the
                    ' result stays False.
                    Existe = oDataRow("EXISTE")
                End If
            End If
            Return Existe
        Catch ex As Exception
            MessageBox.Show("ValidaExisteConcepto : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' This is the same insert as InsertIncidencia, with the company and period keys added and
    ''' trimmed. The employee key is not trimmed.
    ''' </summary>
    Public Function InsertIncidenciaPorEmpresa(ByVal ClaveTrabajador As String, ByVal CveEmpresa As String, ByVal CvePeriodo As String) As Integer
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim iId As Integer

        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAP_InsertIncidenciaConceptoPorEmpresa_"
            ' The employee key is sent untrimmed, unlike the company and period keys further down.
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            oComm.Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
            oComm.Parameters.Add("@cap1", _cap1)
            oComm.Parameters.Add("@cap2", _cap2)
            oComm.Parameters.Add("@cap3", _cap3)
            oComm.Parameters.Add("@total", _total)
            oComm.Parameters.Add("@exento", _exento)
            oComm.Parameters.Add("@capturado", _capturado)
            oComm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' Trim makes both keys mandatory, because Nothing raises before the procedure runs.
            oComm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            oComm.Parameters.Add("@PERIODO", CvePeriodo.Trim)

            ' The scalar result is converted to Integer the same way as in InsertIncidencia.
            iId = oComm.ExecuteScalar

            Return iId

        Catch ex As Exception
            MessageBox.Show("InsertIncidenciaPorEmpresa : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Only the total and exempt amounts are sent, so the captures are not changed by this call.
    ''' The result is the affected-row count reported by SQL Server, which is -1 when the procedure
    ''' suppresses row counts.
    ''' </summary>
    Public Function UpdateIncidencia(ByVal ClaveTrabajador As String) As Integer
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim iRegs As Integer
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAL_SetConceptoTrabajador_"
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            oComm.Parameters.Add("@CLAVE_CONCEPTO", _CLAVE_CONCEPTO)
            ' Total has already been through its setter, so a non-vigente concept updates with 0.
            oComm.Parameters.Add("@total", _total)
            oComm.Parameters.Add("@exento", _exento)
            ' ExecuteNonQuery counts rows across every statement the procedure runs, so a count of
            ' 2 can mean two statements of one row each.
            iRegs = oComm.ExecuteNonQuery

            Return iRegs

        Catch ex As Exception
            MessageBox.Show("UpdateIncidencia : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' IdIncidencia is a Double, so it is sent as a float parameter. The user is sent as the
    ''' trimmed login, not the initials.
    ''' </summary>
    Public Function DeleteIncidencia(ByVal IdIncidencia As Double, ByVal Cveemp As String, ByVal Cvetra As String, ByVal Cvecon As String) As Integer
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim iRegs As Integer
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_CAP_DeleteIncidenciaConcepto_"
            ' Because the ID is a Double, whole-number IDs up to 2^53 pass unchanged as float.
            oComm.Parameters.Add("@ID_INCIDENCIA", IdIncidencia)
            ' The login is trimmed, so it must not be Nothing.
            oComm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            oComm.Parameters.Add("@CLAVE_EMPRESA", Cveemp.Trim)
            oComm.Parameters.Add("@CLAVE_TRABAJADOR", Cvetra.Trim)
            oComm.Parameters.Add("@CLAVE_CONCEPTO", Cvecon.Trim)
            ' Rows affected are counted into iRegs. A procedure that matches no row gives 0.
            iRegs = oComm.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("DeleteIncidencia : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Marks the incidence with this ID through the procedure. The ID is sent as a float.
    ''' </summary>
    Public Function ActualizaEstadoCalculadoByID(ByVal IdIncidencia As Double) As Integer
        Dim oConn As SqlClient.SqlConnection
        Dim oComm As SqlClient.SqlCommand
        Dim iRegs As Integer
        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            oComm = New SqlClient.SqlCommand
            oComm.Connection = oConn
            oComm.CommandTimeout = 30000
            oComm.CommandType = CommandType.StoredProcedure
            oComm.CommandText = "sp_GRL_ActualizaEstadoCalculadoByID_"
            ' The ID is sent as a float parameter named @ID, with no company or employee keys.
            oComm.Parameters.Add("@ID", IdIncidencia)
            ' The affected-row count goes to iRegs. The procedure alone decides what the state
            ' change is.
            iRegs = oComm.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteIncidencia : " & ex.Message)
        Finally
            oConn.Close()
            If oComm IsNot Nothing Then oComm.Dispose()
            oConn.Dispose()
        End Try
    End Function

End Class

End Namespace
