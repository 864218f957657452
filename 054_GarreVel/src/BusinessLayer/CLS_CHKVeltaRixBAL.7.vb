' Builds the VeltaRix program menu through a single CLS_MENU object: CreateMenuItem makes
' containers and returns their ids, and CreateMenuOption attaches launchable entries under those
' ids. Eight top-level modules are created, and each is followed at once by its own submenus and
' options, so the source reads the tree one module at a time. Most options are of kind "EXE" and
' store the value of m_NorberiaEXE together with an argument string. Seven are of kind "BOOK" and
' store whatever CLS_Book.GetId returns for a book name. Icons are My.Resources images converted
' to PNG bytes, or Nothing, and the method returns nothing to its caller.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.CustomObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.EVRERA.BusinessLayer

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits CLS_AssemblyStructure

#Region " MenuNorberia "
    ''' <summary>
    ''' Builds the whole VeltaRix menu tree in one pass. Every CreateMenuItem call returns an
    ''' Integer id, and later calls pass that id as their parent. So a container must be created
    ''' before any option or submenu placed under it. Parent 0 puts an entry at the top level.
    ''' </summary>
    Public Sub MenuNorberia()
        'CODIGO PARA IR BUSCANDO - NORBERIA STUDER

        Dim objFilter As New CLS_MenuInfo
        ' The "VeltaRix" program code in this filter is the same string passed to every
        ' CreateMenuItem and CreateMenuOption call below.
        objFilter.ProgramCode = "VeltaRix"
        ' Both filter fields are set before FindBy runs. ParentId 0 names the same root level at
        ' which the eight top-level modules below are created.
        objFilter.ParentId = 0

        ' One CLS_MENU instance makes every item and option in this method, so every id passed as
        ' a parent below comes from this same object.
        Dim bllMenu As New CLS_MENU
        ' No Try block surrounds this call or any call below. An exception here ends MenuNorberia
        ' before any menu entry is created, and an exception from a later call stops the build at
        ' that call, so the calls after it never run.
        bllMenu.FindBy(objFilter)

        'CODIGO PARA CREAR EEL MENU

        Dim bllReports As New CLS_ReportBAL

        ' bllBook is used only by the BOOK options, where GetId is given a book name and its
        ' result is passed in place of the executable and argument string.
        Dim bllBook As New CLS_Book
        Dim BLLSubSet As New CLS_SubSet
        Dim bllConfigEntity As New CLS_IntegradorConfigBAL
        Dim IntegradorConfig As LORVAVEX.MINETRA.CoreFoundation.eBook.entity.CLS_IntegradorConfig
        ' GetEntityObject is called with the key "eIntegradorEmployee" before any menu creation,
        ' so anything it throws also stops the method before the first item is made.
        IntegradorConfig = bllConfigEntity.GetEntityObject("eIntegradorEmployee")

        'MENU DE NORBERIA XML

        'SUB-MENU'S
        '   GENERALES VELTARIX XML

        'MODULO DE PARAMETROS

        Dim Parent_XMLParameters As Integer

        ' First top-level module. Its id, kept in Parent_XMLParameters, is the parent of the four
        ' options that follow.
        Parent_XMLParameters = bllMenu.CreateMenuItem(0, "Modulo Parametros Norberia XML", "Modulo Parametros Norberia XML", "VeltaRix")

        ' Every EXE option launches m_NorberiaEXE. Only the code after "&USR &PASS" differs, and it
        ' picks the screen to open, here "CHK_NORBERIA". Icons are stored as PNG bytes from
        ' ConvertImageToByteArray, and options that pass Nothing are registered without an icon.
        bllMenu.CreateMenuOption(Parent_XMLParameters, "Verificación Tablas", "Verificación de tablas proyecto", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS CHK_NORBERIA",
          CLS_Image.ConvertImageToByteArray(My.Resources.Tools_3, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' String.Format with the single placeholder "{0}" yields the same text as m_NorberiaEXE. The
        ' exception is when m_NorberiaEXE is Nothing: String.Format then gives an empty string,
        ' while the options that pass m_NorberiaEXE directly hand over Nothing.
        bllMenu.CreateMenuOption(Parent_XMLParameters, "Configuración General XML", "Configuración General XML", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAA",
          CLS_Image.ConvertImageToByteArray(My.Resources.Confiracion, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' m_NorberiaEXE is passed directly here rather than through String.Format, so a Nothing
        ' value reaches CreateMenuOption unchanged.
        bllMenu.CreateMenuOption(Parent_XMLParameters, "Activar Carga Inicial", "Carga Inicial de XML", "EXE",
          m_NorberiaEXE, "&USR &PASS AAD",
          CLS_Image.ConvertImageToByteArray(My.Resources.CargaInicial, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' The two text arguments differ here ("Limpiar Proyecto" against "Elimina Registros de las
        ' tablas VeltaRix"), as they do for the first option of this module. Most other entries
        ' repeat the same text in both.
        bllMenu.CreateMenuOption(Parent_XMLParameters, "Limpiar Proyecto", "Elimina Registros de las tablas VeltaRix", "EXE",
          m_NorberiaEXE, "&USR &PASS AAC",
          CLS_Image.ConvertImageToByteArray(My.Resources.LimpiarProyecto, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        'MODULO DE IMPORTACION

        Dim Parent_XMLImport As Integer

        ' Second top-level module. Besides its three options, its id is also the parent of the
        ' Confronta and Reportes XML submenus created further down, so those two are nested inside
        ' this module rather than placed at the root.
        Parent_XMLImport = bllMenu.CreateMenuItem(0, "Modulo Importación Norberia XML", "Modulo Importación Norberia XML", "VeltaRix")

        ' The argument string is stored exactly as written, here "&USR &PASS AAB". The "&USR" and
        ' "&PASS" tokens are literal text, and nothing in this method substitutes them.
        bllMenu.CreateMenuOption(Parent_XMLImport, "Importación XML", "Importación XML", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAB",
          CLS_Image.ConvertImageToByteArray(My.Resources.Importacion, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' My.Resources.Monitor is read and encoded when the option is registered. CreateMenuOption
        ' receives only the resulting bytes, not the resource name.
        bllMenu.CreateMenuOption(Parent_XMLImport, "Monitor de Importación XML", "Monitor de Importación XML", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAT",
          CLS_Image.ConvertImageToByteArray(My.Resources.Monitor, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' This option still goes to Parent_XMLImport. Every option names its parent id explicitly,
        ' so creating submenus next to it does not change where it lands.
        bllMenu.CreateMenuOption(Parent_XMLImport, "Importación Acumulados", "Importación Acumulados", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAE",
          CLS_Image.ConvertImageToByteArray(My.Resources.ExcelIcon64, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        'MODULO DE CONFRONTA NORBERIA

        Dim Parent_Confronta As Integer
        ' The parent is Parent_XMLImport, not 0, so the path is root, then Modulo Importación
        ' Norberia XML, then Confronta Norberia XML. The assignment to Parent_XMLImport above must
        ' already have run.
        Parent_Confronta = bllMenu.CreateMenuItem(Parent_XMLImport, "Confronta Norberia XML", "Confronta Norberia XML", "VeltaRix")

        ' This is the only option under Confronta, so that submenu holds exactly one entry.
        bllMenu.CreateMenuOption(Parent_Confronta, "Confronta XML vs Acumulados", "Confronta XML vs Acumulados", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAG",
          CLS_Image.ConvertImageToByteArray(My.Resources.confronta, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        'MODULO DE REPORTES

        Dim Parent_XMLReport As Integer

        ' Also parented by Parent_XMLImport, so the XML reports sit beside Confronta inside the
        ' import module. Its caption "Reportes XML" differs from the six plain "Reportes" submenus
        ' created later.
        Parent_XMLReport = bllMenu.CreateMenuItem(Parent_XMLImport, "Reportes XML", "Reportes XML", "VeltaRix")

        ' My.Resources.report is used for three options in this submenu and one in the viewer
        ' module. ConvertImageToByteArray is called separately each time rather than once for the
        ' shared image.
        bllMenu.CreateMenuOption(Parent_XMLReport, "Reporte Concetos XML", "Reporte Concetos Nomina / SAT", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAU",
          CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        bllMenu.CreateMenuOption(Parent_XMLReport, "Reporte Agrupación SAT", "Reporte Agrupación SAT", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAP",
          CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_XMLReport, "Recibos Duplicados", "Recibos Duplicados", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AEB",
          CLS_Image.ConvertImageToByteArray(My.Resources.duplicate, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_XMLReport, "Recibos Nomina", "Recibos Nomina", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAI",
          CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "VeltaRix", "")


        'PARAMETROS DE NORBERIA

        'CONFIGURACIÓN EMPRESA
        Dim ParentParam As Integer
        ' Config_Empresa holds the id of the "Empresa" submenu. It parents the company options,
        ' the Departamentos and Puestos submenus, and the options created after those submenus.
        Dim Config_Empresa As Integer
        Dim CatDepartamento As Integer
        Dim Puestos As Integer
        Dim Parent_Param As Integer

        ' ParentParam is the root of the configuration module. Empresa, Generales, Nomina,
        ' Reportes, Seguro Social and Perfiles are all created with it as parent, so it must be
        ' assigned before any of them. Unlike most items, its two text arguments differ.
        ParentParam = bllMenu.CreateMenuItem(0, "Configuración VeltaRix", "Modulo de configuración VeltaRix", "VeltaRix")
        ' "Empresa" is both the caption of this submenu and of an option created inside it. The
        ' two are separate entries: one is an item, the other an option whose parent is this id.
        Config_Empresa = bllMenu.CreateMenuItem(ParentParam, "Empresa", "Empresa", "VeltaRix")

        bllMenu.CreateMenuOption(Config_Empresa, "Grupo Empresarial", "Grupo Empresarial", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 76",
            CLS_Image.ConvertImageToByteArray(My.Resources.Grupos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Empresa", "Empresa", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 56", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Registro Patronal", "Registro Patronal", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 57",
          CLS_Image.ConvertImageToByteArray(My.Resources.Registro_Patronal, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Sucursales", "Sucursales", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 58",
          CLS_Image.ConvertImageToByteArray(My.Resources.Sucursal, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Centros de Costo", "Centros de Costo", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 60",
          CLS_Image.ConvertImageToByteArray(My.Resources.Centro_Costo, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Divisiones", "Divisiones", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 78",
          CLS_Image.ConvertImageToByteArray(My.Resources.Divisiones, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Tipos de Integracion", "Tipos de Integracion", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 53",
          CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Integracion, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        'MENU DE DEPARTAMENTOS
        CatDepartamento = bllMenu.CreateMenuItem(Config_Empresa, "Departamentos", "Departamentos", "VeltaRix")

        ' CatDepartamento was created with Config_Empresa as parent, so its two options sit three
        ' levels below the root: configuration, Empresa, Departamentos.
        bllMenu.CreateMenuOption(CatDepartamento, "Categorias", "Categorias", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 88", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(CatDepartamento, "Departamentos", "Departamentos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 61",
          CLS_Image.ConvertImageToByteArray(My.Resources.Departamentos, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        'MENU DE PUESTOS

        Puestos = bllMenu.CreateMenuItem(Config_Empresa, "Puestos", "Puestos", "VeltaRix")

        ' Puestos follows the same pattern as Departamentos. Its three options are at the third
        ' level, and two of them ("Catalogo Puestos", "Grupo Puestos") have no icon.
        bllMenu.CreateMenuOption(Puestos, "Puestos Unicos", "Puestos Unicos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 89",
          CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Puestos, "Catalogo Puestos", "Catalogo Puestos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 62", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Puestos, "Grupo Puestos", "Grupo Puestos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 87", Nothing, "", "VeltaRix", "")


        ' After the Departamentos and Puestos submenus, options are attached to Config_Empresa
        ' again. Because the parent is passed explicitly, mixing submenu and option creation never
        ' moves these options into the most recently created submenu.
        bllMenu.CreateMenuOption(Config_Empresa, "Frecuencias de Pago", "Frecuencias de Pago", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 52",
          CLS_Image.ConvertImageToByteArray(My.Resources.Frecuencia_Pago, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Conf. Datos Extras", "Conf. Datos Extras", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 13",
          CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Extras, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Config_Empresa, "Parametros", "Parametros", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 59",
          CLS_Image.ConvertImageToByteArray(My.Resources.Parametros, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Parent_GEneral As Integer
        ' Parent_GEneral is the configuration "Generales" submenu. A second submenu captioned
        ' "Generales" is created later under the utilities module, and the two differ only by
        ' parent id.
        Parent_GEneral = bllMenu.CreateMenuItem(ParentParam, "Generales", "Generales", "VeltaRix")
        bllMenu.CreateMenuOption(Parent_GEneral, "Entidad Federativa", "Entidad Federativa", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 72",
          CLS_Image.ConvertImageToByteArray(My.Resources.Entidad_Federativa, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' BOOK options pass bllBook.GetId(...) where EXE options pass the executable and the
        ' argument string, so this call has nine arguments against ten for an EXE option. The name
        ' lookup runs while the menu is being built.
        bllMenu.CreateMenuOption(Parent_GEneral, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK",
          bllBook.GetId("Tipo de Incapacidad"),
        CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Incapacidad, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' GetId receives only "Tipo de Movimiento", not the plural caption "Tipos de Movimientos".
        ' Only that lookup text chooses the book.
        bllMenu.CreateMenuOption(Parent_GEneral, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK",
          bllBook.GetId("Tipo de Movimiento"),
        CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Movimientos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' The EXE form resumes inside the same submenu, so BOOK and EXE options can share one
        ' parent.
        bllMenu.CreateMenuOption(Parent_GEneral, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 66",
          CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Ausentismos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_GEneral, "Tipo de Bajas", "Tipo de Bajas", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 68",
          CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Baja, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_GEneral, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 67",
         CLS_Image.ConvertImageToByteArray(My.Resources.Cambio_Puesto, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_GEneral, "Clasificacion Baja", "Clasificacion Baja", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 69",
         CLS_Image.ConvertImageToByteArray(My.Resources.Clasificacion_Baja, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_GEneral, "Bancos", "Bancos", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 70",
         CLS_Image.ConvertImageToByteArray(My.Resources.Bancos, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Parent_Nomina As Integer
        Parent_Nomina = bllMenu.CreateMenuItem(ParentParam, "Nomina", "Nomina", "VeltaRix")
        ' Both article tables are BOOK options registered with Nothing as icon. Only the lookup
        ' texts "Tablas Art. 113 y 115" and "Tabla Art. 114" tie them to their books.
        bllMenu.CreateMenuOption(Parent_Nomina, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK",
          bllBook.GetId("Tablas Art. 113 y 115"), Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_Nomina, "Tablas Art 114", "Tablas Art 114", "BOOK",
          bllBook.GetId("Tabla Art. 114"), Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_Nomina, "Catálogo Conceptos", "Catálogo Conceptos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 51",
          CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Conceptos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim Parent_Informativas As Integer
        ' Informativas MELRETIX is nested inside the Nomina submenu of configuration, not placed
        ' directly on the configuration module.
        Parent_Informativas = bllMenu.CreateMenuItem(Parent_Nomina, "Informativas MELRETIX", "Informativas MELRETIX", "VeltaRix")
        ' Options here are created under Parent_Informativas, at the fourth level: configuration,
        ' Nomina, Informativas MELRETIX, then the option.
        bllMenu.CreateMenuOption(Parent_Informativas, "Secciones", "Secciones", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 92",
          CLS_Image.ConvertImageToByteArray(My.Resources.Secciones_MELRETIX, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_Informativas, "Conf. Declaracion", "Conf. Declaracion", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 93",
          CLS_Image.ConvertImageToByteArray(My.Resources.Conf_Declaracion, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Parent_Reportes As Integer
        ' First of six submenus captioned plain "Reportes". Each is a separate item, distinguished
        ' only by the parent id it receives, here ParentParam.
        Parent_Reportes = bllMenu.CreateMenuItem(ParentParam, "Reportes", "Reportes", "VeltaRix")
        bllMenu.CreateMenuOption(Parent_Reportes, "Catálogos Generales", "Catálogo Generales", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 9F",
          CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Generales, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim Parent_Seguro_Social As Integer
        ' Seguro Social holds one BOOK option directly, plus the Factores Cuotas IMSS and UMA
        ' submenus. Both submenus are created with Parent_Seguro_Social as parent, after that
        ' option.
        Parent_Seguro_Social = bllMenu.CreateMenuItem(ParentParam, "Seguro Social", "Seguro Social", "VeltaRix")
        ' The lookup text "historial de minimos" is all lower case, as is "cuotas imss" below,
        ' while "INPC y Recargos" keeps its capitals. GetId receives each string exactly as
        ' written, so any case handling is up to it.
        bllMenu.CreateMenuOption(Parent_Seguro_Social, "Salarios Minimos", "Salarios Minimos", "BOOK",
          bllBook.GetId("historial de minimos"),
        CLS_Image.ConvertImageToByteArray(My.Resources.Salarios_Minimos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim Parent_Factores As Integer
        Parent_Factores = bllMenu.CreateMenuItem(Parent_Seguro_Social, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "VeltaRix")
        bllMenu.CreateMenuOption(Parent_Factores, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK",
          bllBook.GetId("cuotas imss"),
        CLS_Image.ConvertImageToByteArray(My.Resources.Porcentaje_Pagos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_Factores, "INPC y Recargos", "INPC y Recargos", "BOOK",
          bllBook.GetId("INPC y Recargos"),
        CLS_Image.ConvertImageToByteArray(My.Resources.INPC_Recargos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim Parent_UMA As Integer
        Parent_UMA = bllMenu.CreateMenuItem(Parent_Seguro_Social, "UMA", "UMA", "VeltaRix")
        ' The UMA submenu holds this single EXE option.
        bllMenu.CreateMenuOption(Parent_UMA, "Registro del UMA", "Registro del UMA", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 84",
         CLS_Image.ConvertImageToByteArray(My.Resources.UMA, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Parent_Perfiles As Integer
        ' Perfiles is the last of the six configuration submenus. Its two options differ only in
        ' caption, icon and code.
        Parent_Perfiles = bllMenu.CreateMenuItem(ParentParam, "Perfiles", "Perfiles", "VeltaRix")

        bllMenu.CreateMenuOption(Parent_Perfiles, "Configurar", "Configurar", "EXE",
           String.Format("{0}", m_NorberiaEXE), "&USR &PASS 63",
           CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Configura, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Parent_Perfiles, "Asignar", "Asignar", "EXE",
           String.Format("{0}", m_NorberiaEXE), "&USR &PASS 64",
           CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Asigna, Imaging.ImageFormat.Png), "", "VeltaRix", "")


        '' Modulo de Administración de Personal
        Dim Modulo_Admon_Personal As Integer
        ' Fourth top-level module. ABC Trabajadores is attached directly to it before its Reportes
        ' submenu is created, so an option and a submenu share this parent.
        Modulo_Admon_Personal = bllMenu.CreateMenuItem(0, "Modulo Admon. de Personal Norberia", "Modulo Admon. de Personal Norberia", "VeltaRix")
        bllMenu.CreateMenuOption(Modulo_Admon_Personal, "ABC Trabajadores", "ABC Trabajadores", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS ABC ",
         CLS_Image.ConvertImageToByteArray(My.Resources.ABC_Trabajadores, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        Dim Admon_Reportes As Integer
        ' Second plain "Reportes" submenu, parented by Modulo_Admon_Personal.
        Admon_Reportes = bllMenu.CreateMenuItem(Modulo_Admon_Personal, "Reportes", "Reportes", "VeltaRix")
        bllMenu.CreateMenuOption(Admon_Reportes, "Datos C. Infonavit", "Datos C. Infonavit", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 10",
         CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Infonavit, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Admon_Reportes, "Movimientos Grales.", "Movimientos Grales.", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 20",
         CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Grales, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        '' Modulo de Recursos Humanos
        Dim Modulo_RRHH As Integer
        ' Fifth top-level module. It gets no options of its own, only the Reportes and Contratos
        ' submenus created with Modulo_RRHH as parent.
        Modulo_RRHH = bllMenu.CreateMenuItem(0, "Modulo Recursos Humanos Norberia", "Modulo Recursos Humanos Norberia", "VeltaRix")

        Dim RH_Reportes As Integer
        RH_Reportes = bllMenu.CreateMenuItem(Modulo_RRHH, "Reportes", "Reportes", "VeltaRix")
        bllMenu.CreateMenuOption(RH_Reportes, "Relación Empleados", "Relación Empleado", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 40",
         CLS_Image.ConvertImageToByteArray(My.Resources.Relacion_Empleados, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(RH_Reportes, "Aniversarios", "Aniversarios", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 50", Nothing, "", "VeltaRix", "")
        ' Codes are free text. This group mixes plain numbers ("40", "50") with letter forms
        ' ("NR16", "17A", "60HI "), and none is checked or normalised in this method.
        bllMenu.CreateMenuOption(RH_Reportes, "Datos Generales", "Datos Generales", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS NR16", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(RH_Reportes, "Material Resguardado", "Material Resguardado", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 17A",
         CLS_Image.ConvertImageToByteArray(My.Resources.Material_Resguardo, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(RH_Reportes, "Hist. de Promociones", "Hist. de Promocioneso", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 60HI ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Promociones, Imaging.ImageFormat.Png), "", "VeltaRix", "")


        Dim RH_Contratos As Integer
        ' Contratos is the second RRHH submenu. Its two options follow directly.
        RH_Contratos = bllMenu.CreateMenuItem(Modulo_RRHH, "Contratos", "Contratos", "VeltaRix")
        bllMenu.CreateMenuOption(RH_Contratos, "Tipos de Documentos", "Tipos de Documentos", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 54 ",
          CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Documentos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(RH_Contratos, "Documentos Varios", "Documentos Varios", "EXE",
          String.Format("{0}", m_NorberiaEXE), "&USR &PASS 55 ",
          CLS_Image.ConvertImageToByteArray(My.Resources.Documentos_Varios, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        '' Modulo de Nómina
        Dim Modulo_Nomina As Integer
        ' Payroll calculation reports end up three levels deep: Nómina Norberia, then Cálculo de
        ' Nómina, then Reportes.
        Modulo_Nomina = bllMenu.CreateMenuItem(0, "Nómina Norberia", "Nómina Norberia", "VeltaRix")

        Dim Nomina_Calculo As Integer
        ' Nomina_Calculo only parents Calculo_Reportes, and no option is created directly under
        ' it.
        Nomina_Calculo = bllMenu.CreateMenuItem(Modulo_Nomina, "Cálculo de Nómina", "Cálculo de Nómina", "VeltaRix")

        Dim Calculo_Reportes As Integer
        Calculo_Reportes = bllMenu.CreateMenuItem(Nomina_Calculo, "Reportes", "Reportes", "VeltaRix")

        ' Five report options follow in Calculo_Reportes. Two of them, "Detalle de Nómina" and
        ' "Netos a Pagar", carry no icon.
        bllMenu.CreateMenuOption(Calculo_Reportes, "Detalle de Nómina", "Detalle de Nómina", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 873 ", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Calculo_Reportes, "Recibos", "Recibos", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 86B ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Recibos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Calculo_Reportes, "Amarre de Nómina", "Amarre de Nómina", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 16 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Amarre_Nomina, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Calculo_Reportes, "Netos a Pagar", "Netos a Pagar", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 05 ", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Calculo_Reportes, "Nómina por Concepto", "Nómina por Concepto", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 09 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim AcumuladosNomina As Integer
        ' AcumuladosNomina holds only Consulta Acumulados. The accumulated reports below go to
        ' Acumulado_Reportes, which is created under Modulo_Nomina, so they appear beside this
        ' submenu, not inside it.
        AcumuladosNomina = bllMenu.CreateMenuItem(Modulo_Nomina, "Acumulados nómina", "Acumulados nómina", "VeltaRix")
        bllMenu.CreateMenuOption(AcumuladosNomina, "Consulta Acumulados", "Consulta Acumulados", "EXE",
       String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAH ",
       CLS_Image.ConvertImageToByteArray(My.Resources.acumuladosTrab, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Acumulado_Reportes As Integer
        ' Fifth plain "Reportes" submenu. Its parent is Modulo_Nomina, so its path is Nómina
        ' Norberia then Reportes, one level shallower than the calculation reports.
        Acumulado_Reportes = bllMenu.CreateMenuItem(Modulo_Nomina, "Reportes", "Reportes", "VeltaRix")
        bllMenu.CreateMenuOption(Acumulado_Reportes, "Acum. por Concepto", "Acum. por Concepto", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 89AC ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Concepto, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Acumulado_Reportes, "Acumulado Fiscal", "Acumulado Fiscal", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 90 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Fiscal, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Acumulado_Reportes, "Acum. x Trabajador", "Acum. x Trabajador", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 97 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Acumulado_Reportes, "Acum. General", "Acum. General", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 98 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_General, Imaging.ImageFormat.Png), "", "VeltaRix", "")


        Dim Nomina_Finiquitos As Integer
        ' Finiquitos has no direct options. Catalogo Finiquitos, Procesos Finiquitos, Consulta
        ' Histórico and Reportes are all created with Nomina_Finiquitos as parent.
        Nomina_Finiquitos = bllMenu.CreateMenuItem(Modulo_Nomina, "Finiquitos", "Finiquitos", "VeltaRix")

        Dim Finiquitos_Catalogo As Integer
        Finiquitos_Catalogo = bllMenu.CreateMenuItem(Nomina_Finiquitos, "Catalogo Finiquitos", "Catalogo Finiquitos", "VeltaRix")
        bllMenu.CreateMenuOption(Finiquitos_Catalogo, "Tipos de Finiquito", "Tipos de Finiquito", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 00 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Finiquitos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Finiquitos_Catalogo, "Causas Separacion", "Causas Separacion", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 01 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Causas_Finiquitos, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Finiquitos_Procesos As Integer
        Finiquitos_Procesos = bllMenu.CreateMenuItem(Nomina_Finiquitos, "Procesos Finiquitos", "Procesos Finiquitos", "VeltaRix")
        bllMenu.CreateMenuOption(Finiquitos_Procesos, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 02",
         CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Finiquito, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Finiquitos_Procesos, "Cierre de Finiquito", "Cierre de Finiquito", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 04 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Cierre_Finiquito, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Finiquitos_Procesos, "Finiquitos Masivos", "Finiquitos Masivos", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 65 ", Nothing, "", "VeltaRix", "")


        Dim Finiquito_Consulta As Integer
        Finiquito_Consulta = bllMenu.CreateMenuItem(Nomina_Finiquitos, "Consulta Histórico", "Consulta Histórico", "VeltaRix")
        bllMenu.CreateMenuOption(Finiquito_Consulta, "Consulta Finiquito", "Consulta Finiquito", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 03 ",
         CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Finiquito, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Finiquitos_Reportes As Integer
        Finiquitos_Reportes = bllMenu.CreateMenuItem(Nomina_Finiquitos, "Reportes", "Reportes", "VeltaRix")
        bllMenu.CreateMenuOption(Finiquitos_Reportes, "Netos Finiquitos", "Netos Finiquitos", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 05A ", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Finiquitos_Reportes, "Nómina Finiquitos", "Nómina Finiquitos", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 874",
         CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Finiquitos, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' The Nomina_Conceptos image is used again here, after "Nómina por Concepto" in the
        ' calculation reports. It is converted again for this call.
        bllMenu.CreateMenuOption(Finiquitos_Reportes, "Nómina por Conceptos", "Nómina por Conceptos", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 9Z",
         CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        ' NomiExcel is the only option whose direct parent is Modulo_Nomina. It is created between
        ' the Finiquitos and Fiscales submenus.
        bllMenu.CreateMenuOption(Modulo_Nomina, "NomiExcel", "NomiExcel", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 9W ", Nothing, "", "VeltaRix", "")

        Dim Fiscales_Nomina As Integer
        ' Fiscales is the last Nómina submenu, with two options that have no icon.
        Fiscales_Nomina = bllMenu.CreateMenuItem(Modulo_Nomina, "Fiscales", "Fiscales", "VeltaRix")
        bllMenu.CreateMenuOption(Fiscales_Nomina, "Sincronizar UUID", "Sincronizar UUID", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 995 ", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Fiscales_Nomina, "Resumen Anual", "Resumen Anual", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 997 ", Nothing, "", "VeltaRix", "")

        'MODULO DE VISOR SAT
        Dim Modulo_Visor As Integer
        ' The EXE options of the SAT viewer pass m_NorberiaEXE directly instead of through
        ' String.Format.
        Modulo_Visor = bllMenu.CreateMenuItem(0, "Modulo Visor SAT", "Modulo Visor SAT", "VeltaRix")

        Dim Visor_Aplicaciones As Integer
        ' The viewer module has three submenus: Aplicaciones, Reportes and Texto. Each option is
        ' created after the id of its submenu has been assigned.
        Visor_Aplicaciones = bllMenu.CreateMenuItem(Modulo_Visor, "Aplicaciones Visor SAT", "Aplicaciones Visor SAT", "VeltaRix")

        bllMenu.CreateMenuOption(Visor_Aplicaciones, "Carga Excel Visor SAT", "Carga Excel Visor SAT", "EXE",
         m_NorberiaEXE, "&USR &PASS AAJ",
         CLS_Image.ConvertImageToByteArray(My.Resources.FileSAT, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Visor_Aplicaciones, "Calcular Visor SAT", "Calcular Total Nomina", "EXE",
         m_NorberiaEXE, "&USR &PASS AAK",
         CLS_Image.ConvertImageToByteArray(My.Resources.Calculo, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Visor_Reportes As Integer
        Visor_Reportes = bllMenu.CreateMenuItem(Modulo_Visor, "Reportes Visor SAT", "Reportes Visor SAT", "VeltaRix")

        bllMenu.CreateMenuOption(Visor_Reportes, "Reporte General Visor SAT", "Reporte de conciliacion de total", "EXE",
         m_NorberiaEXE, "&USR &PASS AAL",
         CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Visor_Reportes, "Reporte Anual SAT", "Calculo Total anual", "EXE",
         m_NorberiaEXE, "&USR &PASS AAM",
         CLS_Image.ConvertImageToByteArray(My.Resources.anual, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Visor_Reportes, "Reporte Mensual SAT", "Calcular Total mensual", "EXE",
         m_NorberiaEXE, "&USR &PASS AAN",
         CLS_Image.ConvertImageToByteArray(My.Resources.mensual, Imaging.ImageFormat.Png), "", "VeltaRix", "")

        Dim Visor_Texto As Integer
        Visor_Texto = bllMenu.CreateMenuItem(Modulo_Visor, "Texto Visor SAT", "Texto Visor SAT", "VeltaRix")

        ' The second text argument ("XML TIMBRADOS INCORRECTOS VS SAT") shares no wording with the
        ' caption. The two texts are passed independently, and nothing here derives one from the
        ' other.
        bllMenu.CreateMenuOption(Visor_Texto, "Rrp. Inconsistencias Cat. SAT", "XML TIMBRADOS INCORRECTOS VS SAT", "EXE",
         m_NorberiaEXE, "&USR &PASS AAO",
         CLS_Image.ConvertImageToByteArray(My.Resources.warning, Imaging.ImageFormat.Png), "", "VeltaRix", "")
        ' This is the last viewer option and the only one in that module without an icon.
        bllMenu.CreateMenuOption(Visor_Texto, "Rep. Subsidio al Empleo", "Rep. Subsidio al Empleo", "EXE",
         m_NorberiaEXE, "&USR &PASS AAQ", Nothing, "", "VeltaRix", "")


        'MODULO TRABAJADORES CS-NORBERIA
        Dim Modulo_Norberia_Empleado As Integer

        ' The stored caption is "Modulo Utilerias Norberia". Its Empleados, Respaldos and Generales
        ' submenus are created under this id.
        Modulo_Norberia_Empleado = bllMenu.CreateMenuItem(0, "Modulo Utilerias Norberia", "Modulo Utilerias Norberia", "VeltaRix")

        Dim Norberia_Empleados As Integer
        Norberia_Empleados = bllMenu.CreateMenuItem(Modulo_Norberia_Empleado, "Empleados", "Empleados", "VeltaRix")
        ' Every option in this utilities module, here and below, is registered without an icon.
        bllMenu.CreateMenuOption(Norberia_Empleados, "Borrado Fisico", "Borrado Fisico", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS P20 ", Nothing, "", "VeltaRix", "")

        Dim Norberia_Respaldos As Integer
        Norberia_Respaldos = bllMenu.CreateMenuItem(Modulo_Norberia_Empleado, "Respaldos", "Respaldos", "VeltaRix")
        bllMenu.CreateMenuOption(Norberia_Respaldos, "Respaldo", "Respaldo", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 30R ", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Norberia_Respaldos, "Bitacora", "Bitacora", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 20B ", Nothing, "", "VeltaRix", "")

        Dim Norberia_Generales As Integer
        Norberia_Generales = bllMenu.CreateMenuItem(Modulo_Norberia_Empleado, "Generales", "Generales", "VeltaRix")
        ' This Generales is a different item from the configuration Generales under ParentParam.
        ' The two share a caption but have different parent ids.
        bllMenu.CreateMenuOption(Norberia_Generales, "Menú Opciones", "Menú Opciones", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS PRO01 ", Nothing, "", "VeltaRix", "")
        bllMenu.CreateMenuOption(Norberia_Generales, "Desbloquear Usuario", "Desbloquear Usuario", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS P21 ", Nothing, "", "VeltaRix", "")
        ' Final call of the method. The ids held in the local variables go out of scope when
        ' MenuNorberia returns, so nothing later in this method can attach more entries to these
        ' containers.
        bllMenu.CreateMenuOption(Norberia_Generales, "Bitacora Operacion", "Operacion Bitacora", "EXE",
         String.Format("{0}", m_NorberiaEXE), "&USR &PASS 83 ", Nothing, "", "VeltaRix", "")

    End Sub
#End Region

End Class
End Namespace
