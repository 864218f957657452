' Describes the Espirit payroll and HR module to the framework through overrides of
' CLS_AssemblyStructure. The name, description, icon and URL overrides return fixed values.
' GetDefaultBookStruct builds the module's list of book structures by asking one BAL object per
' catalog for its structure. ExecuteAssemblyBookStructure runs the base setup and then a fixed
' chain of install steps on this instance. Both multi-step methods catch any exception, print it
' to the console with a class-and-method prefix and rethrow it as a plain Exception that carries
' only that text.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.Zalbeno.BusinessLayer

Namespace ESPIRIT.Layers.BAL

    Partial Public Class CLS_CHKEspiritBAL
        Inherits CLS_AssemblyStructure
        ''' <summary>
        ''' m_Assembly is the key passed to every GetBookStructure call below, while m_AssemblyName
        ''' is what GetAssemblyName reports; both currently hold the same text but feed different
        ''' consumers.
        ''' </summary>
        Const m_Assembly As String = "Espirit"
        Const m_AssemblyName As String = "Espirit"
        Const m_AssemblyDescription As String = "Sistema de nómina y Recursos Humanos."
        Const m_AssemblyCode As String = "Espirit"
        Const mDefaultExe As String = "Espirit1.exe"

        Public ApplicationPath As String = ""

#Region "Version y Releases"

        ''' <summary>
        ''' Because this is a Const, its value is copied into any assembly that reads it at compile
        ''' time, so those callers must be rebuilt to see a new version string.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.6.1"

#End Region

#Region "Metodos Generales"


