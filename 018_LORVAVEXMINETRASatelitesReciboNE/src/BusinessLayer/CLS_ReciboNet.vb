' Installs and keeps up to date the electronic payroll-receipt module on top of the shared
' assembly-structure base class. ExecuteAssemblyBookStructure opens a connection set and runs the
' base setup. It then runs a long fixed sequence of schema checks, default data, stored
' procedures, reports, menu and ribbon entries, files on disk and a key rewrite, committing once
' at the end or rolling back when any step throws. GetDefaultBookStruct supplies the book
' structures the module owns, and the small getters return its name, description, icon and site.
' The constant assembly name links all of these: it keys the book structures, captions the menu
' and ribbon roots, and becomes the display name of the payroll mail templates. Most helpers check
' for existing rows, procedures, files or versions before creating anything, but the menu builder
' and the mail-template rename act on every run.
Imports System.Drawing.Imaging
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.AssemblyStructures
Imports LORVAVEX.PROCNASA.Clases
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
	''' <summary>
	''' Module descriptor that the host drives through the overridden members of
	''' CLS_AssemblyStructure; every private helper below is reached only from
	''' ExecuteAssemblyBookStructure, except the public TEST and CreateReportGetTimbrados.
	''' </summary>
	Public Class CLS_ReciboNet
		Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure


#Region "DECLARACIONES"

		''' <summary>
		''' Used as the book-structure key, the menu root caption and owner tag, the ribbon root
		''' description and the mail template display name, so changing it makes the ribbon check
		''' and the existing data stop matching.
		''' </summary>
		Const m_AssemblyName As String = "ReciboNET"
		Const m_AssemblyDescription As String = "Módulo de Recibos Electrónicos."

		''' <summary>
		''' Executables the menu options launch: some options run this module's program and others
		''' run the invoicing program, chosen option by option in VerifyReciboNetMenu.
		''' </summary>
		Const mDefaultReciboNetExe As String = "ReciboNET.exe"
		Const mDefaultFacturakExe As String = "eFacturas.exe"
		''factura
		Private Const CppInstaller As String = "vcredist_x86.exe"
		Private Const OpenSSLInstaller As String = "Win32OpenSSL_Light-0_9_8i.exe"
		Private Const OpenSSLExecutablePath As String = "C:\OpenSSL\bin\openssl.exe"

