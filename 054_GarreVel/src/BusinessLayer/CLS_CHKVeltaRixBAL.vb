' Registers the VeltaRix payroll module with the book-structure framework by overriding the
' members of CLS_AssemblyStructure. ExecuteAssemblyBookStructure runs the base routine and shows a
' wait form. It then calls a fixed chain of setup routines, one of which is InsertHelpDefault
' below. GetDefaultBookStruct builds a fresh list of book structures, each taken from a
' business-layer class and built with the m_Assembly constant. The public TypeCHK field decides
' whether that list stops after the shared payroll entries or goes on through the calculation,
' catalogue, accumulation, costing and XML entries. The name and description getters simply hand
' back private constants.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.eFacturas_BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.HRCoreFoundation.BusinessLayer


Namespace BusinessLayer
    Partial Public Class CLS_CHKVeltaRixBAL
        Inherits CLS_AssemblyStructure


        ''' <summary>
        ''' Every structure call in GetDefaultBookStruct receives this value, so all entries in the
        ''' list are built for the same assembly key.
        ''' </summary>
        Private Const m_Assembly As String = "VeltaRix"
        ''' <summary>
        ''' GetAssemblyName returns this value unchanged.
        ''' </summary>
        Private Const m_AssemblyName As String = "VeltaRix"
        ''' <summary>
        ''' GetAssemblyDescription returns this text unchanged.
        ''' </summary>
        Private Const m_AssemblyDescription As String = "Sistema de nómina Norberia."
        Private Const m_AssemblyCode As String = "VeltaRix"
        Private Const m_NorberiaEXE As String = "VeltaRix.exe"

        Public ApplicationPath As String = ""
        Public Const TemplateVersion As String = "1.0.0.0"
        ''' <summary>
        ''' In the code shown, only GetDefaultBookStruct reads this field. It compares the field
        ''' with 1 and nothing else, so 0 and any other value both produce the full list.
        ''' </summary>
        Public TypeCHK As Integer = 0 '0:Normal 1:Temporal

        Public Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Prepares the module's structures and default data, reporting progress through a wait
        ''' form. It returns 1 when every step completes. On failure it never returns a value,
        ''' because the Catch block always throws.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            Try
                ' The base routine runs first, before the wait form appears and before any of the
                ' steps below.
                MyBase.ExecuteAssemblyBookStructure()
                Dim f As New System.Windows.Forms.Form
                ' A new, unshown Form is created only to be passed as the owner argument to
                ' ShowForm, together with the WaitForm1 type to display.
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(LORVAVEX.MINETRA.CoreFoundation.WaitForm1), True, True, False)

                ' If no default splash manager exists, the visibility check and the description
                ' update are skipped, but every step below still runs.
                If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default Is Nothing Then
                    ' The wait form is shown only when it is not already visible, so it is not
                    ' shown twice when ShowForm has already displayed it.
                    If Not DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible _
                    Then
                        DevExpress.XtraSplashScreen.SplashScreenManager.Default.ShowWaitForm()
                    End If
                    DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("VeltaRix: Verificando estructuras...")
                End If

                ' These steps run strictly in the order written. The first step that throws ends
                ' the sequence, so every step after it is skipped for that run.
                ChangeBookId()

                ChangeColumnsRegla()

                ChangeBookHeaderTableName()

                InsertaRegistrosDefault()

                ' Runs after InsertaRegistrosDefault and before InsertaSubSetDefault. It is the
                ' routine defined at the end of this class.
                InsertHelpDefault()

                InsertaSubSetDefault()

                InsertProcessDefault()

                VerifyZalbenoPermissions()

                DefaultStored()

                MenuNorberia()

                VerifyNorberiaRibbon()

                InstallBackgroundImage()

                ChangeColumns()

                Return 1
            Catch ex As Exception
                ' The new exception carries only the prefixed message text. Because no inner
                ' exception is passed, the original exception type and stack trace are lost to the
                ' caller; the message is also written to the console first.
                Dim errorString As String = String.Format("CLS_CHKZalbenoBAL.ExecuteAssemblyBookStructure: {0}", ex.Message)
                Console.WriteLine(errorString)
                Throw New Exception(errorString)
            End Try
        End Function

        Public Overrides Function GetAssemblyDescription() As String
            Return m_AssemblyDescription
        End Function

        Public Overrides Function GetAssemblyIcon() As System.Drawing.Image
            Throw New Exception()
        End Function

        Public Overrides Function GetAssemblyName() As String
            Return m_AssemblyName
        End Function

        Public Overrides Function GetAssemblyUrl() As String
            Return "http://www.payroll.example"
        End Function

        ''' <summary>
        ''' Builds the list of book structures for this assembly. Every entry is created with
        ''' m_Assembly. A class can add a second entry through its INV, Inv, NORBERIA, Cat or Nomina
        ''' variant. Entries appear in the list in the order they are added.
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)
            ' One Try covers the whole build. If any constructor or structure call throws, the
            ' partly filled list is dropped and a wrapped exception is raised instead.
            Try


                ' A new list is created on each call, so separate calls return lists that do not
                ' share entries.
                Dim m_structure As New List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)

                'VeltaRix.BusinessLayer----------------------------

                Dim mConfig As New CLS_NorberiaConfig_BAL
                ' The configuration structure is always added first, whatever TypeCHK holds.
                m_structure.Add(mConfig.GetBookStructure(m_Assembly))


                'VeltaRix.CFDI------------------------------------- 
                Dim mNomina As New CLS_ReciboNomina_BAL
                ' mNomina supplies two consecutive entries; its INV variant is added immediately
                ' after this one.
                m_structure.Add(mNomina.GetBookStructure(m_Assembly))

                'Model para copiar dbCFDINomina
                m_structure.Add(mNomina.GetBookStructureINV(m_Assembly))

                'Model para copiar dbCOMPLEMENTONOMINA
                Dim cn As New CLS_ComplementoNomina_BAL
                m_structure.Add(cn.GetBookStructure(m_Assembly))
                m_structure.Add(cn.GetBookStructureInv(m_Assembly))

                'Model para copiar dbNOMINADEDUC
                Dim nd As New CLS_DeduccionesNomina_BAL
                m_structure.Add(nd.GetBookStructure(m_Assembly))
                m_structure.Add(nd.GetBookStructureINV(m_Assembly))

                'Model para copiar dbNOMINAPERCE
                Dim np As New CLS_PercepcionesNomina_BAL
                m_structure.Add(np.GetBookStructure(m_Assembly))
                m_structure.Add(np.GetBookStructureINV(m_Assembly))

                'Model para copiar dbNOMINAOTROSPAGOS
                Dim nop As New CLS_OtrosPagosNomina_BAL
                m_structure.Add(nop.GetBookStructure(m_Assembly))
                m_structure.Add(nop.GetBookStructureINV(m_Assembly))

                'Model para copiar dbNOMINAINCAPACIDAD
                Dim nop2 As New CLS_IncapacidadesNomina_BAL
                m_structure.Add(nop2.GetBookStructure(m_Assembly))
                m_structure.Add(nop2.GetBookStructureINV(m_Assembly))

                'Model para copiar dbLOGSERRORNOMINAS
                Dim logs As New CLS_LogsErrorNomina_BAL
                m_structure.Add(logs.GetBookStructure(m_Assembly))

                Dim blog As New CLS_BitacoraImportacion_BAL
                m_structure.Add(blog.GetBookStructure(m_Assembly))

                Dim blog2 As New CLS_TrabAcumuladosNomina_BAL
                m_structure.Add(blog2.GetBookStructure(m_Assembly))

                Dim blog3 As New CLS_ComplementosError_BAL
                m_structure.Add(blog3.GetBookStructure(m_Assembly))

                Dim blog4 As New CLS_ConceptosVisor_BAL
                m_structure.Add(blog4.GetBookStructure(m_Assembly))

                ' The same blog4 instance supplies a second, Cat, entry, placed directly after its
                ' plain structure.
                m_structure.Add(blog4.GetBookStructureCat(m_Assembly))

                'NORBERIA.ABC-------------------------------------------


                Dim al_epl1 As New CLS_VISORSATNOMINA_BAL
                m_structure.Add(al_epl1.GetBookStructure(m_Assembly))

                ' al_epl1 is reused for its Nomina variant, which follows its plain structure at
                ' once.
                m_structure.Add(al_epl1.GetBookStructureNomina(m_Assembly))

                'VeltaRix.Mant------------------------------------

                Dim ded_pec As New CLS_RegimenDeduPerc_BAL
                m_structure.Add(ded_pec.GetBookStructure(m_Assembly))

                'VeltaRix.Mant------------------------------------

                Dim reglas As New ReglasConceptosVisor_BAL
                m_structure.Add(reglas.GetBookStructure(m_Assembly))

                Dim SubsidioDev As New CLS_EmpleadosSubsidio_BAL
                ' This is the 24th entry, counting each Add from the configuration structure
                ' onward. It is the last entry shared by both modes.
                m_structure.Add(SubsidioDev.GetBookStructure(m_Assembly))

                'VeltaRix.Temporal--------------------------------
                If TypeCHK = 1 Then
                    ' In temporal mode the method stops here. When no call throws, the caller
                    ' receives exactly the 24 entries added so far, and none of the calculation,
                    ' catalogue, accumulation, costing or XML structures below.
                    Return m_structure
                End If

                Dim m_Connection As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString


                'VeltaRix.Calculo---------
                Dim m_TipoCalculoBal As New CLS_TipoCalculoBAL
                ' The full build goes on with three calculation structures, which bring the count
                ' from 24 to 27.
                m_structure.Add(m_TipoCalculoBal.GetBookStructure(m_Assembly))

                Dim m_ConceptoCalculoBal As New CLS_ConceptosCalculoBAL
                m_structure.Add(m_ConceptoCalculoBal.GetBookStructure(m_Assembly))

                Dim m_trabajadores As New CLS_TrabajadoresCalculoBAL
                m_structure.Add(m_trabajadores.GetBookStructure(m_Assembly))

                'VeltaRix.BusinessLayer-------
                Dim m_TipoNomina As New CLS_TiposNominaBAL()
                ' Thirty-five single-entry catalogue structures follow, from CLS_TiposNominaBAL
                ' through CLS_TipoMovimientoBAL, which brings the count to 62.
                m_structure.Add(m_TipoNomina.GetBookStructure(m_Assembly))

                Dim m_ConceptosBal As New CLS_ConceptosBAL()
                m_structure.Add(m_ConceptosBal.GetBookStructure(m_Assembly))

                Dim m_Departamentos As New CLS_Departamentos_BAL
                m_structure.Add(m_Departamentos.GetBookStructure(m_Assembly))

                Dim m_tipoIntegracionBal As New CLS_TiposintegracionBAL
                m_structure.Add(m_tipoIntegracionBal.GetBookStructure(m_Assembly))

                Dim m_historialMinimo As New CLS_HistorialMinimosBAL
                m_structure.Add(m_historialMinimo.GetBookStructure(m_Assembly))

                Dim m_tipoIncapacidad As New CLS_TipoIncapacidadBAL
                m_structure.Add(m_tipoIncapacidad.GetBookStructure(m_Assembly))

                Dim m_historialTurnos As New CLS_HistTrabTurnosBAL
                m_structure.Add(m_historialTurnos.GetBookStructure(m_Assembly))

                Dim m_EscolaridadAl As New CLS_EscolaridadBAL
                m_structure.Add(m_EscolaridadAl.GetBookStructure(m_Assembly))

                Dim mContratoBAl As New CLS_CatalogoContratosBAL
                m_structure.Add(mContratoBAl.GetBookStructure(m_Assembly))

                Dim mParametros As New CLS_ParametrosBAL
                m_structure.Add(mParametros.GetBookStructure(m_Assembly))

                Dim mTablaArt114 As New CLS_TablaArt114BAL
                m_structure.Add(mTablaArt114.GetBookStructure(m_Assembly))

                Dim mcatImss As New CLS_ImssEInfonavitBAL
                m_structure.Add(mcatImss.GetBookStructure(m_Assembly))

                Dim mCatalogoRH As New CLS_DatosRecHumanosBAL
                m_structure.Add(mCatalogoRH.GetBookStructure(m_Assembly))

                Dim mCatalogoNom As New CLS_DatosNominaBAL
                m_structure.Add(mCatalogoNom.GetBookStructure(m_Assembly))

                Dim mCatalogoExtras As New CLS_DatosExtrasBAL
                m_structure.Add(mCatalogoExtras.GetBookStructure(m_Assembly))

                Dim mCatalogoClasifi As New CLS_ClasificacionBajaBAL
                m_structure.Add(mCatalogoClasifi.GetBookStructure(m_Assembly))

                Dim mMovAfili As New CLS_MovAfiliatoriosBAL
                m_structure.Add(mMovAfili.GetBookStructure(m_Assembly))

                Dim m_HistorialSucursal As New CLS_HistTrabSucursalesBAL
                m_structure.Add(m_HistorialSucursal.GetBookStructure(m_Assembly))

                Dim m_HistorialDepto As New CLS_HistTrabDeptoBAL
                m_structure.Add(m_HistorialDepto.GetBookStructure(m_Assembly))

                Dim m_TipoAusen As New CLS_TipoAusentismoBAL
                m_structure.Add(m_TipoAusen.GetBookStructure(m_Assembly))

                Dim m_TipoDoc As New CLS_TipoDocumentoBAL
                m_structure.Add(m_TipoDoc.GetBookStructure(m_Assembly))

                Dim m_EntFederativa As New CLS_EntidadFederativaBAL
                m_structure.Add(m_EntFederativa.GetBookStructure(m_Assembly))

                Dim m_HorasExtras As New CLS_HorasExtraBAL
                m_structure.Add(m_HorasExtras.GetBookStructure(m_Assembly))

                Dim m_Finiquitos As New CLS_TiposFiniquitosBAL
                m_structure.Add(m_Finiquitos.GetBookStructure(m_Assembly))

                Dim m_ICentroCostos As New CLS_CentroCostosBAL
                m_structure.Add(m_ICentroCostos.GetBookStructure(m_Assembly))

                Dim m_Puestos As New CLS_PuestosBAL
                m_structure.Add(m_Puestos.GetBookStructure(m_Assembly))

                Dim m_Sucursal As New CLS_SucursalBAL
                m_structure.Add(m_Sucursal.GetBookStructure(m_Assembly))

                Dim m_Bajas As New CLS_TiposBajasBAL
                m_structure.Add(m_Bajas.GetBookStructure(m_Assembly))

                Dim m_CuotasImss As New CLS_CuotasImssBAL
                m_structure.Add(m_CuotasImss.GetBookStructure(m_Assembly))

                Dim m_Meses As New CLS_MesesBAL
                m_structure.Add(m_Meses.GetBookStructure(m_Assembly))

                Dim m_tablaIsr As New CLS_TablasArt113Y115BAL
                m_structure.Add(m_tablaIsr.GetBookStructure(m_Assembly))

                Dim m_ConceptosExcentos As New CLS_ConceptosExcentosBAL
                m_structure.Add(m_ConceptosExcentos.GetBookStructure(m_Assembly))

                Dim tipoPago As New CLS_TipoPagoBAL
                m_structure.Add(tipoPago.GetBookStructure(m_Assembly))

                Dim abc As New CLS_ABCTrabajadoresBAL
                m_structure.Add(abc.GetBookStructure(m_Assembly))

                Dim m_TipoMovimiento As New CLS_TipoMovimientoBAL
                m_structure.Add(m_TipoMovimiento.GetBookStructure(m_Assembly))

                'VeltaRix.Ausentismo--------------------------
                Dim m_Ausentismo As New CLS_AusentismoTrabajadorBAL
                ' Seven more single entries, from absenteeism through separation causes, raise the
                ' count to 69 before the accumulation pairs.
                m_structure.Add(m_Ausentismo.GetBookStructure(m_Assembly))

                Dim mDatosEmpresas As New CLS_DatosEmpresasBAL
                m_structure.Add(mDatosEmpresas.GetBookStructure(m_Assembly))

                Dim mCausaCambios As New CLS_CausaCambioPuestoBAL
                m_structure.Add(mCausaCambios.GetBookStructure(m_Assembly))

                Dim m_periodos As New CLS_PeriodosBAL
                m_structure.Add(m_periodos.GetBookStructure(m_Assembly))

                Dim m_historialPuestos As New CLS_HistTrabPuestosBAL
                m_structure.Add(m_historialPuestos.GetBookStructure(m_Assembly))

                Dim m_regPat As New CLS_RegistrosPatronalesBAL
                m_structure.Add(m_regPat.GetBookStructure(m_Assembly))

                Dim m_CausasSeparacion As New CLS_CausasSeparacionBAL
                m_structure.Add(m_CausasSeparacion.GetBookStructure(m_Assembly))

                'norberia.contable
                Dim acumulados As New CLS_AcumuladosMensualBAL
                ' Each accumulation class adds two entries: its own structure and its NORBERIA
                ' variant. The monthly, bimonthly and annual classes all follow this pattern.
                m_structure.Add(acumulados.GetBookStructure(m_Assembly))
                m_structure.Add(acumulados.GetBookStructureNORBERIA(m_Assembly))


                'norberia.contable
                Dim acum2 As New CLS_AcomuladosBimestralBAL
                ' The bimonthly pair adds entries 72 and 73, following the monthly pair's 70 and
                ' 71.
                m_structure.Add(acum2.GetBookStructure(m_Assembly))
                m_structure.Add(acum2.GetBookStructureNORBERIA(m_Assembly))

                'norberia.contable
                Dim acum3 As New CLS_AcumuladosAnualBAL
                ' The annual pair adds entries 74 and 75.
                m_structure.Add(acum3.GetBookStructure(m_Assembly))
                m_structure.Add(acum3.GetBookStructureNORBERIA(m_Assembly))


                ' This is the only data-layer object used here. It is created just for the check
                ' on the next book name.
                Dim mextra As New Global.GarreVel.DataLayer.CLS_ExtraBook_DAL

                Dim lib_categoriasno As New CLS_dbCATEGORIASNOMINABAL()
                ' The check on the book name runs before the categories structure is added. If it
                ' throws, neither that entry nor any entry after it is added.
                mextra.ValideExistBook("dbCATEGORIASNOMINA")
                ' The categories structure becomes entry 76.
                m_structure.Add(lib_categoriasno.GetBookStructure(m_Assembly))


                'VeltaRix.Costeo---------------------------

                Dim acum_m As New CLS_Acum_M_Zalbeno_BAL
                ' The three costing structures add entries 77 to 79.
                m_structure.Add(acum_m.GetBookStructure(m_Assembly))


                Dim cond_acum As New CLS_CondicionalesAcum_M_Zalbeno_BAL
                m_structure.Add(cond_acum.GetBookStructure(m_Assembly))

                Dim cost_reglas As New CLS_ReglasConceptos_Zalbeno_BAL
                m_structure.Add(cost_reglas.GetBookStructure(m_Assembly))

                'VeltaRix.XmlNorberia-------------------
                Dim xml As New CLS_NominaXmlNorberia_BAL
                ' The XML structure and its INV variant add entries 80 and 81.
                m_structure.Add(xml.GetBookStructure(m_Assembly))
                m_structure.Add(xml.GetBookStructureINV(m_Assembly))


                ' In the full build, when no call throws, the list holds 81 entries: 24 shared
                ' ones and 57 from the non-temporal sections, in the order they were added.
                Return m_structure
            Catch ex As Exception
                ' This uses the same wrapping as ExecuteAssemblyBookStructure, so the caller sees
                ' only the prefixed message text and not the original exception.
                Dim errorString As String = String.Format("CLS_CHKZalbenoBAL.GetDefaultBookStruct: {0}", ex.Message)
                Console.WriteLine(errorString)
                Throw New Exception(errorString)
            End Try
        End Function

        ''' <summary>
        ''' Called from ExecuteAssemblyBookStructure as one step of the setup chain. It asks the
        ''' calculation-concepts class and the months class to set up their help defaults. Any
        ''' exception propagates to the caller's Catch block and ends the chain.
        ''' </summary>
        Private Sub InsertHelpDefault()
            Dim cc As New CLS_ConceptosCalculoBAL
            ' The calculation-concepts help default is set before either of the months calls is
            ' made.
            cc.SetHelpDefault()

            Dim cMeses As New CLS_MesesBAL

            ' Any value this call returns is discarded; only its effects matter here.
            cMeses.GetHelpIdMeses()

            ' Runs after the month call on the same CLS_MesesBAL instance. Any value it returns is
            ' also discarded.
            cMeses.GetHelpIdAnio()
        End Sub
    End Class


End Namespace
