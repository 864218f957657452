' Declares the payroll assembly's structure checker for the book framework. It reports the
' assembly's name and description, builds the list of book structures the assembly needs, and runs
' a fixed sequence of structure and default-data steps. ExecuteAssemblyBookStructure first runs
' the base class work. It then shows a wait form, calls each setup step in order and returns 1.
' GetDefaultBookStruct builds every entry from a business-layer class, always keyed by the same
' assembly name, and the public TypeCHK field decides whether only the first group or the full
' list comes back. Errors in both main methods are rewrapped with a method prefix and rethrown.
Imports GarreVel.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer
    Partial Public Class CLS_CHKVeltaRixBAL
        'Nombres de dirección del archivo que se desea ejecutar
        Inherits CLS_AssemblyStructure
        ''' <summary>
        ''' Untyped constant holding the same text as m_AssemblyName. It is the argument of every
        ''' GetBookStructure call in GetDefaultBookStruct, so every structure in the list is built
        ''' with this one value.
        ''' </summary>
        Const m_Assembly = "VeltaRix"

        ''' <summary>
        ''' Returned by GetAssemblyName and used as the prefix of the wait form text, giving
        ''' "VeltaRix: Verificando estructuras...".
        ''' </summary>
        Const m_AssemblyName As String = "VeltaRix"
        Const m_AssemblyDescription As String = "Sistema de nómina Norberia."
        ''' <summary>
        ''' Derived from m_AssemblyName, so both hold the same text unless this line is changed.
        ''' </summary>
        Const m_AssemblyCode As String = m_AssemblyName
        Const m_NorberiaEXE As String = "VeltaRix.exe"

        Public ApplicationPath As String = ""
        Public Const TemplateVersion As String = "1.0.0.0"
        ''' <summary>
        ''' Selects how much GetDefaultBookStruct returns. A value of 1 stops after the first group
        ''' of 24 structures. Any other value, including the default 0, builds the full list.
        ''' </summary>
        Public TypeCHK As Integer = 0
        ''' <summary>
        ''' Runs the base class step first, then shows a wait form and performs the setup steps in a
        ''' fixed sequence. It returns 1 when every step completes; otherwise the catch rethrows, so
        ''' no value other than 1 is ever returned.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            Dim intRetVal As Integer = 0
            Try
                ' Base class work finishes before the wait form appears and before any of the
                ' steps below run.
                MyBase.ExecuteAssemblyBookStructure()

                ' Opens the wait form with a fresh, unshown Form as its parent, with fade in and
                ' fade out enabled. The last argument, False, keeps the call from throwing when a
                ' splash form is already open.
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(New System.Windows.Forms.Form(), GetType(LORVAVEX.MINETRA.CoreFoundation.WaitForm1), True, True, False)
                ' Default can be Nothing, so in that case the visibility check and the description
                ' update are skipped instead of failing.
                If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing Then
                    ' Shows the wait form only when it is not already visible, which avoids
                    ' calling ShowWaitForm on a form that is already displayed.
                    If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible Then
                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.ShowWaitForm()
                    End If
                    ' The text is built from the assembly name, so renaming m_AssemblyName changes
                    ' what the user sees here.
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription(m_AssemblyName & ": Verificando estructuras...")
                End If

                ' Steps run in a fixed order: identifier and rule-column changes first, then
                ' header table names, then the default-data steps from InsertaRegistrosDefault
                ' through InstallBackgroundImage, and ChangeColumns last. Any step that throws
                ' ends the sequence, and the later steps do not run.
                ChangeBookId()
                ChangeColumnsRegla()

                ChangeBookHeaderTableName()
                InsertaRegistrosDefault()
                ' Runs after InsertaRegistrosDefault and before InsertaSubSetDefault, so the help
                ' defaults are set once the default records step has finished.
                InsertHelpDefault()
                InsertaSubSetDefault()
                InsertProcessDefault()
                VerifyZalbenoPermissions()
                DefaultStored()
                MenuNorberia()
                VerifyNorberiaRibbon()
                InstallBackgroundImage()
                ChangeColumns()
                ' Success code; the only other exit is the exception path below.
                Return 1

            Catch ex As Exception
                ' Every exception, whatever its type, becomes a plain Exception whose message is
                ' this prefix plus the original message. The message is written to the console
                ' first, and the original is not attached as the inner exception, so callers see
                ' only the text.
                Dim Msg As String = String.Format("CLS_CHKZalbenoBAL.ExecuteAssemblyBookStructure: {0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        Public Overrides Function GetAssemblyDescription() As String
            Return m_AssemblyDescription
        End Function

        ''' <summary>
        ''' Gives no image: every call raises an exception, so any caller asking for the icon has to
        ''' handle it.
        ''' </summary>
        Public Overrides Function GetAssemblyIcon() As System.Drawing.Image
            Throw New Exception()
        End Function

        Public Overrides Function GetAssemblyName() As String
            Return m_AssemblyName
        End Function

        ''' <summary>
        ''' Returns a constant string that depends on no field.
        ''' </summary>
        Public Overrides Function GetAssemblyUrl() As String
            Return "http://www.payroll-vendor.example"
        End Function

        ''' <summary>
        ''' Builds the list of book structures by creating each business-layer class and appending
        ''' what its GetBookStructure call returns for m_Assembly. Some classes also append an INV,
        ''' Inv, Cat, Nomina or NORBERIA variant. List order follows code order, so entries added
        ''' earlier always come before later ones.
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As System.Collections.Generic.List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)
            Try
                Dim lstBooks As New List(Of CLS_BookStructure)
                Dim NorberiaConfig As New CLS_NorberiaConfig_BAL
                ' Start of the first group, which is always included whatever TypeCHK holds.
                lstBooks.Add(NorberiaConfig.GetBookStructure(m_Assembly))

                Dim ReciboNomina As New CLS_ReciboNomina_BAL
                lstBooks.Add(ReciboNomina.GetBookStructure(m_Assembly))
                ' A class with a second structure adds it straight after the first, so each pair
                ' sits side by side in the list.
                lstBooks.Add(ReciboNomina.GetBookStructureINV(m_Assembly))

                Dim ComplementoNomina As New CLS_ComplementoNomina_BAL
                lstBooks.Add(ComplementoNomina.GetBookStructure(m_Assembly))
                lstBooks.Add(ComplementoNomina.GetBookStructureInv(m_Assembly))

                Dim DeduccionNomina As New CLS_DeduccionesNomina_BAL
                lstBooks.Add(DeduccionNomina.GetBookStructure(m_Assembly))
                lstBooks.Add(DeduccionNomina.GetBookStructureINV(m_Assembly))

                Dim accionNomina As New CLS_PercepcionesNomina_BAL
                lstBooks.Add(accionNomina.GetBookStructure(m_Assembly))
                lstBooks.Add(accionNomina.GetBookStructureINV(m_Assembly))

                Dim OtroPago As New CLS_OtrosPagosNomina_BAL
                lstBooks.Add(OtroPago.GetBookStructure(m_Assembly))
                lstBooks.Add(OtroPago.GetBookStructureINV(m_Assembly))

                Dim IncapacidadNomina As New CLS_IncapacidadesNomina_BAL
                lstBooks.Add(IncapacidadNomina.GetBookStructure(m_Assembly))
                lstBooks.Add(IncapacidadNomina.GetBookStructureINV(m_Assembly))

                Dim LogErrorXml As New CLS_LogsErrorNomina_BAL
                lstBooks.Add(LogErrorXml.GetBookStructure(m_Assembly))

                Dim BitacoraImportacion As New CLS_BitacoraImportacion_BAL
                lstBooks.Add(BitacoraImportacion.GetBookStructure(m_Assembly))

                Dim tmVisorNomina As New CLS_TrabAcumuladosNomina_BAL
                lstBooks.Add(tmVisorNomina.GetBookStructure(m_Assembly))

                Dim rpct_Errores_OmpCfdi As New CLS_ComplementosError_BAL
                lstBooks.Add(rpct_Errores_OmpCfdi.GetBookStructure(m_Assembly))


                Dim tmConceptosNomina As New CLS_ConceptosVisor_BAL
                lstBooks.Add(tmConceptosNomina.GetBookStructure(m_Assembly))
                lstBooks.Add(tmConceptosNomina.GetBookStructureCat(m_Assembly))


                Dim tmVisorSAT As New CLS_VISORSATNOMINA_BAL
                lstBooks.Add(tmVisorSAT.GetBookStructure(m_Assembly))
                lstBooks.Add(tmVisorSAT.GetBookStructureNomina(m_Assembly))

                Dim RegimenDeduPerc As New CLS_RegimenDeduPerc_BAL
                lstBooks.Add(RegimenDeduPerc.GetBookStructure(m_Assembly))

                Dim ReglasConceptosVisor As New ReglasConceptosVisor_BAL
                lstBooks.Add(ReglasConceptosVisor.GetBookStructure(m_Assembly))

                Dim tmSubsidioEmp As New CLS_EmpleadosSubsidio_BAL
                lstBooks.Add(tmSubsidioEmp.GetBookStructure(m_Assembly))

                ' Early exit when TypeCHK is 1. The list then holds 24 entries, counted as one or
                ' two per class from NorberiaConfig through tmSubsidioEmp. With any other value,
                ' the catalogue, history and accumulation structures below are appended as well.
                If Me.TypeCHK = 1 Then Return lstBooks
                Dim sCon As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString


                ' Start of the second group, added only when TypeCHK is not 1.
                Dim TipoCalculo As New CLS_TipoCalculoBAL
                lstBooks.Add(TipoCalculo.GetBookStructure(m_Assembly))
                Dim CatTmConceptosCalculo As New CLS_ConceptosCalculoBAL
                lstBooks.Add(CatTmConceptosCalculo.GetBookStructure(m_Assembly))
                Dim CatTrabajadoresCalculo As New CLS_TrabajadoresCalculoBAL
                lstBooks.Add(CatTrabajadoresCalculo.GetBookStructure(m_Assembly))

                Dim TipoTimeNomina As New CLS_TiposNominaBAL
                lstBooks.Add(TipoTimeNomina.GetBookStructure(m_Assembly))

                Dim ConceptosBAL As New CLS_ConceptosBAL
                lstBooks.Add(ConceptosBAL.GetBookStructure(m_Assembly))

                Dim DepartamentosBAL As New CLS_Departamentos_BAL
                lstBooks.Add(DepartamentosBAL.GetBookStructure(m_Assembly))

                Dim TiposIntegracionBAL As New CLS_TiposintegracionBAL
                lstBooks.Add(TiposIntegracionBAL.GetBookStructure(m_Assembly))

                Dim HistorialMinimosBAL As New CLS_HistorialMinimosBAL
                lstBooks.Add(HistorialMinimosBAL.GetBookStructure(m_Assembly))

                Dim TipoIncapacidadesBAL As New CLS_TipoIncapacidadBAL
                lstBooks.Add(TipoIncapacidadesBAL.GetBookStructure(m_Assembly))

                Dim HistorialTrabTurnosBAL As New CLS_HistTrabTurnosBAL
                lstBooks.Add(HistorialTrabTurnosBAL.GetBookStructure(m_Assembly))

                Dim EscolaridadBAL As New CLS_EscolaridadBAL
                lstBooks.Add(EscolaridadBAL.GetBookStructure(m_Assembly))

                Dim ContratoBAL As New CLS_CatalogoContratosBAL
                lstBooks.Add(ContratoBAL.GetBookStructure(m_Assembly))

                Dim ImportaBAL As New CLS_ParametrosBAL
                lstBooks.Add(ImportaBAL.GetBookStructure(m_Assembly))

                Dim Art114BAL As New CLS_TablaArt114BAL
                lstBooks.Add(Art114BAL.GetBookStructure(m_Assembly))

                Dim ImssInfonavitBAL As New CLS_ImssEInfonavitBAL
                lstBooks.Add(ImssInfonavitBAL.GetBookStructure(m_Assembly))

                Dim TabRRHHBAL As New CLS_DatosRecHumanosBAL
                lstBooks.Add(TabRRHHBAL.GetBookStructure(m_Assembly))

                Dim DatosNominaBAL As New CLS_DatosNominaBAL
                lstBooks.Add(DatosNominaBAL.GetBookStructure(m_Assembly))

                Dim DatosExtrasBAL As New CLS_DatosExtrasBAL
                lstBooks.Add(DatosExtrasBAL.GetBookStructure(m_Assembly))

                Dim ClasificacionBajaBAL As New CLS_ClasificacionBajaBAL
                lstBooks.Add(ClasificacionBajaBAL.GetBookStructure(m_Assembly))

                Dim MovAfiliatoriosBAL As New CLS_MovAfiliatoriosBAL
                lstBooks.Add(MovAfiliatoriosBAL.GetBookStructure(m_Assembly))

                Dim HistTrabSucursalesBAL As New CLS_HistTrabSucursalesBAL
                lstBooks.Add(HistTrabSucursalesBAL.GetBookStructure(m_Assembly))

                Dim HistTrabDeptoBAL As New CLS_HistTrabDeptoBAL
                lstBooks.Add(HistTrabDeptoBAL.GetBookStructure(m_Assembly))

                Dim TipoAusentismoBAL As New CLS_TipoAusentismoBAL
                lstBooks.Add(TipoAusentismoBAL.GetBookStructure(m_Assembly))

                Dim TiposDocumentoBAL As New CLS_TipoDocumentoBAL
                lstBooks.Add(TiposDocumentoBAL.GetBookStructure(m_Assembly))

                Dim EntidadFederativaBAL As New CLS_EntidadFederativaBAL
                lstBooks.Add(EntidadFederativaBAL.GetBookStructure(m_Assembly))

                Dim HorasExtraBAL As New CLS_HorasExtraBAL
                lstBooks.Add(HorasExtraBAL.GetBookStructure(m_Assembly))

                Dim TiposFiniquitosBAL As New CLS_TiposFiniquitosBAL
                lstBooks.Add(TiposFiniquitosBAL.GetBookStructure(m_Assembly))

                'hcm....
                Dim CentroCostosBAL As New CLS_CentroCostosBAL
                lstBooks.Add(CentroCostosBAL.GetBookStructure(m_Assembly))

                Dim PuestosBAL As New CLS_PuestosBAL
                lstBooks.Add(PuestosBAL.GetBookStructure(m_Assembly))

                Dim SucursalBAL As New CLS_SucursalBAL
                lstBooks.Add(SucursalBAL.GetBookStructure(m_Assembly))

                Dim TiposBajasBAL As New CLS_TiposBajasBAL
                lstBooks.Add(TiposBajasBAL.GetBookStructure(m_Assembly))

                Dim CuotasImssBAL As New CLS_CuotasImssBAL
                lstBooks.Add(CuotasImssBAL.GetBookStructure(m_Assembly))

                Dim MesesBAL As New CLS_MesesBAL
                lstBooks.Add(MesesBAL.GetBookStructure(m_Assembly))

                Dim TablasArt113Y115BAL As New CLS_TablasArt113Y115BAL
                lstBooks.Add(TablasArt113Y115BAL.GetBookStructure(m_Assembly))

                Dim ConceptosExcentosBAL As New CLS_ConceptosExcentosBAL
                lstBooks.Add(ConceptosExcentosBAL.GetBookStructure(m_Assembly))

                Dim TipoPagoBAL As New CLS_TipoPagoBAL
                lstBooks.Add(TipoPagoBAL.GetBookStructure(m_Assembly))

                Dim TrabajadoresBAL As New CLS_ABCTrabajadoresBAL
                lstBooks.Add(TrabajadoresBAL.GetBookStructure(m_Assembly))

                Dim TipoMovimientosBAL As New CLS_TipoMovimientoBAL
                lstBooks.Add(TipoMovimientosBAL.GetBookStructure(m_Assembly))

                Dim AusentTrabajadorBAL As New CLS_AusentismoTrabajadorBAL
                lstBooks.Add(AusentTrabajadorBAL.GetBookStructure(m_Assembly))


                Dim DatosEmpresasBAL As New CLS_DatosEmpresasBAL
                lstBooks.Add(DatosEmpresasBAL.GetBookStructure(m_Assembly))


                Dim CausaCambioPuestoBAL As New CLS_CausaCambioPuestoBAL
                lstBooks.Add(CausaCambioPuestoBAL.GetBookStructure(m_Assembly))

                Dim PeriodosBAL As New CLS_PeriodosBAL
                lstBooks.Add(PeriodosBAL.GetBookStructure(m_Assembly))

                Dim HistTrabAsensoPuestoBAL As New CLS_HistTrabPuestosBAL
                lstBooks.Add(HistTrabAsensoPuestoBAL.GetBookStructure(m_Assembly))

                Dim RegistrosPatronalesBAL As New CLS_RegistrosPatronalesBAL
                lstBooks.Add(RegistrosPatronalesBAL.GetBookStructure(m_Assembly))

                Dim CausasSeparacionBAL As New CLS_CausasSeparacionBAL
                lstBooks.Add(CausasSeparacionBAL.GetBookStructure(m_Assembly))

                Dim AcumuladosMensualBAL As New CLS_AcumuladosMensualBAL
                lstBooks.Add(AcumuladosMensualBAL.GetBookStructure(m_Assembly))
                ' Each accumulation class, whether monthly, bimonthly or annual, adds its plain
                ' structure and its NORBERIA structure. That makes six entries across the three
                ' classes.
                lstBooks.Add(AcumuladosMensualBAL.GetBookStructureNORBERIA(m_Assembly))

                Dim AcumuladosBimestralBAL As New CLS_AcomuladosBimestralBAL
                lstBooks.Add(AcumuladosBimestralBAL.GetBookStructure(m_Assembly))
                lstBooks.Add(AcumuladosBimestralBAL.GetBookStructureNORBERIA(m_Assembly))

                Dim AcumuladosAnualBAL As New CLS_AcumuladosAnualBAL
                lstBooks.Add(AcumuladosAnualBAL.GetBookStructure(m_Assembly))
                lstBooks.Add(AcumuladosAnualBAL.GetBookStructureNORBERIA(m_Assembly))

                Dim ExtraBookDAL As New CLS_ExtraBook_DAL
                Dim dbCATEGORIASNOMINABAL As New CLS_dbCATEGORIASNOMINABAL
                ' ValideExistBook runs for dbCATEGORIASNOMINA before that structure is built, so
                ' its check happens ahead of the GetBookStructure call on the next line. If it
                ' throws, the catch below reports the error and no list is returned.
                ExtraBookDAL.ValideExistBook("dbCATEGORIASNOMINA")
                lstBooks.Add(dbCATEGORIASNOMINABAL.GetBookStructure(m_Assembly))

                Dim acumuladosZalbenoBAL As New CLS_Acum_M_Zalbeno_BAL
                lstBooks.Add(acumuladosZalbenoBAL.GetBookStructure(m_Assembly))

                Dim condicionalesAcumZalbenoBAL As New CLS_CondicionalesAcum_M_Zalbeno_BAL
                lstBooks.Add(condicionalesAcumZalbenoBAL.GetBookStructure(m_Assembly))

                Dim reglastConcptosZalbenoBAL As New CLS_ReglasConceptos_Zalbeno_BAL
                lstBooks.Add(reglastConcptosZalbenoBAL.GetBookStructure(m_Assembly))

                Dim xmlNorberiaBAL As New CLS_NominaXmlNorberia_BAL
                lstBooks.Add(xmlNorberiaBAL.GetBookStructure(m_Assembly))
                ' Final entries: when TypeCHK is not 1, the list ends with the two Norberia XML
                ' structures.
                lstBooks.Add(xmlNorberiaBAL.GetBookStructureINV(m_Assembly))

                ' Returns the filled list, which is never Nothing on this path. An exception in
                ' any constructor or GetBookStructure call means no partial list is returned.
                Return lstBooks
            Catch ex As Exception
                ' Same wrapping as in ExecuteAssemblyBookStructure: a console write, then a plain
                ' Exception carrying only the prefixed message.
                Dim Msg As String = String.Format("CLS_CHKZalbenoBAL.GetDefaultBookStruct: {0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        ''' <summary>
        ''' Sets default help entries. The concepts calculation class sets its own first, then the
        ''' months class is asked for month and year help ids. The values those two calls return are
        ''' not kept, so only what the calls do matters here. Any exception reaches the catch in
        ''' ExecuteAssemblyBookStructure.
        ''' </summary>
        Private Sub InsertHelpDefault()
            Dim ConceptoCalculo As New CLS_ConceptosCalculoBAL
            ConceptoCalculo.SetHelpDefault()
            Dim CatMeses As New CLS_MesesBAL
            CatMeses.GetHelpIdMeses()
            CatMeses.GetHelpIdAnio()

        End Sub

    End Class

End Namespace