#Region "Componentes"

        ''' <summary>
        ''' Runs setup steps strictly in sequence on this instance; if any step throws, the steps
        ''' after it are skipped and nothing that already ran is undone.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            Dim result As Integer = 0
            Try
                ' The base method's return value is discarded; only an exception from it stops the
                ' chain.
                MyBase.ExecuteAssemblyBookStructure()
                Me.ChangeBookId()
                Me.ChangeBookHeaderTableName()
                ' InsertHelpDefault runs after the default records are inserted and before the
                ' subsets and processes.
                Me.InsertaRegistrosDefault()
                Me.InsertHelpDefault()
                Me.InsertaSubSetDefault()
                Me.InsertProcessDefault()
                Me.VerifyEspiritPermissions()
                Me.InstallBackgroundImage()

                ' Success always returns 0; failure is only ever signalled by the rethrown
                ' exception, never by a different return value.
                Return result
            Catch ex As Exception
                ' The new exception keeps only the message text, so callers cannot catch the
                ' original exception type or reach its stack through InnerException.
                Dim msg As String = String.Format("CLS_CHKEspiritBAL.ExecuteAssemblyBookStructure: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Overrides Function GetAssemblyDescription() As String
            Return m_AssemblyDescription
        End Function

        ''' <summary>
        ''' Returns the image stored in the project's resources under espirit_02, read through the
        ''' generated My.Resources property.
        ''' </summary>
        Public Overrides Function GetAssemblyIcon() As Image
            Return My.Resources.espirit_02
        End Function

        Public Overrides Function GetAssemblyName() As String
            Return m_AssemblyName
        End Function

        Public Overrides Function GetAssemblyUrl() As String
            Return "http://www.producto.example"
        End Function

        ''' <summary>
        ''' Builds a fresh list on every call by creating a new instance of each BAL and calling
        ''' GetBookStructure with m_Assembly; there are 45 Add calls, and their order is the order
        ''' of the result.
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            Try
                Dim Structs As New List(Of CLS_BookStructure)
                Dim BALTipoCalculo As New CLS_TipoCalculoBAL
                ' Entries are added as returned, so a Nothing from any GetBookStructure would
                ' enter the list unchanged and nothing removes duplicates.
                Structs.Add(BALTipoCalculo.GetBookStructure(m_Assembly))
                Dim BALConceptosCalculo As New CLS_ConceptosCalculoBAL
                Structs.Add(BALConceptosCalculo.GetBookStructure(m_Assembly))
                Dim BALCalculosTrabajadores As New CLS_TrabajadoresCalculoBAL
                Structs.Add(BALCalculosTrabajadores.GetBookStructure(m_Assembly))
                Dim BALTiposNomina As New CLS_TiposNominaBAL
                Structs.Add(BALTiposNomina.GetBookStructure(m_Assembly))
                Dim BALConceptos As New CLS_ConceptosBAL
                Structs.Add(BALConceptos.GetBookStructure(m_Assembly))
                Dim BALDepartamentos As New CLS_Departamentos_BAL
                Structs.Add(BALDepartamentos.GetBookStructure(m_Assembly))
                Dim BALTiposIntegracion As New CLS_TiposintegracionBAL
                Structs.Add(BALTiposIntegracion.GetBookStructure(m_Assembly))
                Dim BALHistorialMinimos As New CLS_HistorialMinimosBAL
                Structs.Add(BALHistorialMinimos.GetBookStructure(m_Assembly))
                Dim BALTipoIncapacidades As New CLS_TipoIncapacidadBAL
                Structs.Add(BALTipoIncapacidades.GetBookStructure(m_Assembly))
                Dim BALHistTrabTurnos As New CLS_HistTrabTurnosBAL
                Structs.Add(BALHistTrabTurnos.GetBookStructure(m_Assembly))
                Dim BALEscolaridad As New CLS_EscolaridadBAL
                Structs.Add(BALEscolaridad.GetBookStructure(m_Assembly))
                Dim BALContratos As New CLS_CatalogoContratosBAL
                Structs.Add(BALContratos.GetBookStructure(m_Assembly))
                Dim BALParametros As New CLS_ParametrosBAL
                Structs.Add(BALParametros.GetBookStructure(m_Assembly))
                Dim BALTablaArt114 As New CLS_TablaArt114BAL
                Structs.Add(BALTablaArt114.GetBookStructure(m_Assembly))
                Dim BALMHImssInfonavit As New CLS_ImssEInfonavitBAL
                Structs.Add(BALMHImssInfonavit.GetBookStructure(m_Assembly))
                Dim BALDRHumanos As New CLS_DatosRecHumanosBAL
                Structs.Add(BALDRHumanos.GetBookStructure(m_Assembly))
                Dim BALDatosNomina As New CLS_DatosNominaBAL
                Structs.Add(BALDatosNomina.GetBookStructure(m_Assembly))
                Dim BALDatosExtras As New CLS_DatosExtrasBAL
                Structs.Add(BALDatosExtras.GetBookStructure(m_Assembly))
                Dim BALClasificacionBajas As New CLS_ClasificacionBajaBAL
                Structs.Add(BALClasificacionBajas.GetBookStructure(m_Assembly))
                Dim BALMovsAfiliatorios As New CLS_MovAfiliatoriosBAL
                Structs.Add(BALMovsAfiliatorios.GetBookStructure(m_Assembly))
                Dim BALHistTrabSucursales As New CLS_HistTrabSucursalesBAL
                Structs.Add(BALHistTrabSucursales.GetBookStructure(m_Assembly))
                Dim BALHistTrabDepto As New CLS_HistTrabDeptoBAL
                Structs.Add(BALHistTrabDepto.GetBookStructure(m_Assembly))
                Dim BALTipoAusentismo As New CLS_TipoAusentismoBAL
                Structs.Add(BALTipoAusentismo.GetBookStructure(m_Assembly))
                Dim BALTipoDocumento As New CLS_TipoDocumentoBAL
                Structs.Add(BALTipoDocumento.GetBookStructure(m_Assembly))
                Dim BALEntidadFederativa As New CLS_EntidadFederativaBAL
                Structs.Add(BALEntidadFederativa.GetBookStructure(m_Assembly))
                Dim BALHorasExtra As New CLS_HorasExtraBAL
                Structs.Add(BALHorasExtra.GetBookStructure(m_Assembly))
                Dim BALTiposFin As New CLS_TiposFiniquitosBAL
                Structs.Add(BALTiposFin.GetBookStructure(m_Assembly))
                Dim BALCentroCostos As New CLS_CentroCostosBAL
                Structs.Add(BALCentroCostos.GetBookStructure(m_Assembly))
                Dim BALPuestos As New CLS_PuestosBAL
                Structs.Add(BALPuestos.GetBookStructure(m_Assembly))
                Dim BALSucursal As New CLS_SucursalBAL
                Structs.Add(BALSucursal.GetBookStructure(m_Assembly))
                Dim BALTiposBajas As New CLS_TiposBajasBAL
                Structs.Add(BALTiposBajas.GetBookStructure(m_Assembly))
                Dim BALCuotasImss As New CLS_CuotasImssBAL
                Structs.Add(BALCuotasImss.GetBookStructure(m_Assembly))
                Dim BALMeses As New CLS_MesesBAL
                Structs.Add(BALMeses.GetBookStructure(m_Assembly))
                Dim BALTablasArt113y115 As New CLS_TablasArt113Y115BAL
                Structs.Add(BALTablasArt113y115.GetBookStructure(m_Assembly))
                Dim BALConceptosExcentos As New CLS_ConceptosExcentosBAL
                Structs.Add(BALConceptosExcentos.GetBookStructure(m_Assembly))
                Dim BALTipoPago As New CLS_TipoPagoBAL
                Structs.Add(BALTipoPago.GetBookStructure(m_Assembly))
                Dim BALABCTrabajadores As New CLS_ABCTrabajadoresBAL
                Structs.Add(BALABCTrabajadores.GetBookStructure(m_Assembly))
                Dim BALTipoMovimiento As New CLS_TipoMovimientoBAL
                Structs.Add(BALTipoMovimiento.GetBookStructure(m_Assembly))
                Dim BALAusentismoTrabajador As New CLS_AusentismoTrabajadorBAL
                Structs.Add(BALAusentismoTrabajador.GetBookStructure(m_Assembly))
                Dim BALDatosEmpresas As New CLS_DatosEmpresasBAL
                Structs.Add(BALDatosEmpresas.GetBookStructure(m_Assembly))
                Dim BALCausaCambioPuesto As New CLS_CausaCambioPuestoBAL
                Structs.Add(BALCausaCambioPuesto.GetBookStructure(m_Assembly))
                Dim BALPeriodos As New CLS_PeriodosBAL
                Structs.Add(BALPeriodos.GetBookStructure(m_Assembly))
                Dim BALHistTrabPuestos As New CLS_HistTrabPuestosBAL
                Structs.Add(BALHistTrabPuestos.GetBookStructure(m_Assembly))
                Dim BALRegistrosPatronales As New CLS_RegistrosPatronalesBAL
                Structs.Add(BALRegistrosPatronales.GetBookStructure(m_Assembly))
                Dim BALCausasSeparacion As New CLS_CausasSeparacionBAL
                Structs.Add(BALCausasSeparacion.GetBookStructure(m_Assembly))

                ' A list is returned only when every constructor and GetBookStructure call
                ' succeeded; a failure at any entry discards the entries built so far.
                Return Structs
            Catch ex As Exception
                ' Uses the same wrapping as ExecuteAssemblyBookStructure: the text is prefixed
                ' with the class and method name, written to the console, and rethrown as a plain
                ' Exception.
                Dim msg As String = String.Format("CLS_CHKEspiritBAL.GetDefaultBookStruct: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Creates a new CLS_ConceptosCalculoBAL and calls its SetHelpDefault; it has no handler of
        ''' its own, so an error here goes to the catch block of ExecuteAssemblyBookStructure and
        ''' stops the steps that follow.
        ''' </summary>
        Private Sub InsertHelpDefault()
            Dim BalAyuda As New CLS_ConceptosCalculoBAL
            BalAyuda.SetHelpDefault()
        End Sub

#End Region

#End Region

    End Class

End Namespace