#End Region

		''' <summary>
		''' Returns 1 after a full committed setup. When every public property of the new connection
		''' set is Nothing, the If body is skipped and the function falls out with the Integer
		''' default of 0, having done nothing.
		''' </summary>
		Public Overrides Function ExecuteAssemblyBookStructure() As Integer

			Dim ChkConx As CLS_CHKConnections
			Try

				' StartConnectionsAndTransactions must run before the reflection check below,
				' because that check reads the properties it fills in.
				ChkConx = New CLS_CHKConnections
				ChkConx.StartConnectionsAndTransactions()

				' Reflection over every public property of the connection object: the result is
				' True only when all of them are still Nothing, which is treated as "no connection
				' could be opened".
				Dim vdbCodex As Boolean = ChkConx.GetType.GetProperties().All(Function(codex As Reflection.PropertyInfo) codex.GetValue(ChkConx) Is Nothing)

				If vdbCodex = False Then
					' Assigned before the base call and every later step, so the shared helper
					' already holds this connection set when they run, and the commit or rollback
					' below closes the same object.
					SqlHelper.CHKConnections = ChkConx
					MyBase.ExecuteAssemblyBookStructure()
					MOD_Funciones.VerifyDataBase()

					' Table alterations come before VerifyData and the default-type checks, so
					' those later inserts can rely on the altered columns.
					Dim oCertificateBAL As New CLS_CertificadoBAL
					oCertificateBAL.AlterTableCertificateTable()

					Dim oTipoComprobanteBAL As New CLS_TipoComprobanteBAL
					oTipoComprobanteBAL.AlterTableFieldReport()

					Dim oTemplateBAL As New CLS_PrintTemplateBAL
					oTemplateBAL.AlterTableFieldTemplate()

					Dim oAddendaBAL As New Facturak.BusinessLayer.CLS_AddendaBAL
					oAddendaBAL.AlterTableFieldAddenda()

					' Default currency, addenda types and mail template settings are seeded here,
					' before ModifyMailTemplateReciboNET renames templates further down.
					CLS_Currency.VerifyData()
					CLS_AddendaTypeBAL.VerifyData()
					CLS_MailTemplateBAL.VerifyDefaultTemplatesCfg()

					'Modificado para garantizar que siempre existan las configuraciones basicas ReciboNET= para los comprobantes
					'"< CLASE: cls_consola.vb | FUNCIÓN: InitializeApplicationKernel | Descripción: Verificar si ya se hicieron las tablas en SAT>"
					oTipoComprobanteBAL.VerifyReciboNEtCFDTypes()
					'FIN Modificado para garantizar que siempre existan las configuraciones basicas ReciboNET"

					'MODIFICADO CFDi 3.3"> Verificar si ya se hicieron las tablas generales y las del SAT
					CLS_TipoNominaBAL.InsertDefaultValues()
					CLS_QRCodeBAL.AlterTableFieldQRCode()

					Dim oTipoOperacion As New CLS_TipoOperacionBAL
					oTipoOperacion.VerifyDefaultCFDTypes()
					'"MODIFICADO RECIBONET 1.0 ModifyMailTemplateReciboNET"
					ModifyMailTemplateReciboNET()
					'"MODIFICADO RECIBONET 1.0 ExecuteDefaultStoredProcedures"
					ExecuteDefaultStoredProcedures()


					' Creates the invoice-control table before the report and catalogue steps that
					' follow.
					Interfaces.CLS_InvoiceControlBAL.CreateInvoiceControlTable()
					Dim oQrBal As New CLS_QRCodeBAL
					oQrBal.VerifyQRCodeProcedure()


					Dim oReciboNetRep As New CLS_BasicReciboNetReportsBAL
					oReciboNetRep.CreateReports()

					Dim oConfiguracionPac As New CLS_ConfiguracionPacBAL
					' Default provider settings are ensured through the shared method; the
					' instance created on the line above takes no part in it.
					CLS_ConfiguracionPacBAL.DefaultValue()

					Dim oCatalogos As New CLS_CatalogosSAT_BAL
					oCatalogos.GetCatalogueSAT(False)

					Dim oCuentaPagoBAL As New CLS_CuentaPagoBAL
					oCuentaPagoBAL.GetDefaultData()

					' Order matters: the ribbon step looks up menu options by caption in the
					' menu-option table, so the menu must be built first or the ribbon lookups
					' find no rows.
					VerifyReciboNetMenu()

					VerifyReciboNETRibbon()

					CLS_eFacturacion.InstallOpenSSLLibrary()
					InstallBackgroundImage()


					' Runs after the stored procedures and reports are in place; it rewrites the
					' payroll key of older receipts only once per row, guarded by the version
					' column.
					NormalizeClaveNominaField()
					' Any exception inside CreateTmpFolder is swallowed, so a missing or read-only
					' C: drive never stops the commit below.
					CreateTmpFolder()

					Dim oFacturasCancelacionBAL As New CLS_FacturasCancelacion_BAL
					oFacturasCancelacionBAL.UpdateFields()

					CLS_CancelacionCFDI.VerifySeriesCancelacionEmitidas()

					' A single commit covers every step above; the setup is only reported as done
					' (1) once it succeeds.
					ChkConx.CloseWithCommit()
					Return 1
				End If

			Catch wEx As Exception
				' Rolls back only when the shared helper has a connection set and the local one
				' exists. The new exception keeps the message but not the original type or stack
				' trace.
				If SqlHelper.CHKConnections IsNot Nothing AndAlso ChkConx IsNot Nothing Then
					ChkConx.CloseWithRollBack()
				End If
				Throw New Exception(wEx.Message)
			End Try
		End Function


		''' <summary>
		''' MODIFICADO RECIBONET 1.0
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
			' The function name serves as the result variable; each line adds one structure, so
			' the list order is the order of these calls.
			GetDefaultBookStruct = New List(Of CLS_BookStructure)()

			Dim oTipoNomina As New CLS_TipoNominaBAL
			GetDefaultBookStruct.Add(oTipoNomina.GetBookStructure(m_AssemblyName))
			Dim holdBAL As New CLS_GeneralConfigBAL
			GetDefaultBookStruct.Add(holdBAL.GetBookStructure(m_AssemblyName))

			Dim oReciboBAL As New CLS_ReciboBAL
			GetDefaultBookStruct.Add(oReciboBAL.GetBookStructure(m_AssemblyName))

			Dim oBitacoraBal As New CLS_BitacoraBAL
			GetDefaultBookStruct.Add(oBitacoraBal.GetBookStructure(m_AssemblyName))

			Dim oTipoCFDBAL As New CLS_TipoComprobanteBAL
			' The comprobante-type and operation-type structures take no assembly name, unlike the
			' other entries.
			GetDefaultBookStruct.Add(oTipoCFDBAL.GetTipoOperacionBookStructure)

			Dim oTipoOperacion As New CLS_TipoOperacionBAL
			GetDefaultBookStruct.Add(oTipoOperacion.GetTipoOperacionBookStructure)

			Dim oCompaniaBAL As New CLS_CompaniaBAL
			GetDefaultBookStruct.Add(oCompaniaBAL.GetCompanyInfoBookStructure(m_AssemblyName))

			Dim oSucursalBAL = New CLS_SucursalBAL
			GetDefaultBookStruct.Add(oSucursalBAL.GetSucursalesBookStructure(m_AssemblyName))

			Dim oCertificateBAL As New CLS_CertificadoBAL
			GetDefaultBookStruct.Add(oCertificateBAL.GetCertificateBookStructure(m_AssemblyName))

			Dim oSerieBAL As New CLS_SerieBAL
			GetDefaultBookStruct.Add(oSerieBAL.GetSeriesBookStructure(m_AssemblyName))

			Dim oMailTemplateBAL As New CLS_MailTemplateBAL
			GetDefaultBookStruct.Add(oMailTemplateBAL.GetEmailBookStructure(m_AssemblyName))

			Dim oConfigBAL As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
			GetDefaultBookStruct.Add(oConfigBAL.GetBookStructure(m_AssemblyName))

			Dim oQrBAL As New CLS_QRCodeBAL
			GetDefaultBookStruct.Add(oQrBAL.GetBookStructure(m_AssemblyName))

			Dim oTemplateBAL As New CLS_PrintTemplateBAL
			GetDefaultBookStruct.Add(oTemplateBAL.GetPrintTemplatesBookStructure(m_AssemblyName))

			Dim oPrintRuleBAL As New CLS_PrintRuleBAL
			GetDefaultBookStruct.Add(oPrintRuleBAL.GetPrintRulesBookStructure(m_AssemblyName))

			Dim oAddendaBAL As New Facturak.BusinessLayer.CLS_AddendaBAL
			GetDefaultBookStruct.Add(oAddendaBAL.GetBookStructure(m_AssemblyName))

			Dim oAddendaTypeBAL As New CLS_AddendaTypeBAL
			GetDefaultBookStruct.Add(oAddendaTypeBAL.GetBookStructure(m_AssemblyName))

			Dim oMailRulerBAL As New CLS_EmailRulerBAL
			GetDefaultBookStruct.Add(oMailRulerBAL.GetBookStructure(m_AssemblyName))

			Dim oCurrencyBAL As New DefaultBooks.CLS_Currency
			GetDefaultBookStruct.Add(oCurrencyBAL.GetBookStructure(m_AssemblyName))

			'MODIFICADO RECIBONET 1.0
			GetDefaultBookStruct.Add(CLS_ConfiguracionPacBAL.GetBookStructure(m_AssemblyName))


			'cargar las tablas de catalogos SAT
			Dim oSATBancosBAL As New CLS_SATBancosBAL
			' SAT catalogue structures follow; each BAL returns its structure under the same
			' assembly name.
			GetDefaultBookStruct.Add(oSATBancosBAL.GetBookStructure(m_AssemblyName))

			Dim oSATEstados As New CLS_SATEstadosBAL
			GetDefaultBookStruct.Add(oSATEstados.GetBookStructure(m_AssemblyName))

			Dim oSAtOrigenRecursoBAL As New CLS_SATOrigenRecursoBAL
			GetDefaultBookStruct.Add(oSAtOrigenRecursoBAL.GetBookStructure(m_AssemblyName))

			Dim oSAtPeriodicidadBAL As New CLS_SATPeriodicidadPagoBAL
			GetDefaultBookStruct.Add(oSAtPeriodicidadBAL.GetBookStructure(m_AssemblyName))

			Dim oSATRegimenFiscal As New CLS_SATRegimenFiscalBAL
			GetDefaultBookStruct.Add(oSATRegimenFiscal.GetBookStructure(m_AssemblyName))

			Dim oSATTipoContrato As New CLS_SATTipoContratoBAL
			GetDefaultBookStruct.Add(oSATTipoContrato.GetBookStructure(m_AssemblyName))

			Dim oSATTipoDeduc As New CLS_SATTipoDeduccionBAL
			GetDefaultBookStruct.Add(oSATTipoDeduc.GetBookStructure(m_AssemblyName))

			Dim oSATTipoHoras As New CLS_SATTipoHorasBAL
			GetDefaultBookStruct.Add(oSATTipoHoras.GetBookStructure(m_AssemblyName))

			Dim oSATTipoincapacidad As New CLS_SATTipoIncapacidadBAL
			GetDefaultBookStruct.Add(oSATTipoincapacidad.GetBookStructure(m_AssemblyName))

			Dim oSATTipojornada As New CLS_SATTipoJornadaBAL
			GetDefaultBookStruct.Add(oSATTipojornada.GetBookStructure(m_AssemblyName))

			Dim oSatTipoNomina As New CLS_SATTipoNominaBAL
			GetDefaultBookStruct.Add(oSatTipoNomina.GetBookStructure(m_AssemblyName))

			Dim oSATOtrosPagos As New CLS_SATTipoOtroPagoBAL
			GetDefaultBookStruct.Add(oSATOtrosPagos.GetBookStructure(m_AssemblyName))

			Dim oSAtTipoPercepcion As New CLS_SATTipoPercepcionBAL
			GetDefaultBookStruct.Add(oSAtTipoPercepcion.GetBookStructure(m_AssemblyName))

			Dim oSatTipoRegimen As New CLS_SATTipoRegimenBAL
			GetDefaultBookStruct.Add(oSatTipoRegimen.GetBookStructure(m_AssemblyName))

			Dim oRiesgoPuesto As New CLS_SATRiesgoPuestoBAL
			GetDefaultBookStruct.Add(oRiesgoPuesto.GetBookStructure(m_AssemblyName))
			' Constructed and used inline; the instance is not kept.
			GetDefaultBookStruct.Add(New CLS_CuentaPagoBAL().GetBookStructure(m_AssemblyName))

			Dim oFolioBAL As New CLS_FoliosControlBAL
			GetDefaultBookStruct.Add(oFolioBAL.GetBookStructure(m_AssemblyName))

			Dim oCancelacionFacBAL As New CLS_FacturasCancelacion_BAL
			GetDefaultBookStruct.Add(oCancelacionFacBAL.GetBookStructure(m_AssemblyName))

		End Function

		Public Overrides Function GetAssemblyDescription() As String
			Return m_AssemblyDescription
		End Function

		''' <summary>
		''' Icon comes from the project's embedded resources, so replacing it means changing the
		''' resource, not a file.
		''' </summary>
		Public Overrides Function GetAssemblyIcon() As Image
			Return My.Resources.recibonet_02
		End Function

		Public Overrides Function GetAssemblyName() As String
			Return m_AssemblyName
		End Function

		Public Overrides Function GetAssemblyUrl() As String
			Return "http://www.recibos-electronicos.example"
		End Function

		''' <summary>
		''' Builds the module menu tree from ids: each CreateMenuItem returns the new node's id,
		''' which becomes the parent argument of its children. The create calls run on every setup
		''' without checking the lookup result, and any exception is rethrown with its message only.
		''' </summary>
		Private Sub VerifyReciboNetMenu()
			Try
				Dim iFacturak As Integer
				Dim iConfiguracion As Integer
				Dim iConfBasica As Integer
				Dim iConfiguracionAvanzada As Integer
				Dim iOpeBasica As Integer
				Dim iReciboNet As Integer
				Dim iReciboNetProc As Integer

				'Buscar si ya esta creado el menu 
				Dim currentInfo As New CLS_MenuInfo()
				currentInfo.OptionName = m_AssemblyName
				currentInfo.ParentId = 0

				Dim oMenuBal As New CLS_MENU
				Dim items As List(Of CLS_MenuInfo) = oMenuBal.FindBy(currentInfo)
				Dim oReportsBAL As New CLS_ReportBAL

				'Crear menu de RECIBONET
				iFacturak = oMenuBal.CreateMenuItem(0, m_AssemblyName, "", m_AssemblyName)
				' Configuración holds three groups: Inicializa Sistema, Configuración Básica and
				' Configuración Avanzada.
				iConfiguracion = oMenuBal.CreateMenuItem(iFacturak, "Configuración", "", m_AssemblyName)

				Dim iInicializa As Integer = oMenuBal.CreateMenuItem(iConfiguracion, "Inicializa Sistema", "", m_AssemblyName)
				' CreateMenuOption arguments: parent id, caption, an empty field, launch type
				' "EXE", executable, argument string, icon bytes or Nothing, help link, owner.
				' String.Format("{0}", x) returns x unchanged. Every argument string starts with
				' the same two tokens and ends with a code specific to the screen it opens.
				Dim iInicializaSist As Integer = oMenuBal.CreateMenuOption(iInicializa, "Asistente de configuración inicial", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AALA", Nothing, "http://ayuda.example/videos/asistente-inicial", m_AssemblyName)

				Dim iCFDI As Integer

				' Same caption as the option under Configuración Avanzada, but with a different
				' trailing code, so the two entries do not pass identical arguments.
				iCFDI = oMenuBal.CreateMenuOption(iInicializa, "Configuracion de facturacion", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AAK2", Nothing, "http://ayuda.example/videos/configuracion-facturacion", m_AssemblyName)
				Dim iFacturaAddenda As Integer = oMenuBal.CreateMenuOption(iInicializa, "Configuracion de General", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAB", Nothing, "http://ayuda.example/videos/configuracion-general", m_AssemblyName)
				Dim iEmpresa As Integer = oMenuBal.CreateMenuOption(iInicializa, "Datos de la Empresa", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AA", Nothing, "http://ayuda.example/videos/datos-empresa", m_AssemblyName)
				Dim iSuc As Integer = oMenuBal.CreateMenuOption(iInicializa, "Sucursales", "", "EXE", String.Format("{0}", mDefaultFacturakExe), _
																"&USR &PASS AC", Nothing, "http://ayuda.example/videos/sucursales", m_AssemblyName)
				Dim iCertificados As Integer = oMenuBal.CreateMenuOption(iInicializa, "Certificados", "", "EXE",
																String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AD", Nothing, "http://ayuda.example/videos/certificados", m_AssemblyName)
				Dim iSerie As Integer = oMenuBal.CreateMenuOption(iInicializa, "Series/Folios", "", "EXE",
																String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AE", Nothing, "http://ayuda.example/videos/series-folios", m_AssemblyName)
				Dim iTemplates As Integer = oMenuBal.CreateMenuOption(iInicializa, "Formatos de Impresión", "", "EXE", String.Format("{0}", mDefaultFacturakExe), _
																"&USR &PASS AG", Nothing, "http://ayuda.example/videos/formatos-impresion", m_AssemblyName)
				Dim iCorreos As Integer = oMenuBal.CreateMenuOption(iInicializa, "Plantillas de correo", "", "EXE",
																String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AF", Nothing, "http://ayuda.example/videos/plantillas-correo", m_AssemblyName)

				Dim iControlFolio As Integer = oMenuBal.CreateMenuOption(iInicializa, "Control de Folios", "", "EXE",
																String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AE3", Nothing, "", m_AssemblyName)


				' Repeats several Inicializa Sistema options with the same executable and code, so
				' the same screens are reachable from both groups.
				iConfBasica = oMenuBal.CreateMenuItem(iConfiguracion, "Configuración Básica", "", m_AssemblyName)
				Dim iEmpresaBsk As Integer = oMenuBal.CreateMenuOption(iConfBasica, "Datos de la Empresa", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AA", Nothing, "http://ayuda.example/videos/datos-empresa", m_AssemblyName)
				Dim iSucBsk As Integer = oMenuBal.CreateMenuOption(iConfBasica, "Sucursales", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AC", Nothing, "http://ayuda.example/videos/sucursales", m_AssemblyName)
				Dim iCertificadosbsk As Integer = oMenuBal.CreateMenuOption(iConfBasica, "Certificados", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AD", Nothing, "http://ayuda.example/videos/certificados", m_AssemblyName)
				Dim iSeriebsk As Integer = oMenuBal.CreateMenuOption(iConfBasica, "Series/Folios", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AE", Nothing, "http://ayuda.example/videos/series-folios", m_AssemblyName)

				Dim iControlFoliobsk As Integer = oMenuBal.CreateMenuOption(iConfBasica, "Control de Folios", "", "EXE",
																String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AE3", Nothing, "", m_AssemblyName)

				iConfiguracionAvanzada = oMenuBal.CreateMenuItem(iConfiguracion, "Configuración Avanzada", "", m_AssemblyName)

				' Unlike most options in this method, the general-configuration entries launch
				' this module's own executable rather than the invoicing one.
				Dim iCFDiAva As Integer = oMenuBal.CreateMenuOption(iConfiguracionAvanzada, "Configuracion de facturacion", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS AAK", Nothing, "http://ayuda.example/videos/configuracion-facturacion", m_AssemblyName)
				Dim iFacturaAddendaAva As Integer = oMenuBal.CreateMenuOption(iConfiguracionAvanzada, "Configuracion de General", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAB", Nothing, "http://ayuda.example/videos/configuracion-general", m_AssemblyName)

				'Menu de recibos 
				iReciboNet = oMenuBal.CreateMenuItem(iFacturak, "Operación", "", m_AssemblyName)

				' Operación → Diaria holds the daily options; these are the only ones given icons,
				' each an embedded PNG resource converted to a byte array.
				iOpeBasica = oMenuBal.CreateMenuItem(iReciboNet, "Diaria", "", m_AssemblyName)
				' The captions of this option and the five Diaria options below are looked up by
				' exact text in VerifyReciboNETRibbon, so renaming one here requires the same
				' change there.
				Dim iRecibosImportar As Integer = oMenuBal.CreateMenuOption(iOpeBasica, "Importacion de recibos", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAA", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.ImportRecibos, ImageFormat.Png), "http://ayuda.example/videos/importacion-recibos", m_AssemblyName)

				Dim iFacturasPen As Integer = oMenuBal.CreateMenuOption(iOpeBasica, "Recibos Pendientes de Enviar", "", "EXE", String.Format("{0}", mDefaultFacturakExe), "&USR &PASS CCA", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Email_Send, ImageFormat.Png), "http://ayuda.example/videos/recibos-pendientes", m_AssemblyName)

				Dim iFacturasCanceladas As Integer = oMenuBal.CreateMenuOption(iOpeBasica, "Recibos Canceladas", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAJ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Delete, ImageFormat.Png), "http://ayuda.example/videos/recibos-cancelados", m_AssemblyName)

				Dim iFacturasRel As Integer = oMenuBal.CreateMenuOption(iOpeBasica, "Recibos Generados", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAF", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Check, ImageFormat.Png), "", m_AssemblyName)
				Dim iReporteImpuesto As Integer = oMenuBal.CreateMenuOption(iOpeBasica, "Reporte de Impuesto", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAP", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Check, ImageFormat.Png), "", m_AssemblyName)
				Dim iReporteConceptos As Integer = oMenuBal.CreateMenuOption(iOpeBasica, "Reporte de Conceptos / SAT", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAQ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Check, ImageFormat.Png), "", m_AssemblyName)


				' Procesos holds maintenance options that take no icon or help link.
				iReciboNetProc = oMenuBal.CreateMenuItem(iFacturak, "Procesos", "", m_AssemblyName)

				Dim iImportacionXML As Integer = oMenuBal.CreateMenuOption(iReciboNetProc, "Importacion de xml", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAH", Nothing, "", m_AssemblyName)
				Dim iDepuraRecibos As Integer = oMenuBal.CreateMenuOption(iReciboNetProc, "Depurar eRecibos", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAI", Nothing, "", m_AssemblyName)
				Dim iVerifyTables As Integer = oMenuBal.CreateMenuOption(iReciboNetProc, "Verificacion de Tablas", "", "EXE", mDefaultReciboNetExe, "&USR &PASS RECIBONET_CHK", Nothing, "", m_AssemblyName)
				Dim iCargaxlsSat As Integer = oMenuBal.CreateMenuOption(iReciboNetProc, "Descarga Cátalogos Sat", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAN", Nothing, "", m_AssemblyName)

				' Runs after all menu nodes exist, as the last step of the menu build.
				Dim holdBal As New CLS_GeneralConfigBAL
				holdBal.UpdateParams()

			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Creates the ribbon tree once: a root (ItemType 0), two groups (ItemType 1) and option
		''' buttons (ItemType 2) that point at menu options by id. When a ribbon row described by
		''' the assembly name already exists, nothing is inserted.
		''' </summary>
		Private Sub VerifyReciboNETRibbon()

			Dim oRibbonBAL As New CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
			Dim RibbonInfo As CLS_RibbonConfigurationInfo
			' Read outside the Try, so a failure here propagates with its original exception
			' instead of the rewrapped one.
			Dim oTable As DataTable = oRibbonBAL.GetSimpleTable
			Dim vExists As Array

			Try

				' Filters the ribbon table on the Description column, equal to the assembly name;
				' one or more matches means the ribbon was already built.
				vExists = oTable.Select("Description = '" & m_AssemblyName & "'")

				If vExists.Length <= 0 Then
					Dim iRootItem As Integer
					Dim iMenuItem As Integer
					RibbonInfo = New CLS_RibbonConfigurationInfo()
					With RibbonInfo
						.Descripcion = m_AssemblyName
						.ParentId = 0
						.Order = 0
						.ItemType = 0
					End With

					' InsertParent returns the new row's id, which becomes the ParentId of the
					' groups; group ids in turn parent the buttons.
					iRootItem = oRibbonBAL.InsertParent(RibbonInfo)

					RibbonInfo = New CLS_RibbonConfigurationInfo()
					With RibbonInfo
						.Descripcion = "Importación"
						.ParentId = iRootItem
						.Order = 0
						.ItemType = 1
					End With
					iMenuItem = oRibbonBAL.InsertParent(RibbonInfo)

					Dim sOptions As New List(Of String)
					sOptions.Add("Importacion de recibos")
					' Menu options as built by VerifyReciboNetMenu; column 0 is read as the option
					' id and column 1 as its description, by position.
					Dim oMenuOptions As DataTable = oRibbonBAL.GetOptionMenu()
					Dim codigoOption As Integer
					Dim descOpt As String
					Dim currentRow As DataRow
					For Each xItem As String In sOptions
						RibbonInfo = New CLS_RibbonConfigurationInfo()
						' Select returns an array of matching rows and GetValue(0) takes the
						' first. If the caption is not in the menu table, GetValue(0) throws, and
						' the catch below rethrows it, ending the ribbon build.
						currentRow = CType(oMenuOptions.Select(String.Format("Opcion = '{0}'", xItem)).GetValue(0), Data.DataRow)
						codigoOption = CInt(currentRow(0))
						descOpt = CStr(currentRow(1))
						With RibbonInfo
							.Descripcion = descOpt
							.ItemType = 2
							.MenuOptionId = codigoOption
							.Order = 0
							.ParentId = iMenuItem
						End With
						oRibbonBAL.InsertChild(RibbonInfo)
					Next

					' Second group, ordered after Importación (Order 1 against 0); all buttons
					' inside both groups use Order 0.
					RibbonInfo = New CLS_RibbonConfigurationInfo()
					With RibbonInfo
						.Descripcion = "Reportes"
						.ParentId = iRootItem
						.Order = 1
						.ItemType = 1
					End With
					iMenuItem = oRibbonBAL.InsertParent(RibbonInfo)


					sOptions = New List(Of String)
					sOptions.Add("Recibos Pendientes de Enviar")
					sOptions.Add("Recibos Canceladas")
					sOptions.Add("Recibos Generados")
					sOptions.Add("Reporte de Impuesto")
					sOptions.Add("Reporte de Conceptos / SAT")
					' Each caption must match a Diaria menu caption exactly, including "Recibos
					' Canceladas" and "Reporte de Conceptos / SAT".
					For Each xItem As String In sOptions
						RibbonInfo = New CLS_RibbonConfigurationInfo()
						Dim currentRow2 = CType(oMenuOptions.Select(String.Format("Opcion = '{0}'", xItem)).GetValue(0), Data.DataRow)
						If currentRow2 IsNot Nothing Then
							Dim codigoOption2 As Integer
							Dim descOpt2 As String

							codigoOption2 = CInt(currentRow2(0))
							descOpt2 = CStr(currentRow2(1))
							With RibbonInfo
								.Descripcion = descOpt2
								.ItemType = 2
								.MenuOptionId = codigoOption2
								.Order = 0
								.ParentId = iMenuItem
							End With
							oRibbonBAL.InsertChild(RibbonInfo)
						End If
					Next
				End If

			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub


		''' <summary>
		''' Finds the operation type described as payroll receipts and renames every mail template
		''' of that type. It runs on every setup, so edits to those templates' display name or
		''' subject are overwritten each time.
		''' </summary>
		Private Sub ModifyMailTemplateReciboNet()

			'Modificado "< CLASE: cls_consola.vb | FUNCIÓN: InitializeApplicationKernel | Descripción: Verificar si ya se hicieron las tablas en SAT>"
			Dim odtCodigos As New CLS_BookDataset("eFact_OperType")
			Dim currentRows() As DataRow
			Dim typeCode As Integer

			' No table or no rows leaves the templates untouched.
			If odtCodigos.HeaderTable IsNot Nothing AndAlso odtCodigos.HeaderTable.Rows.Count > 0 Then
				' Only the first matching row is used; its NUM_DOC becomes the operation code
				' compared with each template's OperationType.
				currentRows = odtCodigos.HeaderTable.Select("TypeDescription = 'RECIBOS DE NOMINA'")
				If currentRows.Length > 0 Then
					typeCode = CInt(currentRows(0)("NUM_DOC"))
					' A zero or negative code skips the rename.
					If typeCode > 0 Then
						'Modificado "< CLASE: cls_consola.vb | FUNCIÓN: InitializeApplicationKernel | Descripción: Sustituir la palabra Facturak por ReciboNET>"
						Dim oMailTemplateBAL As New Facturak.BusinessLayer.CLS_MailTemplateBAL
						Dim templates As New List(Of Facturak.EntityObjects.CLS_MailTemplateInfo)
						templates = oMailTemplateBAL.GetMailTemplates()
						For Each xTemplate As Facturak.EntityObjects.CLS_MailTemplateInfo In templates
							' Templates of other operation types are skipped; each match is saved
							' individually as soon as it is changed.
							If xTemplate.OperationType = typeCode Then
								xTemplate.DisplayName = m_AssemblyName
								xTemplate.Subject = "Recibo Electronico"
								oMailTemplateBAL.Save(xTemplate)
							End If
						Next
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' Runs the drop script resource first, then creates each report procedure from its
		''' resource only if the name is absent, and finally registers the stamped-receipts report.
		''' Any exception propagates to the caller, which rolls back.
		''' </summary>
		Private Sub ExecuteDefaultStoredProcedures()
			Try
				' Because the existence checks run after this script, any procedure it drops is
				' recreated from its resource in the same call.
				SqlHelper.ExecuteNonQuery(My.Resources.DropStored_Procedures, CONFIG.SystemConnectionString, 9999)
				' The name checked must be exactly the one the resource script creates; otherwise
				' the check never finds it and the script runs on every setup.
				If Not SqlHelper.StoreProcedureExists("USP_RPT_GetDeducciones") Then
					SqlHelper.ExecuteNonQuery(My.Resources.GetDeducciones, CONFIG.SystemConnectionString)
				End If
				If Not SqlHelper.StoreProcedureExists("RPT_USP_GetPercepciones") Then
					SqlHelper.ExecuteNonQuery(My.Resources.GetPercepciones, CONFIG.SystemConnectionString)
				End If
				If Not SqlHelper.StoreProcedureExists("RPT_USP_GetIncapacidad") Then
					SqlHelper.ExecuteNonQuery(My.Resources.GetIncapacidades, CONFIG.SystemConnectionString)
				End If
				If Not SqlHelper.StoreProcedureExists("RPT_USP_GetHorasExtra") Then
					SqlHelper.ExecuteNonQuery(My.Resources.GetHorasExtra, CONFIG.SystemConnectionString)
				End If
				If Not SqlHelper.StoreProcedureExists("RPT_USP_GetTipoNomina") Then
					SqlHelper.ExecuteNonQuery(My.Resources.GetTipoNomina, CONFIG.SystemConnectionString)
				End If

				If Not SqlHelper.StoreProcedureExists("USP_RPT_GetConceptos") Then
					SqlHelper.ExecuteNonQuery(My.Resources.USP_RPT_GetConceptos, CONFIG.SystemConnectionString)
				End If

				' Registers the report that uses the stamped-receipts procedure; see
				' CreateReportGetTimbrados.
				CreateReportGetTimbrados()

			Catch wEx As Exception
				Throw wEx
			End Try

		End Sub

		''' <summary>
		''' Writes the embedded background PNG into the current working directory, not necessarily
		''' the executable's folder, and registers that path with the client configuration. The
		''' result is always True when no exception occurs, and the caller ignores it.
		''' </summary>
		Private Function InstallBackgroundImage() As Boolean
			Dim vImageName As String = "FondoReciboNet.png"
			Dim vImageFilePath As String = IO.Path.Combine(Environment.CurrentDirectory, vImageName)
			Try


				' An existing file is never replaced, so a changed resource reaches disk only
				' after the old file is deleted.
				If Not IO.File.Exists(vImageFilePath) Then
					Dim vImageBytes() As Byte = PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.FondoReciboNet, ImageFormat.Png)
					PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(vImageFilePath, vImageBytes)
				End If

				Dim clientConfigBAL As New CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration()
				clientConfigBAL.InstallBackgroundImage(vImageFilePath)
				Return True
			Catch ex As Exception
				' The wrapped message includes the target path, so the failing location shows in
				' the error text.
				Throw New Exception(String.Format("Error al intentar instalar [{0}]: {1}", vImageFilePath, ex.Message))
			End Try
		End Function

		''' <summary>
		''' Prepares the temporary work folder and its PDF template file. It runs only when drive C:
		''' reports ready, and every exception is discarded, so a failure here leaves the folder
		''' missing without stopping setup.
		''' </summary>
		Private Sub CreateTmpFolder()
			Try
				Dim dirInof As System.IO.DriveInfo = My.Computer.FileSystem.GetDriveInfo("c:\")
				If dirInof.IsReady Then

					Dim fatPath As String = "C:\WsheNet\LORVAVEX\Minetra\eFactTMP"
					If Not IO.Directory.Exists(fatPath) Then
						' CreateDirectory also creates any missing intermediate folders of the
						' path.
						IO.Directory.CreateDirectory(fatPath)
					End If

					CreateFacturaPDF(fatPath)

				End If
			Catch ex As Exception
			End Try
		End Sub


		''' <summary>
		''' The parameter is reassigned to the full file path; being ByVal, the caller's folder
		''' string is unchanged. The embedded template is written only when the file does not exist
		''' yet.
		''' </summary>
		Private Sub CreateFacturaPDF(ByVal Path As String)

			Path = IO.Path.Combine(Path, "facturaPDF.xml")
			If Not IO.File.Exists(Path) Then
				PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(Path, My.Resources.facturaPDF)
			End If

		End Sub

		''' <summary>
		''' Rewrites the payroll key of every receipt whose version is null or below 2 into the form
		''' key-concept, then marks the row version 2, so each row is rewritten only once.
		''' </summary>
		Private Sub NormalizeClaveNominaField()
			Try

				' The full table is fetched only to count rows; no rows to migrate means no update
				' runs.
				Dim currentSql As String = "Select * from erecibos where  [version] is null or [version] < 2 ; "
				Dim currentTable As DataTable
				currentTable = SqlHelper.ExecuteDatatable(currentSql, CONFIG.SystemConnectionString, 600)

				If currentTable IsNot Nothing AndAlso currentTable.Rows.Count > 0 Then
					' First statement trims any earlier suffix. SUBSTRING with start 0 returns p-1
					' characters when CHARINDEX finds the dash at p, e.g. 'Q01-BONO': p=4, giving
					' 'Q01'. The second appends '-' and the concept without spaces, e.g. 'Q01' +
					' 'PAGO SEMANAL' becomes 'Q01-PAGOSEMANAL', and sets Version 2.
					Dim updateSql As String = "update erecibos set clavenomina = case when CHARINDEX ('-',clavenomina) > 0 then substring(clavenomina,0,CHARINDEX ('-',clavenomina)) else clavenomina end where( [version] is null or [version] < 2 );" & vbNewLine &
											  "update erecibos set clavenomina = clavenomina + '-' + replace(ConceptoPago,' ', ''), [Version] = 2 where [version] is null or [version] < 2 ;"
					' Both updates go in one batch through ExecuteScalar; the returned scalar is
					' not used.
					SqlHelper.ExecuteScalar(updateSql, CONFIG.SystemConnectionString, 600)
				End If

			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Runs the stamped-receipts query with fixed literal arguments and discards the resulting
		''' table.
		''' </summary>
		Public Sub TEST()
			Dim oReciboBAL As New CLS_ReciboBAL
			oReciboBAL.ConnectionString = CONFIG.SystemConnectionString
			Dim oTemp As DataTable = oReciboBAL.GetRecibosTimbrados("N", "001", "01", "1", "11906", "2019/02/11", "2019/02/11", "TIMBRADOS")

		End Sub

		''' <summary>
		''' Creates or refreshes the report definition for the stamped-receipts procedure with eight
		''' required filter parameters. A failure is rethrown with a prefix naming this routine.
		''' </summary>
		Public Sub CreateReportGetTimbrados()
			Try
				Dim res As Integer = 0
				Dim name As String = "GetRecibosTimbrados"
				Dim rptBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
				' An existing report with this name is updated in place; if none exists, a new
				' definition is started.
				Dim currentReport As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = rptBal.GetReport(name)

				If currentReport Is Nothing Then
					currentReport = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
				End If
				currentReport.Name = name
				currentReport.Description = "Obtener todos los recibos de un periodo"
				' The report runs the stored procedure whose script comes from the resource
				' assigned next.
				currentReport.ReportType = CLS_ReportInfo.eReportType.StoredProcedure
				currentReport.SQLStatement = My.Resources.RPT_USP_GetRecibosTimbrados

				' Parameters are added in the order the procedure receives them: type, company,
				' branch, payroll type, period, start date, end date, origin. Only the two dates
				' use FECHA; the rest are TEXTO, all required with empty defaults.
				Dim oParams As New List(Of CLS_ReportQuestionInfo)
				Dim param As CLS_ReportQuestionInfo
				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@Tipo"
				param.FilterPrompt = "Tipo"
				param.FieldType = "TEXTO"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)

				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@Empresa  "
				param.FilterPrompt = "Empresa"
				param.FieldType = "TEXTO"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)

				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@Sucursal"
				param.FilterPrompt = "Sucursal"
				param.FieldType = "TEXTO"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)

				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@TipoNomina"
				param.FilterPrompt = "TipoNomina"
				param.FieldType = "TEXTO"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)


				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@Periodo"
				param.FilterPrompt = "Periodo"
				param.FieldType = "TEXTO"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)


				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@FechaInicio"
				param.FilterPrompt = "FechaInicio"
				param.FieldType = "FECHA"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)

				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@FechaFinal"
				param.FilterPrompt = "FechaFinal"
				param.FieldType = "FECHA"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)


				param = New CLS_ReportQuestionInfo()
				param.FilterName = "@ORIGEN"
				param.FilterPrompt = "ORIGEN"
				param.FieldType = "TEXTO"
				param.CompareOperator = "="
				param.DefaultValue = ""
				param.Obligatorio = True
				oParams.Add(param)

				' Saving happens only when the report's ActualizarPorChk flag is set; otherwise
				' the definition and parameter list built above are discarded.
				If currentReport.ActualizarPorChk Then
					res = rptBal.Save(currentReport, oParams)
				End If

			Catch ex As Exception
				Throw New Exception(String.Format("CreteReportGetTimbrados:{0}", ex.Message))
			End Try
		End Sub

	End Class
End Namespace
