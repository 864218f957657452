' Registers the VeltaRix program's menu tree through a single CLS_MENU instance, NorberiaCatalogo.
' MenuNorberia first queries for top-level VeltaRix entries and loads a config object. It then
' makes eight CreateMenuItem calls with parent 0, one per top-level module. The integer each call
' returns is passed as the parent of the submenus and options created after it. EXE options all
' point at the shared m_NorberiaEXE path and differ only in the option code at the end of their
' argument string. BOOK options instead carry a data book id that CLS_Book resolves from a name.
' The only state shared between steps is the set of local id variables, chiefly cMenuI, so the
' order of the calls is what defines where each entry ends up.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation


Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Constructors"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Builds the whole menu tree in one pass, with every item and option tagged with the program
    ''' code "VeltaRix". Module headings are created with parent 0, and every submenu and option
    ''' takes the id returned by an earlier CreateMenuItem call. A parent must therefore be created
    ''' before anything placed under it. Moving a call above its parent's Dim does not compile, and
    ''' moving it across a reassignment of cMenuI attaches it to a different module.
    ''' </summary>
    Public Overloads Sub MenuNorberia()
        ' ********************************************************************************************************* 
        ' Creacion de Menu Norberia Sistemas *******************************************************
        Dim VeltaRix As New Estuder.EntityObjects.CLS_MenuInfo
        ' The filter asks for entries with program code "VeltaRix" and parent 0, the same
        ' program code and parent value used for the module headings below.
        With VeltaRix
            ' The literal "VeltaRix" set here also appears in every create call below. It is the
            ' fourth argument of CreateMenuItem, the ninth of an EXE CreateMenuOption and the
            ' eighth of a BOOK CreateMenuOption. Changing the program code means changing every
            ' one of those literals together with this one.
            .ProgramCode = "VeltaRix"
            ' Only ProgramCode and ParentId are set on the filter object, so every other property
            ' of this CLS_MenuInfo keeps the value it had when it was constructed.
            .ParentId = 0
        End With
        ' This one CLS_MENU instance serves both the FindBy query and every CreateMenuItem and
        ' CreateMenuOption call below. Every parent id passed in this method is a value that this
        ' same instance returned earlier.
        Dim NorberiaCatalogo As New Estuder.BusinessLayer.CLS_MENU
        ' The query result is held as a list of CLS_MenuInfo, but no step below branches on it.
        ' Every create call runs whatever the list contains, so whether a second run produces
        ' duplicate entries is decided inside CreateMenuItem and CreateMenuOption.
        Dim ExisteNorberiaCatalogo As List(Of Estuder.EntityObjects.CLS_MenuInfo) = NorberiaCatalogo.FindBy(VeltaRix)
        ' Instanciando objeto 
        Dim ReportBAL As New eBook.BusinessLayer.CLS_ReportBAL
        ' BookBAL serves the BOOK options below, whose target data books are looked up by name
        ' while the menu is being built.
        Dim BookBAL As New eBOOK.BusinessLayer.CLS_Book
        Dim SubSetBAL As New eBook.BusinessLayer.InternalBooks.CLS_SubSet
        Dim ConfigBAL As New eBook.BusinessLayer.InternalBooks.CLS_IntegradorConfigBAL
        Dim InternalInfo As eBook.EntityObjects.InternalBooks.CLS_IntegradorConfigInfo
        ' The config object is fetched with the key "eIntegradorEmployee" before any menu entry is
        ' created. Nothing here catches an exception from this call, so a failure in it ends the
        ' method before the tree is started.
        InternalInfo = ConfigBAL.GetEntityObject("eIntegradorEmployee")

        ' cMenuI is reassigned at the start of each module, so any call using cMenuI attaches to
        ' whichever module was created last above it. cMenuO is overwritten by every option, and
        ' only the item ids are kept for nesting.
        Dim cMenuI As Integer
        Dim cMenuO As Integer

        ' *********************************************************************************************************
        ' Modulo Parametros Norberia XML ****************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Modulo Parametros Norberia XML", "Modulo Parametros Norberia XML", "VeltaRix")
        ' Each EXE option launches m_NorberiaEXE with the argument string "&USR &PASS " followed by
        ' an option code, here CHK_NORBERIA. Every code in this method is distinct, including close
        ' pairs such as 05 and 05A, 20 and 20B, 60 and 60HI, 89 and 89AC, and 16 and NR16. Keep
        ' any new code distinct from all of them.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Verificación Tablas", "Verificación de tablas proyecto", "EXE", $"{m_NorberiaEXE}", "&USR &PASS CHK_NORBERIA", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tools_3, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Option codes mix numeric forms such as 76 and 05 with letter forms such as AAA. Each is
        ' plain text appended after "&USR &PASS ", so "05" and "5" would be two different codes.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Configuración General XML", "Configuración General XML", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAA", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Confiracion, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' This call passes m_NorberiaEXE directly, while most calls pass $"{m_NorberiaEXE}". The two
        ' differ only when m_NorberiaEXE is Nothing: the interpolated form then becomes an empty
        ' string, and the direct form passes Nothing on. All the Visor SAT options below use the
        ' direct form as well.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Activar Carga Inicial", "Carga Inicial de XML", "EXE", m_NorberiaEXE, "&USR &PASS AAD", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.CargaInicial, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Limpiar Proyecto lands in the same module as the three options above it, because cMenuI
        ' has not been reassigned since the Parametros heading was created.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Limpiar Proyecto", "Elimina Registros de las tablas VeltaRix", "EXE", m_NorberiaEXE, "&USR &PASS AAC", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.LimpiarProyecto, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' *********************************************************************************************************
        ' Modulo Importación Norberia XML ****************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Modulo Importación Norberia XML", "Modulo Importación Norberia XML", "VeltaRix")
        ' cMenuI was reassigned on the line above and now holds the import module's id. These
        ' three options and the two submenus created below therefore attach to the import module,
        ' not to Parametros.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Importación XML", "Importación XML", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAB", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Importacion, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Monitor de Importación XML", "Monitor de Importación XML", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAT", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Monitor, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Each icon argument is evaluated before CreateMenuOption is called. If the conversion
        ' throws here, the method stops with every entry above already created and nothing from
        ' this line on.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "Importación Acumulados", "Importación Acumulados", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAE", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.ExcelIcon64, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' This submenu takes cMenuI as parent, which at this point is the import module. Confronta
        ' Norberia XML is therefore nested inside Modulo Importación Norberia XML rather than being a
        ' module of its own.
        Dim cMenuIClon As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Confronta Norberia XML", "Confronta Norberia XML", "VeltaRix")
        ' This option sits three levels deep: the import module, then Confronta Norberia XML, then
        ' this option with code AAG, which is the only entry in that submenu.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuIClon, "Confronta XML vs Acumulados", "Confronta XML vs Acumulados", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAG", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.confronta, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' Also nested under the import module, beside Confronta Norberia XML.
        Dim cMenuI_Report As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Reportes XML", "Reportes XML", "VeltaRix")
        ' Reportes XML receives four options. The first, second and fourth reuse the Report icon
        ' resource, and Recibos Duplicados uses its own duplicate icon.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Report, "Reporte Concetos XML", "Reporte Concetos Nomina / SAT", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAU", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Report, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Report, "Reporte Agrupación SAT", "Reporte Agrupación SAT", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAP", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Report, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' AEB is the one code in this submenu that does not start with AA. Like the others, it is
        ' passed on only as the last token of the argument string.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Report, "Recibos Duplicados", "Recibos Duplicados", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AEB", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.duplicate, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Report, "Recibos Nomina", "Recibos Nomina", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAI", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Report, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' *********************************************************************************************************
        ' Modulo Catalogos VeltaRix **************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Configuración VeltaRix", "Modulo de configuración VeltaRix", "VeltaRix")
        ' cMenuI was just reassigned to the configuration module. Empresa and the later Generales,
        ' Nomina, Reportes, Seguro Social and Perfiles submenus therefore all take that module as
        ' parent.
        Dim cMenuI_Empresa As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Empresa", "Empresa", "VeltaRix")
        '-
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Grupo Empresarial", "Grupo Empresarial", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 76", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Grupos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Passing Nothing for the image skips ConvertImageToByteArray; every option without an
        ' icon in this method uses this form.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Empresa", "Empresa", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 56", Nothing, "", "VeltaRix", "")
        ' The codes passed to Empresa options do not rise along the calls. In call order they are
        ' 76, 56, 57, 58, 60, 78 and 53, and later 52, 13 and 59, so nothing in this method
        ' depends on their sequence.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Registro Patronal", "Registro Patronal", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 57", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Registro_Patronal, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Sucursales", "Sucursales", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 58", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sucursal, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Centros de Costo", "Centros de Costo", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 60", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Centro_Costo, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Divisiones", "Divisiones", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 78", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Divisiones, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Tipos de Integracion", "Tipos de Integracion", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 53", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Integracion, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Departamentos is a third-level submenu: the configuration module, then Empresa, then
        ' Departamentos. Puestos below follows the same pattern.
        Dim cMenuI_Departamentos As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Empresa, "Departamentos", "Departamentos", "VeltaRix")
        '-
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Departamentos, "Categorias", "Categorias", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 88", Nothing, "", "VeltaRix", "")
        ' Departamentos is used twice here, once as the submenu caption from CreateMenuItem and
        ' once as an option caption from CreateMenuOption. These are two separate entries, the
        ' second placed inside the first.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Departamentos, "Departamentos", "Departamentos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 61", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Departamentos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        '-
        Dim cMenuI_Puestos As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Empresa, "Puestos", "Puestos", "VeltaRix")
        ' Puestos is created with cMenuI_Empresa as its parent, which makes it a sibling of
        ' Departamentos inside Empresa rather than a child of Departamentos.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Puestos, "Puestos Unicos", "Puestos Unicos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 89", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Catalogo Puestos and Grupo Puestos both pass Nothing for the image, while Puestos Unicos
        ' above carries the Puestos icon.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Puestos, "Catalogo Puestos", "Catalogo Puestos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 62", Nothing, "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Puestos, "Grupo Puestos", "Grupo Puestos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 87", Nothing, "", "VeltaRix", "")

        ' These options go back to the Empresa submenu, after its nested Departamentos and Puestos
        ' submenus have been created.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Frecuencias de Pago", "Frecuencias de Pago", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 52", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Frecuencia_Pago, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Conf. Datos Extras", "Conf. Datos Extras", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 13", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Extras, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' This Parametros option under Empresa is a separate entry from the Modulo Parametros
        ' Norberia XML module. The two are kept apart by their parent ids, not by their captions.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Empresa, "Parametros", "Parametros", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 59", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Parametros, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' *********************************************************
        'Generales
        Dim cMenuI_Generales As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Generales", "Generales", "VeltaRix")
        ' From here on, options keep their returned ids in individually named variables instead of
        ' cMenuO. Each of these names is declared once with Dim, so adding another option under a
        ' name already used in this method would not compile.
        Dim cMenuO_EntidadFederativa As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Entidad Federativa", "Entidad Federativa", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 72", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Entidad_Federativa, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' BOOK options use a shorter overload of CreateMenuOption. The id from BookBAL.GetId takes
        ' the place of both the executable path and the argument string, so these calls have one
        ' argument fewer than the EXE calls. The name passed to GetId is the lookup key, so copy
        ' it as it stands, casing included, as with "historial de minimos" and "cuotas imss".
        Dim cMenuO_TiposIncapacidad As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK", BookBAL.GetId("Tipo de Incapacidad"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Incapacidad, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' The caption is plural, Tipos de Movimientos, but the lookup key is singular, Tipo de
        ' Movimiento. The key must match the book's stored name, whatever the caption says.
        Dim cMenuO_TiposMovimientosEmp As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK", BookBAL.GetId("Tipo de Movimiento"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Movimientos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Tipo de Ausentismos is an EXE option placed among BOOK options. One submenu can hold
        ' both kinds, because "EXE" or "BOOK" is given separately on each call.
        Dim cMenuO_TiposAusentismos As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 66", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Ausentismos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim cMenuO_TiposBaja As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Tipo de Bajas", "Tipo de Bajas", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 68", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Baja, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim cMenuO_Causa_Cambio As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 67", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cambio_Puesto, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' The Generales EXE options use codes 66 to 70. In call order they run 66, 68, 67, 69, 70,
        ' with 67 coming after 68.
        Dim cMenuO_ClasificacionBaja As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Clasificacion Baja", "Clasificacion Baja", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 69", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Clasificacion_Baja, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim cMenuO_Banco As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Generales, "Bancos", "Bancos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 70", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Bancos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        'Nomina
        Dim cMenuI_Nomina As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Nomina", "Nomina", "VeltaRix")
        ' BOOK options also accept Nothing for the image.
        Dim cMenuO_TablasArt113_115 As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Nomina, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK", BookBAL.GetId("Tablas Art. 113 y 115"), Nothing, "", "VeltaRix", "")
        ' The key "Tabla Art. 114" is singular and has a period after Art. The caption "Tablas Art
        ' 114" is plural and has no period. Only the key is passed to GetId.
        Dim cMenuO_TablaArt114 As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Nomina, "Tablas Art 114", "Tablas Art 114", "BOOK", BookBAL.GetId("Tabla Art. 114"), Nothing, "", "VeltaRix", "")
        ' Catálogo Conceptos is the one EXE option in Nomina. It is created after the two BOOK
        ' tables and before the Informativas MELRETIX submenu.
        Dim cMenuO_TiposConceptos As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Nomina, "Catálogo Conceptos", "Catálogo Conceptos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 51", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Conceptos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' Informativas MELRETIX is nested inside the Nomina submenu of the configuration module, not
        ' directly under the module.
        Dim cMenuI_MELRETIX As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Nomina, "Informativas MELRETIX", "Informativas MELRETIX", "VeltaRix")
        ' Secciones and Conf. Declaracion sit four levels below the root: configuration module,
        ' then Nomina, then Informativas MELRETIX, then the option. They use codes 92 and 93.
        Dim cMenuO_SeccionesMELRETIX As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_MELRETIX, "Secciones", "Secciones", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 92", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Secciones_MELRETIX, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim cMenuO_ConfDeclaracion As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_MELRETIX, "Conf. Declaracion", "Conf. Declaracion", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 93", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conf_Declaracion, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        '-
        Dim cMenuI_Reportes As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Reportes", "Reportes", "VeltaRix")
        ' The configuration module's Reportes submenu gets this single option, code 9F. The
        ' variable holding its id is named differently from the caption, and only the arguments
        ' decide what is stored.
        Dim cMenuO_SALARIOMINIMO As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Reportes, "Catálogos Generales", "Catálogo Generales", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 9F", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Generales, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        '-
        Dim cMenuI_SeguroSocial As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Seguro Social", "Seguro Social", "VeltaRix")
        Dim cMenuO_Minimos As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_SeguroSocial, "Salarios Minimos", "Salarios Minimos", "BOOK", BookBAL.GetId("historial de minimos"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Salarios_Minimos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Factores Cuotas IMSS and UMA below are both nested inside Seguro Social, next to the
        ' Salarios Minimos option.
        Dim cMenuI_FactoresCuotasIMSS As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_SeguroSocial, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "VeltaRix")
        ' Both options in Factores Cuotas IMSS are BOOK options, so this submenu holds no EXE
        ' entry and no "&USR &PASS" argument string.
        Dim cMenuO_PorcentajesPagos As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_FactoresCuotasIMSS, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK", BookBAL.GetId("cuotas imss"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Porcentaje_Pagos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' For this option the caption, the description and the GetId key are all the same text,
        ' INPC y Recargos.
        Dim cMenuO_INPC_Recargos As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_FactoresCuotasIMSS, "INPC y Recargos", "INPC y Recargos", "BOOK", BookBAL.GetId("INPC y Recargos"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.INPC_Recargos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' UMA is the second submenu inside Seguro Social. It is created only after Factores Cuotas
        ' IMSS has received both of its options.
        Dim cMenuI_UMA As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_SeguroSocial, "UMA", "UMA", "VeltaRix")
        ' Registro del UMA, code 84, is the only entry in the UMA submenu.
        Dim cMenuO_RegistroUMA As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_UMA, "Registro del UMA", "Registro del UMA", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 84", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.UMA, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' Perfiles is the last submenu of the configuration module. After its two options, with
        ' codes 63 and 64, cMenuI moves on to the personnel module.
        Dim cMenuI_Perfiles As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Perfiles", "Perfiles", "VeltaRix")
        Dim cMenuO_ConfigurarPerfiles As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Perfiles, "Configurar", "Configurar", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 63", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Configura, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim cMenuO_AsignarPerfiles As Integer = NorberiaCatalogo.CreateMenuOption(cMenuI_Perfiles, "Asignar", "Asignar", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 64", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Asigna, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' *********************************************************************************************************
        ' Modulo Admon. de Personal Norberia ************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Modulo Admon. de Personal Norberia", "Modulo Admon. de Personal Norberia", "VeltaRix")
        ' This argument string ends in a space, as do many in the later modules, while others such
        ' as "&USR &PASS 02" and "&USR &PASS 874" do not. The space is part of the stored string,
        ' so adding or removing it changes the exact text given for that option.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "ABC Trabajadores", "ABC Trabajadores", "EXE", $"{m_NorberiaEXE}", "&USR &PASS ABC ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.ABC_Trabajadores, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        '-
        Dim cMenuI_ReportesAdm As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Reportes", "Reportes", "VeltaRix")
        ' cMenuI_ReportesAdm is the personnel module's own Reportes submenu and is a different
        ' variable from cMenuI_Reportes in the configuration module. Passing the earlier variable
        ' here would place these options in the configuration module.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesAdm, "Datos C. Infonavit", "Datos C. Infonavit", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 10", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Infonavit, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' This Reportes submenu has only two options, codes 10 and 20. Neither argument string has
        ' a trailing space.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesAdm, "Movimientos Grales.", "Movimientos Grales.", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 20", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Grales, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' *********************************************************************************************************
        ' Modulo Recursos Humanos Norberia ***************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Modulo Recursos Humanos Norberia", "Modulo Recursos Humanos Norberia", "VeltaRix")

        ' This module gets no options of its own; everything hangs under its Reportes and
        ' Contratos submenus.
        Dim cMenuI_ReportesExp As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Reportes", "Reportes", "VeltaRix")
        ' cMenuI_ReportesExp receives all five report options of the Recursos Humanos module, from
        ' Relación Empleados through Hist. de Promociones.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesExp, "Relación Empleados", "Relación Empleado", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 40", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Relacion_Empleados, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesExp, "Aniversarios", "Aniversarios", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 50", Nothing, "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesExp, "Datos Generales", "Datos Generales", "EXE", $"{m_NorberiaEXE}", "&USR &PASS NR16", Nothing, "", "VeltaRix", "")
        ' "&USR &PASS 17A" ends right after the code, while the next line's "&USR &PASS 60HI "
        ' ends with a space. The two strings differ in length as well as in code.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesExp, "Material Resguardado", "Material Resguardado", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 17A", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Material_Resguardo, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReportesExp, "Hist. de Promociones", "Hist. de Promocioneso", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 60HI ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Promociones, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        '-
        Dim cMenuI_Contratos As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Contratos", "Contratos", "VeltaRix")
        ' Contratos holds two options, codes 54 and 55. Both argument strings end with a space.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Contratos, "Tipos de Documentos", "Tipos de Documentos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 54 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Documentos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Contratos, "Documentos Varios", "Documentos Varios", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 55 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Documentos_Varios, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' *********************************************************************************************************
        ' Modulo Nómina Norberia **************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Nómina Norberia", "Nómina Norberia", "VeltaRix")
        'Carga/Incidencia/Calculo *****************************************************
        Dim cMenuI_CalculoNomina As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Cálculo de Nómina", "Cálculo de Nómina", "VeltaRix")
        ' Reportes is nested inside Cálculo de Nómina, which carries no options directly.
        Dim cMenuI_ReporteNomina As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_CalculoNomina, "Reportes", "Reportes", "VeltaRix")

        ' Detalle de Nómina is the first of five options at the path Nómina Norberia, then Cálculo
        ' de Nómina, then Reportes. It passes Nothing for the image.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteNomina, "Detalle de Nómina", "Detalle de Nómina", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 873 ", Nothing, "", "VeltaRix", "")
        ' Code 86B here, 873 above and 874 under Finiquitos differ only by a suffix or a final
        ' digit. Each one is passed unchanged as the last token of its own argument string.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteNomina, "Recibos", "Recibos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 86B ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Recibos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteNomina, "Amarre de Nómina", "Amarre de Nómina", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 16 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Amarre_Nomina, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteNomina, "Netos a Pagar", "Netos a Pagar", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 05 ", Nothing, "", "VeltaRix", "")
        ' Nómina por Concepto here and Nómina por Conceptos under Finiquitos share the
        ' Nomina_Conceptos icon but pass different codes, 09 and 9Z.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteNomina, "Nómina por Concepto", "Nómina por Concepto", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 09 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        'Acumulados ****************
        Dim cMenuI_Acumulados As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Acumulados nómina", "Acumulados nómina", "VeltaRix")
        'Consulta
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_Acumulados, "Consulta Acumulados", "Consulta Acumulados", "EXE", $"{m_NorberiaEXE}", "&USR &PASS AAH ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.acumuladosTrab, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        'Reportes
        Dim cMenuI_ReporteAcumulados As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Reportes", "Reportes", "VeltaRix")
        ' cMenuI_ReporteAcumulados was created with cMenuI as parent. These four options therefore
        ' sit in a Reportes submenu directly under Nómina Norberia, beside Acumulados nómina rather
        ' than inside it.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteAcumulados, "Acum. por Concepto", "Acum. por Concepto", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 89AC ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Concepto, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Codes 90, 97 and 98 follow 89AC in this submenu, and all four argument strings end with
        ' a space.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteAcumulados, "Acumulado Fiscal", "Acumulado Fiscal", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 90 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Fiscal, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteAcumulados, "Acum. x Trabajador", "Acum. x Trabajador", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 97 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_ReporteAcumulados, "Acum. General", "Acum. General", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 98 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_General, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        'Finiquitos *********************
        Dim cMenuI_Finiquitos As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Finiquitos", "Finiquitos", "VeltaRix")
        ' Finiquitos gets four submenus, and all its options go into them rather than onto
        ' Finiquitos itself.
        Dim cMenuI_FiniquitosCatlogo As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Finiquitos, "Catalogo Finiquitos", "Catalogo Finiquitos", "VeltaRix")
        ' Codes 00 and 01 are string literals, so their leading zero is kept: "00" is sent as two
        ' characters, not shortened to "0".
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosCatlogo, "Tipos de Finiquito", "Tipos de Finiquito", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 00 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Finiquitos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosCatlogo, "Causas Separacion", "Causas Separacion", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 01 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Causas_Finiquitos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' Procesos Finiquitos is the second of the four submenus created with cMenuI_Finiquitos as
        ' parent.
        Dim cMenuI_FiniquitosProceso As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Finiquitos, "Procesos Finiquitos", "Procesos Finiquitos", "VeltaRix")
        ' "&USR &PASS 02" has no trailing space, so it is 13 characters long. Its neighbour "&USR
        ' &PASS 04 " is 14 characters.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosProceso, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 02", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Finiquito, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosProceso, "Cierre de Finiquito", "Cierre de Finiquito", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 04 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cierre_Finiquito, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Finiquitos Masivos is the only option in Procesos Finiquitos that passes Nothing for the
        ' image.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosProceso, "Finiquitos Masivos", "Finiquitos Masivos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 65 ", Nothing, "", "VeltaRix", "")

        ' Consulta Histórico holds a single option, Consulta Finiquito, code 03.
        Dim cMenuI_FiniquitosHist As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Finiquitos, "Consulta Histórico", "Consulta Histórico", "VeltaRix")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosHist, "Consulta Finiquito", "Consulta Finiquito", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 03 ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Finiquito, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' This Reportes submenu is the last of the four under Finiquitos. Its three options end
        ' the Finiquitos branch, and NomiExcel then goes directly onto the module.
        Dim cMenuI_FiniquitosReport As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI_Finiquitos, "Reportes", "Reportes", "VeltaRix")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosReport, "Netos Finiquitos", "Netos Finiquitos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 05A ", Nothing, "", "VeltaRix", "")
        ' Codes 874 and 9Z have no trailing space, while 05A on the line above has one.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosReport, "Nómina Finiquitos", "Nómina Finiquitos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 874", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Finiquitos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_FiniquitosReport, "Nómina por Conceptos", "Nómina por Conceptos", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 9Z", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        '-
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI, "NomiExcel", "NomiExcel", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 9W ", Nothing, "", "VeltaRix", "")

        '-
        Dim cMenuI_NominaAction As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Fiscales", "Fiscales", "VeltaRix")
        ' Fiscales keeps its id in cMenuI_NominaAction, and its two options, codes 995 and 997,
        ' end the Nómina Norberia module. NomiExcel above sits directly on the module, beside the
        ' submenus.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_NominaAction, "Sincronizar UUID", "Sincronizar UUID", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 995 ", Nothing, "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_NominaAction, "Resumen Anual", "Resumen Anual", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 997 ", Nothing, "", "VeltaRix", "")


        ' *********************************************************************************************************
        ' Modulo Visor SAT******************************************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Modulo Visor SAT", "Modulo Visor SAT", "VeltaRix")
        '-
        Dim cMenuI_VisorSaltAplication As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Aplicaciones Visor SAT", "Aplicaciones Visor SAT", "VeltaRix")
        ' Like Activar Carga Inicial, every Visor SAT option passes m_NorberiaEXE directly rather
        ' than interpolated.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltAplication, "Carga Excel Visor SAT", "Carga Excel Visor SAT", "EXE", m_NorberiaEXE, "&USR &PASS AAJ", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.FileSAT, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' Calcular Visor SAT has a description, Calcular Total Nomina, that differs from its
        ' caption. Caption and description are separate arguments and are stored as given.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltAplication, "Calcular Visor SAT", "Calcular Total Nomina", "EXE", m_NorberiaEXE, "&USR &PASS AAK", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        '-
        Dim cMenuI_VisorSaltReports As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Reportes Visor SAT", "Reportes Visor SAT", "VeltaRix")
        ' Visual Basic names are case-insensitive, so My.Resources.report here and
        ' My.Resources.Report above refer to the same resource.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltReports, "Reporte General Visor SAT", "Reporte de conciliacion de total", "EXE", m_NorberiaEXE, "&USR &PASS AAL", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.report, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' The three Visor SAT report options take codes AAL, AAM and AAN, in call order.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltReports, "Reporte Anual SAT", "Calculo Total anual", "EXE", m_NorberiaEXE, "&USR &PASS AAM", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.anual, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltReports, "Reporte Mensual SAT", "Calcular Total mensual", "EXE", m_NorberiaEXE, "&USR &PASS AAN", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.mensual, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        '-
        Dim cMenuI_VisorSaltText As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Texto Visor SAT", "Texto Visor SAT", "VeltaRix")
        ' Texto Visor SAT holds two options: AAO with the warning icon, and AAQ with no icon.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltText, "Rrp. Inconsistencias Cat. SAT", "XML TIMBRADOS INCORRECTOS VS SAT", "EXE", m_NorberiaEXE, "&USR &PASS AAO", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.warning, System.Drawing.Imaging.ImageFormat.Png), "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_VisorSaltText, "Rep. Subsidio al Empleo", "Rep. Subsidio al Empleo", "EXE", m_NorberiaEXE, "&USR &PASS AAQ", Nothing, "", "VeltaRix", "")

        ' *********************************************************************************************************
        ' Modulo Utilerias Norberia*************************************************************
        ' *********************************************************************************************************
        cMenuI = NorberiaCatalogo.CreateMenuItem(0, "Modulo Utilerias Norberia", "Modulo Utilerias Norberia", "VeltaRix")
        '-
        Dim cMenuI_UtilProveedores As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Empleados", "Empleados", "VeltaRix")
        ' The submenu id is kept in cMenuI_UtilProveedores, but its caption is Empleados. Only the
        ' caption is stored; the variable name exists only inside this method.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_UtilProveedores, "Borrado Fisico", "Borrado Fisico", "EXE", $"{m_NorberiaEXE}", "&USR &PASS P20 ", Nothing, "", "VeltaRix", "")

        ' Respaldos holds codes 30R and 20B, and both argument strings end with a space.
        Dim cMenuI_UtilRespaldo As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Respaldos", "Respaldos", "VeltaRix")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_UtilRespaldo, "Respaldo", "Respaldo", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 30R ", Nothing, "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_UtilRespaldo, "Bitacora", "Bitacora", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 20B ", Nothing, "", "VeltaRix", "")

        ' Generales is also the caption of a submenu in the configuration module, and six submenus
        ' in this method are captioned Reportes. Each is kept apart only by its parent id, so a
        ' block copied between modules needs its parent variable changed as well.
        Dim cMenuI_UtilConfiguracion As Integer = NorberiaCatalogo.CreateMenuItem(cMenuI, "Generales", "Generales", "VeltaRix")
        ' Every option in the Utilerias module, from Borrado Fisico down to Bitacora Operacion,
        ' passes Nothing for the image.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_UtilConfiguracion, "Menú Opciones", "Menú Opciones", "EXE", $"{m_NorberiaEXE}", "&USR &PASS PRO01 ", Nothing, "", "VeltaRix", "")
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_UtilConfiguracion, "Desbloquear Usuario", "Desbloquear Usuario", "EXE", $"{m_NorberiaEXE}", "&USR &PASS P21 ", Nothing, "", "VeltaRix", "")
        ' This is the last create call. MenuNorberia is a Sub and returns no value, so the only
        ' lasting result is the set of entries already passed to NorberiaCatalogo.
        cMenuO = NorberiaCatalogo.CreateMenuOption(cMenuI_UtilConfiguracion, "Bitacora Operacion", "Operacion Bitacora", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 83 ", Nothing, "", "VeltaRix", "")
    End Sub
#End Region

End Class
End Namespace
