' Describes the eRecibos book and its RecibosTMP twin from one shared field table. Also holds the
' TipoNomina catalogue with a routine that seeds its two rows, a routine that creates or refreshes
' one saved query report, and a check that the system database answers. No type keeps state
' between calls. Every structure, SQL statement and report is built again on each call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>
    ''' El libro de los recibos por timbrar (eRecibos, tabla eRecibos): un renglón por concepto (percepción, deducción,
    ''' horas extra, incapacidad, otro pago, ...) con los datos del comprobante, del emisor y del trabajador repetidos, como
    ''' lo llenan los layouts (Interfaces) y lo leen NominaBLL y CLS_ReciboDAL; RecibosTMP tiene los mismos campos para
    ''' las importaciones en proceso.
    ''' </summary>
    Public Class ReciboDB
        ''' <summary>
        ''' Used as the book name and the header table name, and with "_DET" appended as the detail
        ''' table name.
        ''' </summary>
        Public Const BookName As String = "eRecibos"
        ''' <summary>
        ''' Gets the same columns as eRecibos because both structures pass the one Campos array.
        ''' </summary>
        Public Const BookNameTMP As String = "RecibosTMP"

        ''' <summary>
        ''' Each row is {field name, type, "E"}, where the type is TEXTO, FECHA or NUMERO. Flags
        ''' such as Procesado, IsCanceled and the Guardata and SAT markers are stored as NUMERO
        ''' rather than SINO. Adding, removing or renaming a field here changes both eRecibos and
        ''' RecibosTMP at once.
        ''' </summary>
        Private Shared ReadOnly Campos(,) As String = {
            {"ClaveNomina", "TEXTO", "E"}, {"TipoMovimiento", "TEXTO", "E"}, {"Serie", "TEXTO", "E"}, {"Folio", "TEXTO", "E"},
            {"Series_Folios", "TEXTO", "E"}, {"Sucursal", "TEXTO", "E"}, {"Moneda", "TEXTO", "E"}, {"NoControl", "TEXTO", "E"},
            {"MetodoPago", "TEXTO", "E"}, {"CondicionesDePago", "TEXTO", "E"}, {"FormaPago", "TEXTO", "E"}, {"RFC", "TEXTO", "E"},
            {"RazonSocial", "TEXTO", "E"}, {"Calle", "TEXTO", "E"}, {"NoExterior", "TEXTO", "E"}, {"NoInterior", "TEXTO", "E"},
            {"Referencia", "TEXTO", "E"}, {"Colonia", "TEXTO", "E"}, {"Localidad", "TEXTO", "E"}, {"Municipio", "TEXTO", "E"},
            {"Estado", "TEXTO", "E"}, {"Pais", "TEXTO", "E"}, {"CodigoPostal", "TEXTO", "E"}, {"Email", "TEXTO", "E"},
            {"ConceptoPago", "TEXTO", "E"}, {"TipoNomina", "TEXTO", "E"}, {"FechaPago", "FECHA", "E"}, {"FechaInicialPago", "FECHA", "E"},
            {"FechaFinalPago", "FECHA", "E"}, {"EmisorCurp", "TEXTO", "E"}, {"RegistroPatronal", "TEXTO", "E"}, {"RfcPatronOrigen", "TEXTO", "E"},
            {"OrigenRecurso", "TEXTO", "E"}, {"CURP", "TEXTO", "E"}, {"NumSeguridadSocial", "TEXTO", "E"}, {"FechaInicioRelLaboral", "FECHA", "E"},
            {"Antiguedad", "TEXTO", "E"}, {"TipoContrato", "TEXTO", "E"}, {"Sindicalizado", "TEXTO", "E"}, {"TipoJornada", "TEXTO", "E"},
            {"TipoRegimen", "TEXTO", "E"}, {"NumEmpleado", "TEXTO", "E"}, {"Departamento", "TEXTO", "E"}, {"Puesto", "TEXTO", "E"},
            {"RiesgoPuesto", "TEXTO", "E"}, {"PeriodicidadPago", "TEXTO", "E"}, {"Banco", "TEXTO", "E"}, {"CLABE", "TEXTO", "E"},
            {"CuentaBancaria", "TEXTO", "E"}, {"ClaveEntFed", "TEXTO", "E"}, {"SubRFCLabora", "TEXTO", "E"}, {"SubPorcentajeTiempo", "TEXTO", "E"},
            {"TipoPercepcion_Deduccion", "TEXTO", "E"}, {"Clave", "TEXTO", "E"}, {"Concepto", "TEXTO", "E"}, {"TipoHorasExtra", "TEXTO", "E"},
            {"TipoIncapacidad", "TEXTO", "E"}, {"TipoOtroPago", "TEXTO", "E"}, {"OtroPagoClave", "TEXTO", "E"}, {"OtroPagoConcepto", "TEXTO", "E"},
            {"TipoRelacion", "TEXTO", "E"}, {"UUID", "TEXTO", "E"}, {"ErrorMessage", "TEXTO", "E"}, {"espirit_empresa", "TEXTO", "E"},
            {"espirit_sucursal", "TEXTO", "E"}, {"espirit_periodo", "TEXTO", "E"}, {"espirit_tiponomina", "TEXTO", "E"}, {"EncObservaciones1", "TEXTO", "E"},
            {"EncObservaciones2", "TEXTO", "E"}, {"EncObservaciones3", "TEXTO", "E"}, {"EncObservaciones4", "TEXTO", "E"}, {"EncObservaciones5", "TEXTO", "E"},
            {"EncObservaciones6", "TEXTO", "E"}, {"EncObservaciones7", "TEXTO", "E"}, {"EncObservaciones8", "TEXTO", "E"}, {"EncObservaciones9", "TEXTO", "E"},
            {"EncObservaciones10", "TEXTO", "E"}, {"DetObservaciones1", "TEXTO", "E"}, {"DetObservaciones2", "TEXTO", "E"}, {"DetObservaciones3", "TEXTO", "E"},
            {"DetObservaciones4", "TEXTO", "E"}, {"DetObservaciones5", "TEXTO", "E"}, {"DetObservaciones6", "TEXTO", "E"}, {"DetObservaciones7", "TEXTO", "E"},
            {"DetObservaciones8", "TEXTO", "E"}, {"DetObservaciones9", "TEXTO", "E"}, {"DetObservaciones10", "TEXTO", "E"}, {"Subtotal", "NUMERO", "E"},
            {"IVAImporte", "NUMERO", "E"}, {"Total", "NUMERO", "E"}, {"TipodeCambio", "NUMERO", "E"}, {"NumDiasPagados", "NUMERO", "E"},
            {"ImporteGravado", "NUMERO", "E"}, {"ImporteExento", "NUMERO", "E"}, {"AccionValorMercado", "NUMERO", "E"}, {"AccionPrecioAlOtorgarse", "NUMERO", "E"},
            {"SalarioBaseCotApor", "NUMERO", "E"}, {"SalarioDiarioIntegrado", "NUMERO", "E"}, {"MontoRecursoPropio", "NUMERO", "E"}, {"SepTotalPagado", "NUMERO", "E"},
            {"SepNumAniosServicio", "NUMERO", "E"}, {"SepUltimoSueldoMensOrd", "NUMERO", "E"}, {"SepIngresoAcumulable", "NUMERO", "E"}, {"SepIngresoNoAcumulable", "NUMERO", "E"},
            {"JubTotalPagado", "NUMERO", "E"}, {"JubTotalParcialidad", "NUMERO", "E"}, {"JubMontoDiario", "NUMERO", "E"}, {"JubIngresoAcumulable", "NUMERO", "E"},
            {"JubIngresoNoAcumulable", "NUMERO", "E"}, {"DiasHorasExtra", "NUMERO", "E"}, {"HorasExtra", "NUMERO", "E"}, {"ImportePagadoHorasExtra", "NUMERO", "E"},
            {"DiasIncapacidad", "NUMERO", "E"}, {"DescuentoIncapacidad", "NUMERO", "E"}, {"OtroPagoImporte", "NUMERO", "E"}, {"OtroPagoSubsidioCausado", "NUMERO", "E"},
            {"CompensacionSaldoAFavor", "NUMERO", "E"}, {"CompensacionAnio", "NUMERO", "E"}, {"CompensacionRemanenteSalFav", "NUMERO", "E"}, {"Procesado", "NUMERO", "E"},
            {"IdBitacora", "NUMERO", "E"}, {"ComprobanteId", "NUMERO", "E"}, {"ComprobanteBookId", "NUMERO", "E"}, {"IsCanceled", "NUMERO", "E"},
            {"IsCancelledInGuardata", "NUMERO", "E"}, {"IsInGuardata", "NUMERO", "E"}, {"IsCancelledSAT", "NUMERO", "E"}, {"Version", "NUMERO", "E"},
            {"EncExtraNumerico1", "NUMERO", "E"}, {"EncExtraNumerico2", "NUMERO", "E"}, {"EncExtraNumerico3", "NUMERO", "E"}, {"EncExtraNumerico4", "NUMERO", "E"},
            {"EncExtraNumerico5", "NUMERO", "E"}, {"EncExtraNumerico6", "NUMERO", "E"}, {"EncExtraNumerico7", "NUMERO", "E"}, {"EncExtraNumerico8", "NUMERO", "E"},
            {"EncExtraNumerico9", "NUMERO", "E"}, {"EncExtraNumerico10", "NUMERO", "E"}, {"DetExtraNumerico1", "NUMERO", "E"}, {"DetExtraNumerico2", "NUMERO", "E"},
            {"DetExtraNumerico3", "NUMERO", "E"}, {"DetExtraNumerico4", "NUMERO", "E"}, {"DetExtraNumerico5", "NUMERO", "E"}, {"DetExtraNumerico6", "NUMERO", "E"},
            {"DetExtraNumerico7", "NUMERO", "E"}, {"DetExtraNumerico8", "NUMERO", "E"}, {"DetExtraNumerico9", "NUMERO", "E"}, {"DetExtraNumerico10", "NUMERO", "E"}}

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "2.0.0.0", Campos)
        End Function

        Public Function GetBookStructureTMP(ByVal AssemblyName As String) As CLS_BookStructure
            ' Only the names differ from GetBookStructure, so the two tables cannot drift apart in
            ' columns or version.
            Return CLS_BookStructure.Create(AssemblyName, BookNameTMP, BookNameTMP, BookNameTMP & "_DET", "2.0.0.0", Campos)
        End Function
    End Class

    ''' <summary>Los tipos de nómina de los recibos (libro TipoNomina: O ordinaria, E extraordinaria).</summary>
    Public Class CLS_TipoNominaBAL
        Public Const BookName As String = "TipoNomina"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            ' A plain two-field catalogue: the clave ("O" or "E") and its description, both TEXTO.
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}})
        End Function

        ''' <summary>
        ''' Shared, so it runs without an instance. It may be called repeatedly because each insert
        ''' is guarded.
        ''' </summary>
        Public Shared Sub InsertDefaultValues()
            ' The header table name is looked up through CLS_MAESTRA on the system connection
            ' instead of being assumed equal to BookName.
            Dim Tabla As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
            ' Each pair is {Clave, Descripcion}, inserted in this order.
            For Each Tipo As String() In {New String() {"O", "Ordinaria"}, New String() {"E", "Extraordinaria"}}
                ' The insert runs only when no live row (NUM_DOC > 0) has this clave. CVE_ENC and
                ' NUM_DOC both become the highest NUM_DOC in the whole table plus one, with no
                ' filter on NUM_DOC. For example, rows numbered 1 to 3 give 4, and an empty table
                ' gives 0 + 1 = 1. CVE_BLOQ is copied from the dbMAESTRA row whose TAB_ENC equals
                ' the header table name.
                SqlHelper.ExecuteNonQuery(String.Format("IF NOT EXISTS (SELECT * FROM {0} WHERE Clave = '{1}' AND NUM_DOC > 0) INSERT INTO {0} (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, Clave, Descripcion) " &
                                                        "SELECT ISNULL(MAX(T.NUM_DOC), 0) + 1, (SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = '{0}'), ISNULL(MAX(T.NUM_DOC), 0) + 1, GETDATE(), '{1}', '{2}' FROM {0} T",
                                                        Tabla, Tipo(0), Tipo(1)))
            Next
            ' Sets the block counter to the highest NUM_DOC after seeding, so later numbering
            ' continues past the seeded rows. Seeding an empty table inserts O as 1 and E as 2,
            ' and FOL_ACT becomes 2. An empty table leaves 0.
            SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM {0}) WHERE DES_BLOQ = '{1}'", Tabla, BookName))
        End Sub
    End Class

    ''' <summary>Los reportes básicos de ReciboNET como reportes del eBook (CLS_ReportBAL).</summary>
    Public Class CLS_BasicReciboNetReportsBAL
        ''' <summary>El resumen de percepciones y deducciones timbradas de una fecha de pago (reporte ResumenTotalesRecibos, @FechaPago).</summary>
        Public Sub CreateReports()
            ' CreateReports has no parameters. It always works on the one report named
            ' ResumenTotalesRecibos.
            Dim Reportes As New CLS_ReportBAL
            Dim Reporte As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = Reportes.GetReport("ResumenTotalesRecibos")
            ' When the report is not found a new one is built. Otherwise the existing object is
            ' reused, and its fields are overwritten below on every run.
            If Reporte Is Nothing Then Reporte = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            Reporte.Name = "ResumenTotalesRecibos"
            Reporte.Description = "Totales de percepciones y deducciones timbradas por fecha de pago"
            Reporte.ReportType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Query
            ' The SQL text comes entirely from GetSumaryTotalScript; nothing here checks or alters
            ' it.
            Reporte.SQLStatement = New DataLayer.CLS_BasicReciboNetRepotsDAL().GetSumaryTotalScript()
            ' The report is saved with exactly one question. It is named @FechaPago, prompted as
            ' "Fecha de pago", typed TEXTO, compared with "=", and has an empty default.
            Reportes.Save(Reporte, New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo) From {
                New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo With {.FilterName = "@FechaPago", .FilterPrompt = "Fecha de pago", .FieldType = "TEXTO", .CompareOperator = "=", .DefaultValue = ""}})
        End Sub
    End Class

End Namespace

''' <summary>Funciones comunes del módulo.</summary>
Public Module MOD_Funciones

    ''' <summary>Que la base del sistema conteste antes de verificar sus tablas.</summary>
    Public Sub VerifyDataBase()
        ' A failed check throws a plain Exception, so callers stop before any table is verified or
        ' created.
        If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
            Throw New Exception("No hay conexión con la base del sistema: revise la configuración del proyecto.")
        End If
    End Sub

End Module
