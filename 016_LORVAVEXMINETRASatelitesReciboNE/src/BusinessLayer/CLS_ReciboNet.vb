' Installs and describes the ReciboNET electronic-receipt module for the host application. It
' supplies the module's name, description and icon, and the list of table structures the module
' needs. ExecuteAssemblyBookStructure drives the install inside one transaction. It alters tables,
' seeds default catalogues, rebuilds stored procedures and reports, builds the menu and then the
' ribbon, writes local files, migrates old payroll keys and commits. The ribbon step must run
' after the menu step, because ribbon items are linked to menu options found by their display
' text. A failure rolls the transaction back and is rethrown carrying only the original message,
' except inside CreateTmpFolder, whose errors are ignored.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.PROCNASA.Clases
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports System.IO

Namespace BusinessLayer
''' <summary>
''' Module descriptor consumed by the host through the overridden CLS_AssemblyStructure members; the
''' private helpers below are only reached from ExecuteAssemblyBookStructure.
''' </summary>
Public Class CLS_ReciboNet
    Inherits CLS_AssemblyStructure

    ''' <summary>
    ''' Used as the owner tag for every table structure, as the root menu text and owner of every
    ''' menu entry, and as the ribbon group text; the ribbon existence check compares against the
    ''' literal 'ReciboNET', so the two must stay equal.
    ''' </summary>
    Private Const m_AssemblyName As String = "ReciboNET"
    Private Const m_AssemblyDescription As String = "Módulo de Recibos Electrónicos."
    ''' <summary>
    ''' Executable launched by every menu option created in VerifyReciboNetMenu; each option tells
    ''' it what to open through its argument string.
    ''' </summary>
    Private Const mDefaultReciboNetExe As String = "ReciboNET.exe"
    Private Const mDefaultFacturakExe As String = "eFacturas.exe"

#Region "Dependencias"
    Private Const CppInstaller As String = "vcredist_x86.exe"
    Private Const OpenSSLInstaller As String = "Win32OpenSSL_Light-0_9_8i.exe"
    Private Const OpenSSLExecutablePath As String = "C:\OpenSSL\bin\openssl.exe"
#End Region

    ''' <summary>
    ''' Función que edita las tablas agregándo la nueva funcionalidad del Nuevo Recibo Electrónico
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function ExecuteAssemblyBookStructure() As Integer
        ' The connection holder is created outside the Try so the catch block can still reach it
        ' to roll back.
        Dim objConnection As New CLS_CHKConnections
        Try
            ' Opens the connections and starts the transaction that every following step shares
            ' until CloseWithCommit or CloseWithRollBack.
            objConnection.StartConnectionsAndTransactions()
            ' Reflection check that every public property of the connection holder was filled. If
            ' any is still Nothing, the whole install is skipped: nothing is committed or rolled
            ' back and the function falls through to return Integer's default, 0.
            If objConnection.GetType().GetProperties().All(Function(p) p.GetValue(objConnection) IsNot Nothing) Then
                ' Publishes the opened connections through SqlHelper before any other step runs;
                ' the catch block tests this same property to decide whether a rollback is
                ' possible.
                SqlHelper.CHKConnections = objConnection
                ' The base class builds the shared book structure first, so the table alterations
                ' below run against tables that already exist.
                MyBase.ExecuteAssemblyBookStructure()
                ' Database verification runs before the individual ALTER steps that follow.
                MOD_Funciones.VerifyDataBase()

                Dim objCertificadoBAL As New CLS_CertificadoBAL
                ' Schema upgrades come first, then default catalogue data, so the seeding calls
                ' can rely on the altered columns.
                objCertificadoBAL.AlterTableCertificateTable()

                Dim objTipoComprobanteBal As New CLS_TipoComprobanteBAL
                objTipoComprobanteBal.AlterTableFieldReport()

                Dim objPrintTemplate As New CLS_PrintTemplateBAL
                objPrintTemplate.AlterTableFieldTemplate()

                Dim objAddendaBAL As New Facturak.BusinessLayer.CLS_AddendaBAL
                objAddendaBAL.AlterTableFieldAddenda()

                'Verificamos que existan los datos de catalagos por defecto
                CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_Currency.VerifyData()

                ' Seeds default addenda types and mail template settings when they are missing.
                Facturak.BusinessLayer.CLS_AddendaTypeBAL.VerifyData()

                Facturak.BusinessLayer.CLS_MailTemplateBAL.VerifyDefaultTemplatesCfg()

                'En versiones anteriores de la aplicación utilizamos códigos de comprobantes por CFDTipoComprobante.FactKey,
                'No utilizamos el esquema del CFDTipoComprobante.Clave de la catalago del SAT, es necesario verificar que estos
                'códigos se creen
                objTipoComprobanteBal.VerifyReciboNEtCFDTypes()

                ' Inserts the default payroll types.
                CLS_TipoNominaBAL.InsertDefaultValues()

                'Se agrega el código de QR para impresiones del nuevo tipo de recibo eléctrónico: RecienNET
                Facturak.BusinessLayer.CLS_QRCodeBAL.AlterTableFieldQRCode()

                Dim m_TipoOperacionBal As New CLS_TipoOperacionBAL()
                ' Verifies the default operation types before ModifyMailTemplateReciboNet, which
                ' looks up the payroll operation type in eFact_OperType by its description.
                m_TipoOperacionBal.VerifyDefaultCFDTypes()
                ' Renames the mail templates bound to the payroll operation type; it changes
                ' nothing if that type is not found.
                ModifyMailTemplateReciboNet()
                ' Drops the report procedures, recreates them, and then registers the
                ' GetRecibosTimbrados report.
                ExecuteDefaultStoredProcedures()
                Facturak.BusinessLayer.Interfaces.CLS_InvoiceControlBAL.CreateInvoiceControlTable()
                Dim QrCodeBussineUnit = New Facturak.BusinessLayer.CLS_QRCodeBAL
                ' Checks the QR code procedure after the QR field was added at the start of this
                ' sequence.
                QrCodeBussineUnit.VerifyQRCodeProcedure()
                Dim cls_ReciboNet As New CLS_BasicReciboNetReportsBAL
                ' Creates the basic ReciboNET reports.
                cls_ReciboNet.CreateReports()

                Dim pacBAL As New Facturak.BusinessLayer.CLS_ConfiguracionPacBAL

                ' Shared defaults for the PAC configuration, called on the type itself.
                Facturak.BusinessLayer.CLS_ConfiguracionPacBAL.DefaultValue()

                Dim objCatalogSAT As New CLS_CatalogosSAT_BAL
                ' Loads the SAT catalogues into the database.
                objCatalogSAT.GetCatalogueSAT(False)


                Dim objWayToPayBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_CuentaPagoBAL
                ' Loads the default payment account data.
                objWayToPayBAL.GetDefaultData()


                'Se va a agregar la nueva opción de menú para lanzar el nuevo módulo del elFactClie
                VerifyReciboNetMenu()
                ' Must run after VerifyReciboNetMenu, because the ribbon links to menu options by
                ' matching their display text in GetOptionMenu.
                VerifyReciboNETRibbon()

                'Instalamos las bibliotecas de OpenSSL para el manejo de la firma digital de los archivos xml
                Facturak.BusinessLayer.AssemblyStructures.CLS_eFacturacion.InstallOpenSSLLibrary()


                'Install BackgroundImage
                InstallBackgroundImage()

                '2013-10-08 - Se agrego el campo de tipo version a la tabla de erecibos.
                'Con este valor se indica si la clave de la nómina ya tiene la subcadena con el nombre del significado del tipo de percepción.
                NormalizeClaveNominaField()

                ' Writes the local temp folder and its PDF template; errors there are swallowed,
                ' so a missing C: drive or a denied path does not abort the transaction.
                CreateTmpFolder()

                'Se actualizan campos clave en la tabla FacturasCancelación
                Dim facturasCancelacion As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                ' Updates key fields in the cancellation table, then checks its series against the
                ' series used for issuing.
                facturasCancelacion.UpdateFields()

                'verificamos que las series en facturascancelacion sean las mismas que se están usando para emitir facturas
                Facturak.BusinessLayer.CLS_CancelacionCFDI.VerifySeriesCancelacionEmitidas()

                ' Reached only when every step above succeeded; this is the single commit point
                ' for all database changes made during the install.
                objConnection.CloseWithCommit()
                ' 1 signals a completed install to the caller; the skipped path returns 0 and
                ' failures throw.
                Return 1

            End If
        Catch ex As Exception
            ' A rollback is attempted only when SqlHelper already holds connections, which is set
            ' once the property check passes.
            If SqlHelper.CHKConnections IsNot Nothing AndAlso objConnection IsNot Nothing Then
                objConnection.CloseWithRollBack()
            End If
            ' The new exception keeps only the message text, not the original exception type.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Función que obtiene la estructura de las tablas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
        ' Structures are returned in the order they are added; each BAL contributes the table
        ' definition it owns.
        Dim lstExternalBook As New List(Of CLS_BookStructure)

        'Obtener la información de las tablas relacionadas con los tipos de nómina
        Dim objERTipoNomina As New CLS_TipoNominaBAL
        ' Except for the two operation-type structures, each structure in this list is tagged with
        ' m_AssemblyName.
        lstExternalBook.Add(objERTipoNomina.GetBookStructure(m_AssemblyName))

        'Obtener la información de la configuración general del Módulo.
        Dim m_ConfiguracionGeneral As New CLS_GeneralConfigBAL
        lstExternalBook.Add(m_ConfiguracionGeneral.GetBookStructure(m_AssemblyName))

        Dim objERBAL As New ReciboDB
        ' The same ReciboDB instance is reused at the end of the method to add the temporary
        ' import tables.
        lstExternalBook.Add(objERBAL.GetBookStructure(m_AssemblyName))

        Dim objBitacoraBal As New CLS_BitacoraBAL
        lstExternalBook.Add(objBitacoraBal.GetBookStructure(m_AssemblyName))

        Dim objCFDTypeBAL As New Facturak.CLS_TipoComprobanteBAL
        ' Neither this call nor the next passes the assembly name.
        lstExternalBook.Add(objCFDTypeBAL.GetTipoOperacionBookStructure)

        Dim objCFDOperTypeBAL As New Facturak.CLS_TipoOperacionBAL
        lstExternalBook.Add(objCFDOperTypeBAL.GetTipoOperacionBookStructure)

        Dim objCompaniInfoBAL As New DefaultBooks.CLS_CompaniaBAL
        lstExternalBook.Add(objCompaniInfoBAL.GetCompanyInfoBookStructure(m_AssemblyName))

        Dim objSucursalBAL As New Facturak.BusinessLayer.CLS_SucursalBAL
        ' Company, branch, certificate, series and mail template structures follow, in that order.
        lstExternalBook.Add(objSucursalBAL.GetSucursalesBookStructure(m_AssemblyName))

        Dim objCertificateBAL As New Facturak.CLS_CertificadoBAL
        lstExternalBook.Add(objCertificateBAL.GetCertificateBookStructure(m_AssemblyName))

        Dim objSeryBAL As New Facturak.BusinessLayer.CLS_SerieBAL
        lstExternalBook.Add(objSeryBAL.GetSeriesBookStructure(m_AssemblyName))

        Dim objEmailTemplateBAL As New Facturak.BusinessLayer.CLS_MailTemplateBAL
        lstExternalBook.Add(objEmailTemplateBAL.GetEmailBookStructure(m_AssemblyName))

        'Obtener la información de la configuración general de facturación del Módulo.
        Dim objFacturakGeneralConfig As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
        ' Adds the billing general configuration, which is separate from the payroll general
        ' configuration added earlier.
        lstExternalBook.Add(objFacturakGeneralConfig.GetBookStructure(m_AssemblyName))

        Dim objQRCode As New Facturak.BusinessLayer.CLS_QRCodeBAL
        lstExternalBook.Add(objQRCode.GetBookStructure(m_AssemblyName))

        'printTemplate
        Dim objPrintTemplateBal As New Facturak.CLS_PrintTemplateBAL
        lstExternalBook.Add(objPrintTemplateBal.GetPrintTemplatesBookStructure(m_AssemblyName))

        Dim objPrintRuleBAL As New Facturak.CLS_PrintRuleBAL
        lstExternalBook.Add(objPrintRuleBAL.GetPrintRulesBookStructure(m_AssemblyName))

        Dim objAddendaBAL As New Facturak.BusinessLayer.CLS_AddendaBAL
        lstExternalBook.Add(objAddendaBAL.GetBookStructure(m_AssemblyName))

        Dim objAddendaTypeBAL As New Facturak.BusinessLayer.CLS_AddendaTypeBAL
        lstExternalBook.Add(objAddendaTypeBAL.GetBookStructure(m_AssemblyName))

        'EmailRuler
        Dim objEmailRuler As New Facturak.BusinessLayer.CLS_EmailRulerBAL
        lstExternalBook.Add(objEmailRuler.GetBookStructure(m_AssemblyName))

        Dim objCurrencyBAL As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_Currency
        lstExternalBook.Add(objCurrencyBAL.GetBookStructure(m_AssemblyName))

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Los siguientes catalagos necesitan ser vueltos a invocar en caso
        'de que se hubieren quitado del arreglo BookStructure de GetDefaultBookStruct
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        lstExternalBook.Add(Facturak.BusinessLayer.CLS_ConfiguracionPacBAL.GetBookStructure(m_AssemblyName))

        Dim objSATBank As New CLS_SATBancosBAL
        ' Adds one structure per SAT catalogue, up to the risk catalogue, then the payment account
        ' structure.
        lstExternalBook.Add(objSATBank.GetBookStructure(m_AssemblyName))

        Dim objSATStates As New CLS_SATEstadosBAL
        lstExternalBook.Add(objSATStates.GetBookStructure(m_AssemblyName))

        Dim objSATOrigenRecurso As New CLS_SATOrigenRecursoBAL
        lstExternalBook.Add(objSATOrigenRecurso.GetBookStructure(m_AssemblyName))

        Dim objSATPeriodicidadPago As New CLS_SATPeriodicidadPagoBAL
        lstExternalBook.Add(objSATPeriodicidadPago.GetBookStructure(m_AssemblyName))

        Dim objSATRegimenFiscal As New CLS_SATRegimenFiscalBAL
        lstExternalBook.Add(objSATRegimenFiscal.GetBookStructure(m_AssemblyName))

        Dim objSATTipoContrato As New CLS_SATTipoContratoBAL
        lstExternalBook.Add(objSATTipoContrato.GetBookStructure(m_AssemblyName))

        Dim objSATTipoDeduccion As New CLS_SATTipoDeduccionBAL
        lstExternalBook.Add(objSATTipoDeduccion.GetBookStructure(m_AssemblyName))

        Dim objSATTipoHoras As New CLS_SATTipoHorasBAL
        lstExternalBook.Add(objSATTipoHoras.GetBookStructure(m_AssemblyName))

        Dim objSATTipoIncapacidad As New CLS_SATTipoIncapacidadBAL
        lstExternalBook.Add(objSATTipoIncapacidad.GetBookStructure(m_AssemblyName))

        Dim objSATTipoJornada As New CLS_SATTipoJornadaBAL
        lstExternalBook.Add(objSATTipoJornada.GetBookStructure(m_AssemblyName))

        Dim objSATTipoNomina As New CLS_SATTipoNominaBAL
        lstExternalBook.Add(objSATTipoNomina.GetBookStructure(m_AssemblyName))

        Dim objSATTipoOtroPago As New CLS_SATTipoOtroPagoBAL
        lstExternalBook.Add(objSATTipoOtroPago.GetBookStructure(m_AssemblyName))

        Dim objSATTipoPercepcion As New CLS_SATTipoPercepcionBAL
        lstExternalBook.Add(objSATTipoPercepcion.GetBookStructure(m_AssemblyName))

        Dim objSATTipoRegimen As New CLS_SATTipoRegimenBAL
        lstExternalBook.Add(objSATTipoRegimen.GetBookStructure(m_AssemblyName))

        Dim objSATRiesgoPuesto As New CLS_SATRiesgoPuestoBAL
        lstExternalBook.Add(objSATRiesgoPuesto.GetBookStructure(m_AssemblyName))

        Dim objWayToPayBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_CuentaPagoBAL
        lstExternalBook.Add(objWayToPayBAL.GetBookStructure(m_AssemblyName))

        '-------------------------------------------------------------------------------------
        ' b-CREACIÓN DE FOLIOS UTILIZADOS PARA SERIES DEL SAT 
        '-------------------------------------------------------------------------------------

        'Se crea el espacio de los folios de control
        Dim m_FoliosControl As New Facturak.BusinessLayer.CLS_FoliosControlBAL
        ' Adds the folio control, cancellation, cancellation reason and consumed folio tables,
        ' which together track SAT series folios.
        lstExternalBook.Add(m_FoliosControl.GetBookStructure(m_AssemblyName))

        Dim m_FacturasCancelacion As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
        lstExternalBook.Add(m_FacturasCancelacion.GetBookStructure(m_AssemblyName))

        Dim catMotivoCancelacion As New Facturak.Business.CLS_CFDIMotivoCancelacionBAL
        lstExternalBook.Add(catMotivoCancelacion.GetBookStructure(m_AssemblyName))

        'Tabla folios consumidos
        Dim m_FoliosConsumidos As New Facturak.BusinessLayer.CLS_FoliosConsumidos_BAL
        lstExternalBook.Add(m_FoliosConsumidos.GetBookStructure(m_AssemblyName))

        '-------------------------------------------------------------------------------------
        ' f-CREACIÓN DE FOLIOS UTILIZADOS PARA SERIES DEL SAT 
        '-------------------------------------------------------------------------------------

        'Se crea el espacio de las tablas temporales para las importaciones
        lstExternalBook.Add(objERBAL.GetBookStructureTMP(m_AssemblyName))

        ' The list is rebuilt on every call; nothing is cached between calls.
        Return lstExternalBook
    End Function
    ''' <summary>
    ''' Función que regresa la descripción del nuevo componente
    ''' </summary>
    ''' <returns>Descripción del componente</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetAssemblyDescription() As String
        Return m_AssemblyDescription
    End Function

    ''' <summary>
    ''' Función que regrasa la imagen que identifica al nuevo componente
    ''' </summary>
    ''' <returns>Ruta de la imagen</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetAssemblyIcon() As System.Drawing.Image
        ' Icon embedded in the project resources.
        Return My.Resources.recibonet_02
    End Function
    ''' <summary>
    ''' Función que regresa el nombre del componente
    ''' </summary>
    ''' <returns>Nombre del componente</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetAssemblyName() As String
        Return m_AssemblyName
    End Function
    ''' <summary>
    ''' Función que regresa el sitio Web del componente
    ''' </summary>
    ''' <returns>Liga del sitio Web</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetAssemblyUrl() As String
        Return "http://www.recibos.example"
    End Function
    ''' <summary>
    ''' Builds the menu tree as System &gt; Configuración (Inicializar Sistema, Configuración
    ''' Básica, Configuración Avanzada), System &gt; Operación &gt; Diaria, and System &gt;
    ''' Procesos. Each CreateMenuItem returns the new item's id, which becomes the parent of the
    ''' next level. Every leaf launches mDefaultReciboNetExe with "&amp;USR &amp;PASS" followed by a
    ''' code, and that code is what distinguishes one option from another.
    ''' </summary>
    Private Sub VerifyReciboNetMenu()
        Try
            Dim objMenuInfo As New CLS_MenuInfo
            objMenuInfo.OptionName = m_AssemblyName
            objMenuInfo.ParentId = 0
            Dim objMenuBal As New CLS_MENU
            ' Looks up the existing root entry by name with parent 0.
            objMenuBal.FindBy(objMenuInfo)

            Dim cls_ReportBal As New CLS_ReportBAL

            'SISTEMA
            Dim MenuSistema As Integer = objMenuBal.CreateMenuItem(0, m_AssemblyName, "", m_AssemblyName)

            'CREAR OPCION CONFIGURACION
            Dim MenuConfiguracion As Integer = objMenuBal.CreateMenuItem(MenuSistema, "Configuración", "", m_AssemblyName)

            'CREAR OPCION INICIALIZAR SISTEMA
            Dim MenuInicializacion As Integer
            ' The id returned here is the parent of the initial-configuration leaves below.
            MenuInicializacion = objMenuBal.CreateMenuItem(MenuConfiguracion, "Inicializar Sistema", "", m_AssemblyName)

            ' The arguments are: parent id, display text, an empty value, launch type "EXE",
            ' executable, argument string, icon bytes (Nothing means no icon), help video address,
            ' owning module and an empty value. String.Format("{0}", x) yields x unchanged.
            objMenuBal.CreateMenuOption(MenuInicializacion, "Asistente de configuración inicial", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AALA", Nothing, "http://videos.example/recibos/asistente", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Configuración de facturación", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAK2", Nothing, "http://www.youtube.com/watch?v=adJTE6wf0TI", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Configuración General", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAB", Nothing, "http://videos.example/recibos/configuracion-general", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Datos de la Empresa", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AA", Nothing, "http://videos.example/recibos/datos-empresa", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Sucursales", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AC", Nothing, "http://videos.example/recibos/sucursales", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Certificados", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AD", Nothing, "http://videos.example/recibos/certificados", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Series/Folios", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AE", Nothing, "http://videos.example/recibos/series-folios", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Formatos de Impresión", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AG", Nothing, "http://videos.example/recibos/formatos-impresion", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuInicializacion, "Plantillas de correo", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AF", Nothing, "http://videos.example/recibos/plantillas-correo", m_AssemblyName, "")
            ' An empty help address means this option has no video.
            objMenuBal.CreateMenuOption(MenuInicializacion, "Control de Folios", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AE3", Nothing, "", m_AssemblyName, "")

            'CREAR OPCION CONFIGURACION BASICA
            Dim MenuConfiguracionBasica As Integer
            MenuConfiguracionBasica = objMenuBal.CreateMenuItem(MenuConfiguracion, "Configuración Básica", "", m_AssemblyName)

            ' The basic configuration group repeats entries from the initial group with the same
            ' codes, so both launch the same screen.
            objMenuBal.CreateMenuOption(MenuConfiguracionBasica, "Datos de la Empresa", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AA", Nothing, "http://videos.example/recibos/datos-empresa", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuConfiguracionBasica, "Sucursales", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AC", Nothing, "http://videos.example/recibos/sucursales", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuConfiguracionBasica, "Certificados", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AD", Nothing, "http://videos.example/recibos/certificados", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuConfiguracionBasica, "Series/Folios", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AE", Nothing, "http://videos.example/recibos/series-folios", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuConfiguracionBasica, "Control de Folios", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AE3", Nothing, "", m_AssemblyName, "")

            'CREAR OPCIÓN DE CONFIGURACIÓN AVANZADA
            Dim MenuConfiguracionAdvertencia As Integer
            MenuConfiguracionAdvertencia = objMenuBal.CreateMenuItem(MenuConfiguracion, "Configuración Avanzada", "", m_AssemblyName)

            ' This entry passes code AAK, while the entry of the same name under Inicializar
            ' Sistema passes AAK2.
            objMenuBal.CreateMenuOption(MenuConfiguracionAdvertencia, "Configuración de facturación", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAK", Nothing, "http://www.youtube.com/watch?v=adJTE6wf0TI", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuConfiguracionAdvertencia, "Configuración de General", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAB", Nothing, "http://videos.example/recibos/configuracion-general", m_AssemblyName, "")
            '---FINALIZA "SISTEMA"

            'INICIO "Operaciones"
            Dim MenuOperaciones As Integer
            ' Operación hangs directly under the root item, not under Configuración.
            MenuOperaciones = objMenuBal.CreateMenuItem(MenuSistema, "Operación", "", m_AssemblyName)
            'Creamos operación para "Transacciones diarias"
            Dim MenuDiario As Integer
            MenuDiario = objMenuBal.CreateMenuItem(MenuOperaciones, "Diaria", "", m_AssemblyName)
            ' The icon is stored as PNG bytes. This display text is also the key
            ' VerifyReciboNETRibbon uses to find the option, so renaming it breaks the ribbon
            ' link.
            objMenuBal.CreateMenuOption(MenuDiario, "Importación de recibos", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAA", CLS_Image.ConvertImageToByteArray(My.Resources.ImportRecibos, System.Drawing.Imaging.ImageFormat.Png), "http://videos.example/recibos/importacion-recibos", m_AssemblyName, "")

            ' These four display texts and the next one are matched verbatim by the ribbon's
            ' Reportes group.
            objMenuBal.CreateMenuOption(MenuDiario, "Recibos Pendientes de Enviar", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS CCA", CLS_Image.ConvertImageToByteArray(My.Resources.Email_Send, System.Drawing.Imaging.ImageFormat.Png), "http://www.youtube.com/watch?v=RhkvHn2PlzU", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuDiario, "Recibos Cancelados", "", "EXE", String.Format("{0}", mDefaultReciboNetExe), "&USR &PASS AAJ", CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Delete, System.Drawing.Imaging.ImageFormat.Png), "http://www.youtube.com/watch?v=ncAxcSuQf3s", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuDiario, "Recibos Generados", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAF", CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Check, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName, "")

            objMenuBal.CreateMenuOption(MenuDiario, "Reporte de Impuesto", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAP", CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Check, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuDiario, "Reporte de Conceptos / SAT", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAQ", CLS_Image.ConvertImageToByteArray(My.Resources.Document_2_Check, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName, "")

            'Creamos operación para "Procesos de Utilería"
            Dim MenuProcesos As Integer
            ' Procesos is a second child of the root item, alongside Operación.
            MenuProcesos = objMenuBal.CreateMenuItem(MenuSistema, "Procesos", "", m_AssemblyName)
            objMenuBal.CreateMenuOption(MenuProcesos, "Importación de xml", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAH", Nothing, "", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuProcesos, "Depurar eRecibos", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAI", Nothing, "", m_AssemblyName, "")
            ' Launches the table verification screen through the RECIBONET_CHK code.
            objMenuBal.CreateMenuOption(MenuProcesos, "Verificación de Tablas", "", "EXE", mDefaultReciboNetExe, "&USR &PASS RECIBONET_CHK", Nothing, "", m_AssemblyName, "")
            objMenuBal.CreateMenuOption(MenuProcesos, "Descargar Cátalogos Sat", "", "EXE", mDefaultReciboNetExe, "&USR &PASS AAN", Nothing, "", m_AssemblyName, "")

            'Finaliza "Operaciones"

            Dim cfgBAL As New CLS_GeneralConfigBAL
            ' Updates the general configuration parameters once the menu exists.
            cfgBAL.UpdateParams()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Creates the ribbon only when no ribbon row is described as ReciboNET, so later runs leave an
    ''' existing ribbon untouched. The tree is the group (ItemType 0), then the Importación and
    ''' Reportes sub-groups (ItemType 1), then items (ItemType 2) that point at menu options created
    ''' by VerifyReciboNetMenu.
    ''' </summary>
    Private Sub VerifyReciboNETRibbon()
        Dim cls_RibbonBusiness As New CLS_RibbonConfiguration()

        Dim dtRibbon As DataTable = cls_RibbonBusiness.GetSimpleTable()

        Dim CustomRibbon As CLS_RibbonConfigurationInfo

        Try
            ' Compares against a literal, not m_AssemblyName, although the group is created with
            ' m_AssemblyName.
            If dtRibbon.Select("Description = 'ReciboNET'").Length <= 0 Then
                CustomRibbon = New CLS_RibbonConfigurationInfo
                CustomRibbon.Descripcion = m_AssemblyName
                CustomRibbon.ParentId = 0
                CustomRibbon.Order = 0
                CustomRibbon.ItemType = 0
                ' InsertParent returns the new row's id, which becomes ParentId for the next
                ' level.
                Dim ReciboNetGrupId As Integer = cls_RibbonBusiness.InsertParent(CustomRibbon)

                CustomRibbon = New CLS_RibbonConfigurationInfo
                CustomRibbon.Descripcion = "Importación"
                CustomRibbon.ParentId = ReciboNetGrupId
                CustomRibbon.Order = 0
                CustomRibbon.ItemType = 1
                Dim ImportMenuId As Integer = cls_RibbonBusiness.InsertParent(CustomRibbon)

                Dim lstOptions As New List(Of String)

                lstOptions.Add("Importación de recibos")
                ' Loaded once after the sub-groups are created and reused by both loops; it holds
                ' the menu options created in VerifyReciboNetMenu.
                Dim dtMenuOptions As DataTable = cls_RibbonBusiness.GetOptionMenu()
                For Each Val As String In lstOptions
                    CustomRibbon = New CLS_RibbonConfigurationInfo
                    ' The option text is placed inside single quotes in the filter expression, so
                    ' option names must not contain a quote. A name with no matching option is
                    ' skipped silently.
                    Dim row() As DataRow = dtMenuOptions.Select(String.Format("Opcion = '{0}'", Val))
                    If Not row Is Nothing AndAlso row.Length > 0 Then
                        ' Only the first match is used; column 0 holds the option id and column 1
                        ' its display text, which becomes the ribbon caption.
                        Dim drComp As DataRow = CType(row.GetValue(0), DataRow)
                        Dim MenuOptionId As Integer = CType(drComp(0), Integer)
                        Dim Descripcion As String = CType(drComp(1), String)
                        CustomRibbon.Descripcion = Descripcion
                        CustomRibbon.ItemType = 2 'ITEM
                        CustomRibbon.MenuOptionId = MenuOptionId
                        CustomRibbon.Order = 0
                        CustomRibbon.ParentId = ImportMenuId
                        cls_RibbonBusiness.InsertChild(CustomRibbon)
                    End If
                Next

                CustomRibbon = New CLS_RibbonConfigurationInfo
                CustomRibbon.Descripcion = "Reportes"
                CustomRibbon.ParentId = ReciboNetGrupId
                CustomRibbon.Order = 1
                CustomRibbon.ItemType = 1
                ' Order 1 places Reportes after Importación, which uses Order 0.
                Dim ReportesMenuId As Integer = cls_RibbonBusiness.InsertParent(CustomRibbon)

                lstOptions = New List(Of String)

                lstOptions.Add("Recibos Pendientes de Enviar")
                lstOptions.Add("Recibos Cancelados")
                lstOptions.Add("Recibos Generados")
                lstOptions.Add("Reporte de Impuesto")
                lstOptions.Add("Reporte de Conceptos / SAT")

                For Each Val As String In lstOptions
                    CustomRibbon = New CLS_RibbonConfigurationInfo
                    Dim row() As DataRow = dtMenuOptions.Select(String.Format("Opcion = '{0}'", Val))
                    If Not row Is Nothing AndAlso row.Length > 0 Then
                        Dim drComp As DataRow = CType(row.GetValue(0), DataRow)
                        ' In this loop, a matching row is also checked for Nothing before its
                        ' columns are read.
                        If Not drComp Is Nothing Then
                            Dim MenuOptionId As Integer = CType(drComp(0), Integer)
                            Dim Descripcion As String = CType(drComp(1), String)
                            CustomRibbon.Descripcion = Descripcion
                            CustomRibbon.ItemType = 2 'ITEM
                            CustomRibbon.MenuOptionId = MenuOptionId
                            CustomRibbon.Order = 0
                            CustomRibbon.ParentId = ReportesMenuId
                            cls_RibbonBusiness.InsertChild(CustomRibbon)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Points the mail templates of the payroll operation type at this module. It finds the
    ''' operation type row whose description is 'RECIBOS DE NOMINA', takes its NUM_DOC, and rewrites
    ''' DisplayName and Subject on every template whose OperationType equals that number. It runs on
    ''' every install, so manual edits to those two fields are overwritten.
    ''' </summary>
    Private Sub ModifyMailTemplateReciboNet()
        Dim objbookdataset As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
        ' Loads the eFact_OperType book; an empty or missing table makes the method do nothing.
        objbookdataset = New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eFact_OperType")

        If Not objbookdataset.HeaderTable Is Nothing AndAlso objbookdataset.HeaderTable.Rows.Count > 0 Then
            Dim drResult() As DataRow
            drResult = objbookdataset.HeaderTable.Select("TypeDescription = 'RECIBOS DE NOMINA'")
            If drResult.Length > 0 Then
                ' NUM_DOC is the operation type number; only positive values are used, so 0 or
                ' less changes no templates.
                Dim num_Doc As Integer = CType(drResult(0)("NUM_DOC"), Integer)
                If num_Doc > 0 Then
                    Dim mailBussiness As New Facturak.BusinessLayer.CLS_MailTemplateBAL
                    Dim lstTemplates As New List(Of Facturak.EntityObjects.CLS_MailTemplateInfo)
                    lstTemplates = mailBussiness.GetMailTemplates()
                    For Each objTemplate As Facturak.EntityObjects.CLS_MailTemplateInfo In lstTemplates
                        If objTemplate.OperationType = num_Doc Then
                            objTemplate.DisplayName = m_AssemblyName
                            objTemplate.Subject = "Recibo Electronico"
                            ' Each matching template is saved on its own; there is no batch save.
                            mailBussiness.Save(objTemplate)
                        End If
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs the embedded drop script first, then recreates each report procedure only if it no
    ''' longer exists. Procedures the script dropped are therefore rebuilt from the current
    ''' resources, while any it leaves in place are kept. Each existence check must name the
    ''' procedure its resource script actually creates.
    ''' </summary>
    Private Sub ExecuteDefaultStoredProcedures()
        Try
            ' The third argument here is 9999; the create calls below use the helper's default.
            SqlHelper.ExecuteNonQuery(My.Resources.DropStored_Procedures, CONFIG.SystemConnectionString, 9999)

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


            ' Registers the report that runs the GetRecibosTimbrados procedure once the other
            ' procedures are in place.
            CreateReportGetTimbrados()

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Creates the background image function.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InstallBackgroundImage() As Boolean
        ' The function returns True whenever it returns at all, because failures throw instead of
        ' returning False.
        InstallBackgroundImage = False

        Dim strBackgroundRecibonet As String = "FondoReciboNet.png"
        ' The path depends on the process's current working directory, not on the executable's
        ' folder.
        Dim strBackgroundImage As String = IO.Path.Combine(Environment.CurrentDirectory, strBackgroundRecibonet)
        Dim bImage() As Byte
        Try
            ' The embedded image is written only when the file is absent, so an existing file with
            ' the same name is kept as it is.
            If Not IO.File.Exists(strBackgroundImage) Then
                bImage = CLS_Image.ConvertImageToByteArray(My.Resources.FondoReciboNet, System.Drawing.Imaging.ImageFormat.Png)
                CLS_FileAccess.WriteFile(strBackgroundImage, bImage)
            End If

            Dim objCLientCfg As New CLS_ClientConfiguration
            ' Registers the image path in the client configuration on every install, whether or
            ' not the file was just written.
            objCLientCfg.InstallBackgroundImage(strBackgroundImage)
            Return True

        Catch ex As Exception
            Throw New Exception(String.Format("Error al intentar instalar [{0}]: {1}", _
                                                strBackgroundImage, ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Works only when drive C: is ready; otherwise it does nothing. Any exception, including a
    ''' denied path, is caught and ignored, so this step never fails the install.
    ''' </summary>
    Private Sub CreateTmpFolder()
        Try
            Dim drv As IO.DriveInfo
            drv = My.Computer.FileSystem.GetDriveInfo("c:\")
            If (drv.IsReady) Then
                ' Fixed absolute folder; Directory.CreateDirectory also creates any missing parent
                ' folders.
                Dim path = "C:\WsheNet\LORVAVEX\Minetra\eFactTMP"
                If (Not Directory.Exists(path)) Then
                    Directory.CreateDirectory(path)
                End If
                ' The template file is written even when the folder already existed.
                CreateFacturaPDF(path)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CreateFacturaPDF(ByVal Path As String)
        ' Path is ByVal, so reassigning it here does not change the caller's value.
        Path = IO.Path.Combine(Path, "facturaPDF.xml")
        ' The template file is only written when it is missing, so an existing file is not
        ' overwritten.
        If (Not File.Exists(Path)) Then
            LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(Path, My.Resources.facturaPDF)
        End If
    End Sub

    ''' <summary>
    ''' One-time migration of erecibos.clavenomina for rows whose version is null or below 1. It
    ''' first strips everything from the first '-' onward, then appends '-' and ConceptoPago with
    ''' its spaces removed, and sets Version to 2 so the rows are not processed again. For example,
    ''' clavenomina 'P001-Old' with ConceptoPago 'Sueldo Base' becomes 'P001', then
    ''' 'P001-SueldoBase'.
    ''' </summary>
    Private Sub NormalizeClaveNominaField()
        Try
            Dim ERecibos As DataTable
            ' The rows are read only to test whether any need migration; the 600 is passed through
            ' to the helper.
            ERecibos = SqlHelper.ExecuteDatatable("Select * from erecibos where  ISNULL([version],0) < '1' ;  ", CONFIG.SystemConnectionString, 600)
            If ERecibos IsNot Nothing AndAlso ERecibos.Rows.Count > 0 Then

                ' Both UPDATEs run in one batch. SUBSTRING with start 0 returns one character
                ' fewer than the length given, which drops the '-': CHARINDEX is 5 for 'P001-Old',
                ' so SUBSTRING(clavenomina,0,5) gives 'P001'. Keys with no '-' are kept whole. The
                ' result of ExecuteScalar is ignored.
                SqlHelper.ExecuteScalar("update erecibos set clavenomina = case when CHARINDEX ('-',clavenomina) > 0 then substring(clavenomina,0,CHARINDEX ('-',clavenomina)) else clavenomina end where( ISNULL([version],0) < '1'  );" + vbNewLine + _
                                        "update erecibos set clavenomina = clavenomina + '-' + replace(ConceptoPago,' ', ''), [Version] = '2' where ISNULL([version],0) < '1'  ;", _
                                        CONFIG.SystemConnectionString, 600)

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub


    Public Sub TEST()
        Dim methodd As New CLS_ReciboBAL
        methodd.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Dim ds = methodd.GetRecibosTimbrados("N", "001", "01", "1", "11906", "2019/02/11", "2019/02/11", "TIMBRADOS")
    End Sub

    ''' <summary>
    ''' Creates or updates the GetRecibosTimbrados stored-procedure report with eight mandatory
    ''' parameters. An existing report is loaded and overwritten; a missing one starts from a new
    ''' CLS_ReportInfo. It is saved only when ActualizarPorChk is true.
    ''' </summary>
    Public Sub CreateReportGetTimbrados()
        Try
            Dim _reportName As String = "GetRecibosTimbrados"
            Dim _cls_ReportBal As New CLS_ReportBAL
            ' Returns Nothing when no report of that name exists, and a new one is created in that
            ' case.
            Dim _cls_ReportInfo As CLS_ReportInfo = _cls_ReportBal.GetReport(_reportName)
            If _cls_ReportInfo Is Nothing Then
                _cls_ReportInfo = New CLS_ReportInfo
            End If
            _cls_ReportInfo.Name = _reportName
            _cls_ReportInfo.Description = "Obtener todos los recibos de un periodo"
            _cls_ReportInfo.ReportType = CLS_ReportInfo.eReportType.StoreProcedure
            ' The report's SQL is the procedure script taken from the embedded resources.
            _cls_ReportInfo.SQLStatement = My.Resources.RPT_USP_GetRecibosTimbrados
            ' The questions are added in the order they are prompted: Tipo, Empresa, Sucursal,
            ' TipoNomina, Periodo, FechaInicio, FechaFinal and ORIGEN.
            Dim m_ReportQuestion As New List(Of CLS_ReportQuestionInfo)
            Dim _reportQuestion As New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@Tipo"
            _reportQuestion.FilterPrompt = "Tipo"
            _reportQuestion.FieldType = "TEXTO"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@Empresa  "
            _reportQuestion.FilterPrompt = "Empresa"
            _reportQuestion.FieldType = "TEXTO"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@Sucursal"
            _reportQuestion.FilterPrompt = "Sucursal"
            _reportQuestion.FieldType = "TEXTO"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@TipoNomina"
            _reportQuestion.FilterPrompt = "TipoNomina"
            _reportQuestion.FieldType = "TEXTO"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@Periodo"
            _reportQuestion.FilterPrompt = "Periodo"
            _reportQuestion.FieldType = "TEXTO"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@FechaInicio"
            _reportQuestion.FilterPrompt = "FechaInicio"
            ' Both date bounds use the FECHA field type; the other parameters are TEXTO.
            _reportQuestion.FieldType = "FECHA"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@FechaFinal"
            _reportQuestion.FilterPrompt = "FechaFinal"
            _reportQuestion.FieldType = "FECHA"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            _reportQuestion = New CLS_ReportQuestionInfo
            _reportQuestion.FilterName = "@ORIGEN"
            _reportQuestion.FilterPrompt = "ORIGEN"
            _reportQuestion.FieldType = "TEXTO"
            _reportQuestion.CompareOperator = "="
            _reportQuestion.DefaultValue = ""
            _reportQuestion.Obligatorio = True
            m_ReportQuestion.Add(_reportQuestion)

            ' When ActualizarPorChk is false, the report keeps its stored definition and the
            ' values set above are discarded.
            If _cls_ReportInfo.ActualizarPorChk Then
                _cls_ReportBal.Save(_cls_ReportInfo, m_ReportQuestion)
            End If
        Catch ex As Exception
            ' The message is prefixed with the method name so the failing step can be identified
            ' after the install's own rethrow.
            Throw New Exception(String.Format("CreteReportGetTimbrados:{0}", ex.Message))
        End Try

    End Sub

End Class

End Namespace
