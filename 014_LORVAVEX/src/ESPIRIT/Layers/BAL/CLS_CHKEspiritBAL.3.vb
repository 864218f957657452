' Seeds the menu store with the whole "Espirit" navigation tree, but only when a run finds no root
' entry for that program code; otherwise it does nothing. A single CLS_MENU instance first queries
' for root rows and then makes a long, fixed sequence of calls. CreateMenuItem makes a submenu and
' returns its id, which later calls take as their parent. CreateMenuOption makes a leaf that
' launches either an executable with an argument string or a catalog book whose id comes from
' CLS_Book.GetId. Each option's icon is an embedded resource converted to JPEG bytes during the
' call, and twelve calls pass 0 as the parent, giving twelve root sections. Any failure is written
' to the console and rethrown as a new Exception that carries only the message text.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder
Imports System.Drawing.Imaging

Namespace ESPIRIT.Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Private Methods"
    ''' <summary>
    ''' Builds the complete Espirit navigation tree, but only when no root-level entry for program
    ''' code "Espirit" exists. Nothing is updated or merged otherwise, so changes made here reach
    ''' only databases that have no Espirit root entries yet.
    ''' </summary>
    Private Sub VerifyEspiritMenu()
        ' The existence query and every create call sit inside this Try. A failure from FindBy,
        ' from any create call, from a GetId lookup or from an image conversion ends the method at
        ' that call. Rows written by earlier calls in the same run are not removed here.
        Try
            ' This object serves only as the search filter for FindBy. The two assignments below
            ' are the only properties this method sets on it.
            Dim oMenuInfo As New MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo
            ' Every BOOK option shares this instance. Its GetId lookups run only inside the create
            ' block, once per build, at the moment each option is created.
            Dim oBook As New MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
            Dim oSubSet As New MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet
            ' A ParentId of 0 selects root entries only. Together with ProgramCode, this is the
            ' whole existence test; deeper levels are never checked.
            oMenuInfo.ProgramCode = "Espirit"
            oMenuInfo.ParentId = 0
            ' The same instance both reads the existing roots and creates every new row below.
            Dim oBAL As New BusinessLayer.CLS_MENU
            ' Worked example: if the store holds one row with ProgramCode "Espirit" and ParentId
            ' 0, FindBy returns a list whose Count is 1. The If below is then false, and the
            ' method returns without writing anything. With no such row, every create call below
            ' runs in source order.
            Dim lstMenu As List(Of MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo) = oBAL.FindBy(oMenuInfo)
            ' Both a Nothing result and an empty list count as "no menu yet", so the whole tree is
            ' built only then. Any root entry already present, even one left by a run that stopped
            ' partway, skips the entire block.
            If lstMenu Is Nothing OrElse lstMenu.Count = 0 Then
                '1o	Configuraciones
                Dim iMenuConfig As Integer = oBAL.CreateMenuItem(0, "Configuración", "Configuración", "Espirit")
                '2o	Empresas CU abc
                Dim iMenuEmpresa As Integer = oBAL.CreateMenuItem(iMenuConfig, "Empresa", "Empresa", "Espirit")
                ' Every call returns the id of the row it creates. Only the ids of submenus (from
                ' CreateMenuItem) are used again, as the parent of later calls. Each parent must
                ' therefore be created before its children. The options' return values are never
                ' read.
                Dim iMenuGrupoEmresarial As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Grupo Empresarial", "Grupo Empresarial", "EXE", "CAPTURAS.exe", "&USR &PASS 76", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Grupos, ImageFormat.Jpeg), "http://docs.example/ESPIRIT/Grupo_Empresarial/Grupo_Empresarial.html", "Espirit", "")
                ' Every option call below, whether EXE or BOOK, ends with the same two values: the
                ' program code "Espirit" and an empty final string. A new option should keep that
                ' tail so it matches the rest of the tree.
                Dim iMenuEmpresaOpcion As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Empresa", "Empresa", "EXE", "CAPTURAS.exe", "&USR &PASS 56", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Empresa, ImageFormat.Jpeg), "http://docs.example/ESPIRIT/Empresa/Empresa.html", "Espirit", "")
                ' This help string begins with a space. That space is passed on exactly as typed,
                ' and so is the leading space in most later help strings.
                Dim iMenuRegistroPatronal As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Registro Patronal", "Registro Patronal", "EXE", "CAPTURAS.exe", "&USR &PASS 57", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Registro_Patronal, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Registro_Patronal/Registro-Patronal.html", "Espirit", "")
                ' All six options created directly under Empresa in this run use the same
                ' executable, CAPTURAS.exe. From one to the next, only the two texts, the argument
                ' string, the icon resource and the help string change.
                Dim iMenuSucursales As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Sucursales", "Sucursales", "EXE", "CAPTURAS.exe", "&USR &PASS 58", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sucursal, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Sucursal/Sucursal.html", "Espirit", "")
                ' The icon is read from My.Resources and converted through
                ' CLS_Image.ConvertImageToByteArray with ImageFormat.Jpeg when this line runs. A
                ' conversion that throws here lands in the Catch and stops every remaining call in
                ' the build.
                Dim iMenuCentro As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Centros de Costo", "Centros de Costo", "EXE", "CAPTURAS.exe", "&USR &PASS 60", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Centro_Costo, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Centros_de_Costos/Centros_de_Costos.html", "Espirit", "")
                ' The first and second texts are separate arguments and need not match. Here they
                ' differ in spelling, and each is stored exactly as given.
                Dim iMenuDivisiones As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Divisiones", "Diviciones", "EXE", "CAPTURAS.exe", "&USR &PASS 78", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Divisiones, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Divisiones/Divisiones.html", "Espirit", "")
                ' This is the last option of the first Empresa run before the Departamentos
                ' submenu is created. The Empresa options continue later with the same parent id.
                Dim iMenuTipoInt As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Tipos de Integracion", "Tipos de Integracion", "EXE", "CAPTURAS.exe", "&USR &PASS 53", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Integracion, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Tipos_Integracion/Tipos_Integracion.html", "Espirit", "")

                ' "Departamentos" is a submenu under Empresa. Its two options receive this id as
                ' their parent, not iMenuEmpresa.
                Dim iMenuDepartamentos As Integer = oBAL.CreateMenuItem(iMenuEmpresa, "Departamentos", "Departamentos", "Espirit")
                ' Categorias and the Departamentos option below use the same icon resource and
                ' help string. The resource is converted twice, once for each call.
                Dim iMenuCategorias As Integer = oBAL.CreateMenuOption(iMenuDepartamentos, "Categorias", "Categorias", "EXE", "CAPTURAS.exe", "&USR &PASS 88", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Departamentos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Departamentos/Departamentos.html", "Espirit", "")
                ' This option has the same name as its parent submenu. The two rows stay distinct
                ' because the option takes iMenuDepartamentos as its parent instead of sharing an
                ' id with it.
                Dim iMenuDepartamento As Integer = oBAL.CreateMenuOption(iMenuDepartamentos, "Departamentos", "Departamentos", "EXE", "CAPTURAS.exe", "&USR &PASS 61", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Departamentos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Departamentos/Departamentos.html", "Espirit", "")

                ' "Puestos" submenu. Its three options share the Puestos icon and help page and
                ' differ only in the argument string.
                Dim iMenuPuestos As Integer = oBAL.CreateMenuItem(iMenuEmpresa, "Puestos", "Puestos", "Espirit")
                ' The parent is the id returned by the CreateMenuItem call just above. Moving any
                ' of these three option lines above that call would use the variable before its
                ' declaration, and VB rejects that at compile time.
                Dim iMenuPuestosUnicos As Integer = oBAL.CreateMenuOption(iMenuPuestos, "Puestos Unicos", "Puestos Unicos", "EXE", "CAPTURAS.exe", "&USR &PASS 89", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Puestos/Puestos.html", "Espirit", "")
                Dim iMenuCatalogoPuestos As Integer = oBAL.CreateMenuOption(iMenuPuestos, "Catalogo Puestos", "Catalogo Puestos", "EXE", "CAPTURAS.exe", "&USR &PASS 62", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Puestos/Puestos.html", "Espirit", "")
                ' The three Puestos options differ only in their two texts and their argument
                ' strings. To give one of them its own page or icon, change only that argument on
                ' its line.
                Dim iMenuGruposPuestos As Integer = oBAL.CreateMenuOption(iMenuPuestos, "Grupo Puestos", "Grupo Puestos", "EXE", "CAPTURAS.exe", "&USR &PASS 87", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Puestos/Puestos.html", "Espirit", "")

                ' The parent is iMenuEmpresa again, so the Departamentos and Puestos submenus end
                ' up as siblings of this option and of the other Empresa options, not as their
                ' containers.
                Dim iMenuFreqPago As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Frecuencias de Pago", "Frecuencias de Pago", "EXE", "CAPTURAS.exe", "&USR &PASS 52", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Frecuencia_Pago, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Frecuencias_de_Pago/Frecuencias_de_Pago.html", "Espirit", "")
                ' Like its siblings, this option takes CAPTURAS.exe and an argument string
                ' beginning with "&USR &PASS". Only the trailing part of the argument string
                ' changes from option to option in this group.
                Dim iMenuDatosExtras As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Conf. Datos Extras", "Conf. Datos Extras", "EXE", "CAPTURAS.exe", "&USR &PASS 13", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Extras, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Datos_Extras/Datos_Extras.html", "Espirit", "")
                ' This is the last Empresa option that carries a help page. Parametros, next, has
                ' none.
                Dim iMenuStaffing As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Staffing", "Staffing", "EXE", "CAPTURAS.exe", "&USR &PASS 34", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Staffing, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Staffing/Staffing.html", "Espirit", "")
                ' Options with no help page pass a single space as the help link, not an empty
                ' string. New entries follow the same pattern.
                Dim iMenuParams As Integer = oBAL.CreateMenuOption(iMenuEmpresa, "Parametros", "Parametros", "EXE", "CAPTURAS.exe", "&USR &PASS 59", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Parametros, ImageFormat.Jpeg), " ", "Espirit", "")

                '3o	Generales
                Dim iMenuGenerales As Integer = oBAL.CreateMenuItem(iMenuConfig, "Generales", "Generales", "Espirit")
                ' This is the first option under the Configuración "Generales" submenu.
                ' iMenuGenerales is the parent for this option, the next eight options and the
                ' Escolaridad submenu further down.
                Dim iMenuEntidadFed As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Entidad Federativa", "Entidad Federativa", "EXE", "CAPTURAS.exe", "&USR &PASS 72", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Entidad_Federativa, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Entidades_Federativas/Entidades_Federativas.html", "Espirit", "")
                ' BOOK options pass the catalog book id in place of the executable and argument
                ' string, so this call takes one argument fewer than the EXE form. The id is
                ' looked up by exact book name at creation time, and that value is what gets
                ' stored.
                Dim iMenuTipoInc As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK", oBook.GetId("Tipo de Incapacidad"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Incapacidad, ImageFormat.Jpeg), " ", "Espirit", "")
                ' As with the option above, the book is chosen by the GetId argument, "Tipo de
                ' Movimiento", not by the display texts. Renaming the display texts leaves the
                ' stored book id unchanged.
                Dim iMenuTipoMovto As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK", oBook.GetId("Tipo de Movimiento"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Movimientos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' After two BOOK options the EXE form resumes. Both forms can be mixed freely
                ' under one submenu because the option type is passed on each call.
                Dim iMenuTipoAusen As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE", "CAPTURAS.exe", "&USR &PASS 66", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Ausentismos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Tipos_Ausentismos/Tipos_Ausentismos.html", "Espirit", "")
                ' The parent id is the same as for the options around it. Only the position of
                ' this line among its siblings changes when options are reordered, not any id
                ' passed to the call.
                Dim iMenuTipoBajas As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Tipo de Bajas", "Tipo de Bajas", "EXE", "CAPTURAS.exe", "&USR &PASS 68", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Baja, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Tipos_Baja/Tipos_Baja.html", "Espirit", "")
                Dim iMenuCauCambPuesto As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE", "CAPTURAS.exe", "&USR &PASS 67", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cambio_Puesto, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Causa_Cambio_Puesto/Causa_Cambio_Puesto.html", "Espirit", "")
                Dim iMenuClaBajas As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Clasificacion Baja", "Clasificacion Baja", "EXE", "CAPTURAS.exe", "&USR &PASS 69", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Clasificacion_Baja, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Clasificacion_Bajas/Clasificacion_Bajas.html", "Espirit", "")
                Dim iMenuBancos As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Bancos", "Bancos", "EXE", "CAPTURAS.exe", "&USR &PASS 70", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Bancos, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Bancos/Bancos.html", "Espirit", "")
                ' Material de Resguardo is the last direct option of this Generales submenu. Its
                ' icon resource is used again later for a report option under Recursos Humanos.
                Dim iMatResguardo As Integer = oBAL.CreateMenuOption(iMenuGenerales, "Material de Resguardo", "Material de Resguardo", "EXE", "CAPTURAS.exe", "&USR &PASS 71", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Material_Resguardo, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Materiales/Materiales.html", "Espirit", "")

                ' Escolaridad is a submenu inside Generales, so its three options sit at the
                ' fourth level: Configuración, then Generales, then Escolaridad, then the option
                ' itself.
                Dim iMenuEscolaridad As Integer = oBAL.CreateMenuItem(iMenuGenerales, "Escolaridad", "Escolaridad", "Espirit")
                Dim iMenuInstitucion As Integer = oBAL.CreateMenuOption(iMenuEscolaridad, "Instituciones", "Instituciones", "EXE", "CAPTURAS.exe", "&USR &PASS 75", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Instituciones, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Instituciones_Educativas/Instituciones_Educativas.html", "Espirit", "")
                ' This option takes iMenuEscolaridad as its parent, not iMenuGenerales. That
                ' parent is what keeps it inside the Escolaridad group.
                Dim iMenuNivelAcademico As Integer = oBAL.CreateMenuOption(iMenuEscolaridad, "Nivel Academico", "Nivel Academico", "EXE", "CAPTURAS.exe", "&USR &PASS 73", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nivel_Academico, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Nivel_Academico/Nivel_Academico.html", "Espirit", "")
                Dim iMenuGradoAcademico As Integer = oBAL.CreateMenuOption(iMenuEscolaridad, "Grado Academico", "Grado Academico", "EXE", "CAPTURAS.exe", "&USR &PASS 74", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Grado_Academico, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Grados_Academicos/Grados_Academicos.html", "Espirit", "")

                '4o	Nomina
                Dim iMenuNomina As Integer = oBAL.CreateMenuItem(iMenuConfig, "Nomina", "Nomina", "Espirit")
                ' The book lookup name "Conf. de Cal. ISPT" shares no wording with the display
                ' text. Only the lookup string decides which book id is stored for this option.
                Dim iMenuConfTipoCalcu As Integer = oBAL.CreateMenuOption(iMenuNomina, "Conf. Tipo Cálculo", "Conf. Tipo Cálculo", "BOOK", oBook.GetId("Conf. de Cal. ISPT"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipo_Calculo, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The Tablas_Impuestos icon is used again by the next option and by several
                ' options in the Nómina section. Each use converts the resource again.
                Dim iMenuTablaArt113Y115 As Integer = oBAL.CreateMenuOption(iMenuNomina, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK", oBook.GetId("Tablas Art. 113 y 115"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The second display text differs from the first. Both are stored exactly as
                ' written, and neither one affects the GetId lookup.
                Dim iMenuTablaArt114 As Integer = oBAL.CreateMenuOption(iMenuNomina, "Tablas Art 114", "Tablas Art 1134", "BOOK", oBook.GetId("Tabla Art. 114"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This is the only EXE option attached directly to this Nomina submenu; the four
                ' options around it are BOOK options.
                Dim iMenuCatConpeptos As Integer = oBAL.CreateMenuOption(iMenuNomina, "Catálogo Conceptos", "Catálogo Conceptos", "EXE", "CAPTURAS.exe", "&USR &PASS 51", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Conceptos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The name passed to GetId is "Conceptos Excentos", which is spelled differently
                ' from the display text "Conceptos Exentos". The lookup uses only the GetId
                ' argument.
                Dim iMenuConceptosExcentos As Integer = oBAL.CreateMenuOption(iMenuNomina, "Conceptos Exentos", "Conceptos Exentos", "BOOK", oBook.GetId("Conceptos Excentos"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conceptos_Exentos, ImageFormat.Jpeg), " ", "Espirit", "")

                '5o Informativas MELRETIX
                Dim iMenuInformativas As Integer = oBAL.CreateMenuItem(iMenuNomina, "Informativas MELRETIX", "Informativas MELRETIX", "Espirit")
                ' These two MELRETIX options sit under "Informativas MELRETIX", which is nested inside the
                ' Configuración "Nomina" section, not at the root as its numbered heading might
                ' suggest.
                Dim iMenuSecciones As Integer = oBAL.CreateMenuOption(iMenuInformativas, "Secciones", "Secciones", "EXE", "MELRETIX.exe", "&USR &PASS 92", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Secciones_MELRETIX, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Secciones_Declaracion_MELRETIX/Secciones_Declaracion_MELRETIX.html", "Espirit", "")
                ' Both Informativas options launch MELRETIX.exe instead of CAPTURAS.exe. The
                ' executable is chosen per option, not per submenu, and MELRETIX.exe appears again
                ' under Procesos Anuales.
                Dim iMenuConfDec As Integer = oBAL.CreateMenuOption(iMenuInformativas, "Conf. Declaracion", "Conf. Declaracion", "EXE", "MELRETIX.exe", "&USR &PASS 93", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conf_Declaracion, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Configura_Declaracion_MELRETIX/Configura_Declaracion_MELRETIX.html", "Espirit", "")

                '6o	Reportes
                Dim iMenuRptos As Integer = oBAL.CreateMenuItem(iMenuConfig, "Reportes", "Reportes", "Espirit")
                ' This is the only option under Configuración "Reportes", and it launches
                ' REPRH.exe. Its argument string ends in letters and digits, like many report
                ' options later on.
                Dim iMenuCatGenerales As Integer = oBAL.CreateMenuOption(iMenuRptos, "Catálogos Generales", "Catálogos Generales", "EXE", "REPRH.exe", "&USR &PASS 9F", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Generales, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Catalogos_Reportes_Generales/Catalogos_Reportes_Generales.html", "Espirit", "")

                '7o	Seguro Social
                Dim iMenuSegSoc As Integer = oBAL.CreateMenuItem(iMenuConfig, "Seguro Social", "Seguro Social", "Espirit")
                ' The lookup name is lowercase, unlike the display texts. GetId receives it
                ' exactly as written, and whether case matters is decided inside GetId.
                Dim iMenuSalMin As Integer = oBAL.CreateMenuOption(iMenuSegSoc, "Salarios Minimos", "Salarios Minimos", "BOOK", oBook.GetId("historial de minimos"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Salarios_Minimos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' "Factores Cuotas IMSS" is a submenu nested one level below the Configuración
                ' "Seguro Social" section. The two BOOK options that follow attach to it.
                Dim iMenuFactorcuotas As Integer = oBAL.CreateMenuItem(iMenuSegSoc, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "Espirit")
                ' The lookup string "cuotas imss" is lowercase, like the Salarios Minimos lookup.
                ' It is passed to GetId unchanged.
                Dim iMenuPorcentajePagos As Integer = oBAL.CreateMenuOption(iMenuFactorcuotas, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK", oBook.GetId("cuotas imss"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Porcentaje_Pagos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The book is looked up under the name "INPC y Recargos". GetId receives that string
                ' exactly as written here.
                Dim iMenuINPCyRecargos As Integer = oBAL.CreateMenuOption(iMenuFactorcuotas, "INPC y Recargos", "INPC y Recargos", "BOOK", oBook.GetId("INPC y Recargos"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.INPC_Recargos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' UMA is the third child of the Configuración "Seguro Social" submenu, beside
                ' Salarios Minimos and Factores Cuotas IMSS. It holds a single EXE option.
                Dim iMenuUMA As Integer = oBAL.CreateMenuItem(iMenuSegSoc, "UMA", "UMA", "Espirit")
                ' This option passes a single space as its help string, as the BOOK options above
                ' do. It has an argument string, unlike those BOOK options.
                Dim iMenuRegistroUMA As Integer = oBAL.CreateMenuOption(iMenuUMA, "Registro del UMA", "Registro del UMA", "EXE", "CAPTURAS.exe", "&USR &PASS 84", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.UMA, ImageFormat.Jpeg), " ", "Espirit", "")
                '8o Perfiles
                Dim iMenuPerfil As Integer = oBAL.CreateMenuItem(iMenuConfig, "Perfiles", "Perfiles", "Espirit")
                ' The two Perfiles options are the last ones in the tree that pass a real help
                ' page. Every option from Control Presencia to the end passes a single space.
                Dim iMenuPerfilConfigura As Integer = oBAL.CreateMenuOption(iMenuPerfil, "Configurar", "Configurar", "EXE", "CAPTURAS.exe", "&USR &PASS 63", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Configura, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Perfil_Configuracion/Perfil_Configuracion.html", "Espirit", "")
                ' This is the last call under Configuración. The next call passes 0 and so opens a
                ' new root section.
                Dim iMenuPerfilAsigna As Integer = oBAL.CreateMenuOption(iMenuPerfil, "Asignar", "Asignar", "EXE", "CAPTURAS.exe", "&USR &PASS 64", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Asigna, ImageFormat.Jpeg), " http://docs.example/ESPIRIT/Perfil_Asignar/Perfil_Asignar.html", "Espirit", "")
                '9o Control de Presencia
                Dim iMenuCtrlPresen As Integer = oBAL.CreateMenuItem(0, "Control Presencia", "Control Presencia", "Espirit")
                ' "Registro Incidencias" is the first submenu under the Control Presencia root.
                ' Its reports submenu is created at 104 and nested one level deeper.
                Dim iMenuRegIncidencias As Integer = oBAL.CreateMenuItem(iMenuCtrlPresen, "Registro Incidencias", "Registro Incidencias ", "Espirit")
                ' Five capture options attach to Registro Incidencias before its Reportes submenu
                ' is created. Each one uses CAPTURAS.exe under one spelling or another.
                Dim iMenuCapAus As Integer = oBAL.CreateMenuOption(iMenuRegIncidencias, "Captura Ausentismos", "Captura Ausentismos", "EXE", "CAPTURAS.exe", "&USR &PASS 40", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Ausentismos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Executable names appear in several casings across the tree, such as
                ' CAPTURAS.exe, CAPTURAs.exe and CAPTURAS.EXE. Each is stored as typed. The two
                ' texts here also differ by one letter.
                Dim iMenuCapInc As Integer = oBAL.CreateMenuOption(iMenuRegIncidencias, "Captura Incapacidade", "Captura Incapacidades", "EXE", "CAPTURAs.exe", "&USR &PASS 29", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Incapacidades, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCapVac As Integer = oBAL.CreateMenuOption(iMenuRegIncidencias, "Captura Vacaciones", "Captura Vacaciones", "EXE", "CAPTURAS.exe", "&USR &PASS 31", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Vacaciones, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The Captura_HrsExtra icon used here is used again by the "Tiempo Extra" report
                ' below. The resource is converted once per call.
                Dim iMenuCapHrsExtra As Integer = oBAL.CreateMenuOption(iMenuRegIncidencias, "Captura Hrs. Extra", "Captura Hrs. Extra", "EXE", "CAPTURAS.exe", "&USR &PASS 38", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_HrsExtra, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAusFecha As Integer = oBAL.CreateMenuOption(iMenuRegIncidencias, "Ausentismos por Fecha", "Ausentismos por Fecha", "EXE", "CAPTURAS.exe", "&USR &PASS 32", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Ausentismos_Fecha, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This is the second "Reportes" submenu in the tree. It hangs under Registro
                ' Incidencias, so its three options sit at the fourth level: Control Presencia,
                ' Registro Incidencias, Reportes, then the option.
                Dim iMenuRptosPresencia As Integer = oBAL.CreateMenuItem(iMenuRegIncidencias, "Reportes", "Reportes", "Espirit")
                ' The three report options reuse icons from the capture options above
                ' (Incapacidades, Hrs. Extra, Ausentismos) instead of having resources of their
                ' own.
                Dim iMenuRptoDetaIncap As Integer = oBAL.CreateMenuOption(iMenuRptosPresencia, "Incapacidad", "Incapacidad", "EXE", "REPRH.exe", "&USR &PASS 8I", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Incapacidades, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option launches REPNOM.exe while its two siblings launch REPRH.exe and
                ' RepRh.exe. The executable is set option by option.
                Dim iMenuRptoTEx As Integer = oBAL.CreateMenuOption(iMenuRptosPresencia, "Tiempo Extra", "Tiempo Extra", "EXE", "REPNOM.exe", "&USR &PASS 9Q", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_HrsExtra, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuRepAus As Integer = oBAL.CreateMenuOption(iMenuRptosPresencia, "Relacion Ausentismos", "Relacion Ausentismos", "EXE", "RepRh.exe", "&USR &PASS 00", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Ausentismos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Reloj Checador is the second submenu directly under Control Presencia. Its
                ' options are split between RELOJ.exe and RELOJNX.exe or RelojNX.exe.
                Dim iMenuRelojChec As Integer = oBAL.CreateMenuItem(iMenuCtrlPresen, "Reloj Checador", "Reloj Checador", "Espirit")
                Dim iMenuCtrlAcceso As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Control Acceso", "Control Acceso", "EXE", "RELOJ.exe", "&USR &PASS 24", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Control_Acceso, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This argument string ends in a dotted value rather than a plain code. Like every
                ' argument string here, it is stored as typed, and this method never parses it.
                Dim iMenuConfReloj As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Configuracion Reloj", "Configuracion Reloj", "EXE", "RELOJNX.exe", "&USR &PASS 11.11", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Configura_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Argument strings are not unique across the tree: the same string appears
                ' elsewhere with other executables. A launch is therefore fixed by the executable
                ' and the argument string together, not by either one alone.
                Dim iMenuMsgPer As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Mensajes Personales", "Mensajes Personales", "EXE", "RELOJ.exe", "&USR &PASS 13", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Mensajes_Personales, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuUsuarios As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Usuarios", "Usuarios", "EXE", "RELOJ.exe", "&USR &PASS 30", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Usuarios, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The argument strings of this option and of Captura Vacaciones are the same, but
                ' the two launch different executables. As a result, the rows they produce differ.
                Dim iMenuAdminReloj As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Admin. Reloj", "Admin. Reloj", "EXE", "RELOJ.exe", "&USR &PASS 31", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Admin_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The trailing part of the argument string mixes a letter and digits. This method
                ' accepts any text in that position.
                Dim iMenuAccesoReloj As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Acceso Reloj", "Acceso Reloj", "EXE", "RELOJ.exe", "&USR &PASS M10", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acceso_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The Sincronizar_Lectores icon is used again later for "Sincronizar UUID" under
                ' Fiscales. Each call converts it again.
                Dim iSincronizaLectores As Integer = oBAL.CreateMenuOption(iMenuRelojChec, "Sincroniza Lectores", "Sincroniza Lectores", "EXE", "RelojNX.exe", "&USR &PASS 42", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sincronizar_Lectores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' A second "Generales" submenu, separate from the one under Configuración. Its id
                ' is held in its own variable so the two are never confused.
                Dim iMenuGenerales9o As Integer = oBAL.CreateMenuItem(iMenuCtrlPresen, "Generales", "Generales", "Espirit")
                ' All six options in this second Generales submenu launch RELOJ.exe. Only their
                ' texts, argument strings and icons differ.
                Dim iMenuHistTurnos As Integer = oBAL.CreateMenuOption(iMenuGenerales9o, "Historial de Turnos", "Historial de Turnos", "EXE", "RELOJ.exe", "&USR &PASS 27", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Turnos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCapFest As Integer = oBAL.CreateMenuOption(iMenuGenerales9o, "Captura de Festivos", "Captura de Festivos", "EXE", "RELOJ.exe", "&USR &PASS 36", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Festivos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuTurnosHorarios As Integer = oBAL.CreateMenuOption(iMenuGenerales9o, "Turnos y Horarios", "Turnos y Horarios", "EXE", "RELOJ.exe", "&USR &PASS 22", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Turnos_Horarios, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Two options named "Checadas Diarias" exist. This one launches RELOJ.exe under
                ' Generales, while the other sits under the Reportes submenu further down and
                ' launches REPRH.exe.
                Dim iMenuChecDiarias As Integer = oBAL.CreateMenuOption(iMenuGenerales9o, "Checadas Diarias", "Checadas Diarias", "EXE", "RELOJ.exe", "&USR &PASS 25", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Checadas_Diarias, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuEsquemasRot As Integer = oBAL.CreateMenuOption(iMenuGenerales9o, "Esquemas de Rotacion", "Esquemas de Rotacion", "EXE", "RELOJ.exe", "&USR &PASS 28", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Esquema_Rotacion, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Asignar Supervisores is the last child of this Generales submenu. The next call
                ' goes back to iMenuCtrlPresen as the parent.
                Dim iMenuAsigSup As Integer = oBAL.CreateMenuOption(iMenuGenerales9o, "Asignar Supervisores", "Asignar Supervisores", "EXE", "RELOJ.exe", "&USR &PASS 41", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Asignar_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Control Presencia reports attach here. They are distinct from the incidence
                ' reports created under Registro Incidencias.
                Dim iMenuRptos10 As Integer = oBAL.CreateMenuItem(iMenuCtrlPresen, "Reportes", "Reportes ", "Espirit")
                ' This option has the same name and icon as the Generales option above. It differs
                ' in parent, executable and argument string, so the two rows are separate.
                Dim iMenuChecHist As Integer = oBAL.CreateMenuOption(iMenuRptos10, "Checadas Diarias", "Checadas Diarias", "EXE", "REPRH.exe", "&USR &PASS 9A", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Checadas_Diarias, ImageFormat.Jpeg), " ", "Espirit", "")
                ' "Control Acceso" also appears twice: here as a REPRH.exe report, and under Reloj
                ' Checador as a RELOJ.exe option. Both use the Control_Acceso icon resource.
                Dim iMenuChecUnica As Integer = oBAL.CreateMenuOption(iMenuRptos10, "Control Acceso", "Control Acceso", "EXE", "REPRH.exe", "&USR &PASS 9X", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Control_Acceso, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuListaAsist As Integer = oBAL.CreateMenuOption(iMenuRptos10, "Lista de Asistencia", "Lista de Asistencia", "EXE", "REPRH.exe", "&USR &PASS 9A11", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Lista_Asistencia, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The second text carries a trailing space, as the Registro Incidencias and
                ' Reportes texts above do. The space is stored with the text.
                Dim iMenuProcesoSer As Integer = oBAL.CreateMenuItem(iMenuCtrlPresen, "Supervisores", "Supervisores ", "Espirit")
                ' Three of the four Supervisores options launch REPSUPERVISOR.exe, each with its
                ' own PRO code in the argument string. REPSUPERVISOR.exe is used once more under
                ' Utilerías.
                Dim iMenuCambioSP As Integer = oBAL.CreateMenuOption(iMenuProcesoSer, "Cambio Supervisores", "Cambio Supervisores", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO02", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cambio_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuBloqSup As Integer = oBAL.CreateMenuOption(iMenuProcesoSer, "Bloqueo Supervisor", "Bloqueo Supervisores", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO03", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Bloqueo_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuRepSup As Integer = oBAL.CreateMenuOption(iMenuProcesoSer, "Reporte Supervisores", "Reporte Supervisores", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO04", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Reporte_Supervisores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This last Supervisores option launches RELOJ.exe and uses the Lista_Asistencia
                ' icon. In that it differs from the three REPSUPERVISOR.exe options before it.
                Dim iMenuAsigIncidencias As Integer = oBAL.CreateMenuOption(iMenuProcesoSer, "Asignar Incidencias", "Asignar Incidencias", "EXE", "RELOJ.exe", "&USR &PASS 45", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Lista_Asistencia, ImageFormat.Jpeg), " ", "Espirit", "")

                '10o Admon de Personal
                Dim iMenuAdminPerso As Integer = oBAL.CreateMenuItem(0, "Admon. de Personal", "Admon. de Personal", "Espirit")
                ' The argument string here ends after "&USR &PASS" with no trailing code, unlike
                ' its sibling options.
                Dim iMenuABCTbjdores As Integer = oBAL.CreateMenuOption(iMenuAdminPerso, "ABC de Trabajadores", "ABC de Trabajadores", "EXE", "CAPTURAS.exe", "&USR &PASS", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.ABC_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The trailing part of this argument string is a word rather than a number, which
                ' shows that this method treats that part as free text.
                Dim iMenuFotosTbjdor As Integer = oBAL.CreateMenuOption(iMenuAdminPerso, "Fotos de Trabajadores", "Fotos de Trabajadores", "EXE", "CAPTURAS.exe", "&USR &PASS FOTOS", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Foto, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Two submenu levels are created before the option: "Trans. de Archivos", then
                ' "IMSS" inside it.
                Dim iMenuTransArch As Integer = oBAL.CreateMenuItem(iMenuAdminPerso, "Trans. de Archivos", "Trans. de Archivos", "Espirit")
                ' The IMSS submenu is created inside Trans. de Archivos. Its id is the only parent
                ' used by the Interfase IDSE option below.
                Dim iMenuIMSS11 As Integer = oBAL.CreateMenuItem(iMenuTransArch, "IMSS", "IMSS", "Espirit")
                ' This option sits at the fourth level: Admon. de Personal, then Trans. de
                ' Archivos, then IMSS, then the option. It launches LAYOUTS.exe.
                Dim iMenuInterfaseIDSE As Integer = oBAL.CreateMenuOption(iMenuIMSS11, "Interfase IDSE", "Interfase IDSE", "EXE", "LAYOUTS.exe", "&USR &PASS 811", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Interface_IDSE, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Tablas Generales holds a single option, and that option is the only BOOK option
                ' outside the Configuración root.
                Dim iMenuTablasGen As Integer = oBAL.CreateMenuItem(iMenuAdminPerso, "Tablas Generales", "Tablas Generales", "Espirit")
                ' As with the other BOOK options, the book id is looked up by the exact string
                ' "Req de Contratacion" at creation time, and that id is stored.
                Dim iMenuReqContratacion As Integer = oBAL.CreateMenuOption(iMenuTablasGen, "Req. Contratación", "Req. Contratación", "BOOK", oBook.GetId("Req de Contratacion"), PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Req_Contratacion, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuReportes As Integer = oBAL.CreateMenuItem(iMenuAdminPerso, "Reportes", "Reportes", "Espirit")
                ' All five Admon. de Personal reports attach to iMenuReportes. They mix RepRh.exe
                ' and REPRH.exe, and each spelling is stored as typed.
                Dim iMenuDatosCredInfo As Integer = oBAL.CreateMenuOption(iMenuReportes, "Datos C. Infonavit", "Datos C. Infonavit", "EXE", "RepRh.exe", "&USR &PASS 10", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Infonavit, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuMovtosGrles As Integer = oBAL.CreateMenuOption(iMenuReportes, "Movimientos Grales.", "Movimientos Grales.", "EXE", "RepRh.exe", "&USR &PASS 20", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Grales, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This "Historial Laboral" launches REPRH.exe. Another option with the same name
                ' under Recursos Humanos "Estadisticas" launches CAPACITACION.exe with a different
                ' icon resource.
                Dim iMenuHistLaboral As Integer = oBAL.CreateMenuOption(iMenuReportes, "Historial Laboral", "Historial Laboral", "EXE", "REPRH.exe", "&USR &PASS 8F", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Laboral, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuVencimientos As Integer = oBAL.CreateMenuOption(iMenuReportes, "Vencimientos", "Vencimientos", "EXE", "RepRh.exe", "&USR &PASS 30", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Vencimientos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This is the last option of the Admon. de Personal root. The following call
                ' passes 0 and opens the Capacitación root.
                Dim iMenuEmplSTsal As Integer = oBAL.CreateMenuOption(iMenuReportes, "Empl. s/ T. Salud", "Empl. s/ T. Salud", "EXE", "REPRH.exe", "&USR &PASS 9I", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Empleados_st_Salud, ImageFormat.Jpeg), " ", "Espirit", "")
                '11o Capacitacion
                Dim iMenuModCapacitacion As Integer = oBAL.CreateMenuItem(0, "Capacitación", "Capacitación", "Espirit")
                ' Mod. Capacitacion is an option attached directly to the Capacitación root,
                ' created before the root's two submenus.
                Dim iMenuModCapac As Integer = oBAL.CreateMenuOption(iMenuModCapacitacion, "Mod. Capacitacion", "Mod. Capacitacion", "EXE", "CAPACITACION.exe", "&USR &PASS MENU", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Mod_Capacitacion, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuRptoModCap As Integer = oBAL.CreateMenuItem(iMenuModCapacitacion, "Reportes", "Reportes", "Espirit")
                ' Both report options here launch REPRH.exe under the Capacitación "Reportes"
                ' submenu. They are separate from the other "Reportes" submenus because their
                ' parent id differs.
                Dim iMenuRptoEscolaridad As Integer = oBAL.CreateMenuOption(iMenuRptoModCap, "Reporte Escolaridad", "Reporte Escolaridad", "EXE", "REPRH.exe", "&USR &PASS 61", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Reporte_Escolaridad, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAsistInduccion As Integer = oBAL.CreateMenuOption(iMenuRptoModCap, "Asistencia Inducción", "Asistencia Inducción", "EXE", "REPRH.exe", "&USR &PASS 91", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Asistencia_Induccion, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuInterface As Integer = oBAL.CreateMenuItem(iMenuModCapacitacion, "Interface", "Interface", "Espirit")
                ' The Interface submenu holds a single option, which launches RepRh.exe.
                Dim iMenuInterfaceCursos As Integer = oBAL.CreateMenuOption(iMenuInterface, "Cursos", "Cursos", "EXE", "RepRh.exe", "&USR &PASS 8G", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Interface_Cursos, ImageFormat.Jpeg), " ", "Espirit", "")

                '12
                Dim iMenuRecHumanos As Integer = oBAL.CreateMenuItem(0, "Recursos Humanos", "Recursos Humanos", "Espirit")
                ' The Recursos Humanos root has four submenus (Estadisticas, Aumento de Sueldos,
                ' Reportes and Contratos) and no direct options.
                Dim iMenuEstadistica As Integer = oBAL.CreateMenuItem(iMenuRecHumanos, "Estadisticas", "Estadisticas", "Espirit")
                ' The executable here is written REPNOM.EXE, with an uppercase extension, and is
                ' stored that way.
                Dim iMenuProductivo_Staffin As Integer = oBAL.CreateMenuOption(iMenuEstadistica, "Productivo-Staffin", "Productivo-Staffin", "EXE", "REPNOM.EXE", "&USR &PASS 93", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Productivo_Staffin, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuSaldosVac As Integer = oBAL.CreateMenuOption(iMenuEstadistica, "Saldos Vacaciones", "Saldos Vacaciones", "EXE", "REPRH.EXE", "&USR &PASS 80", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Saldos_Vacaciones, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option uses the Historial_Laboral1 resource, which is separate from the
                ' Historial_Laboral icon used under Admon. de Personal.
                Dim iMenuHistorialLab As Integer = oBAL.CreateMenuOption(iMenuEstadistica, "Historial Laboral", "Historial Laboral", "EXE", "CAPACITACION.exe", "&USR &PASS 29", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Laboral1, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuTableroControl As Integer = oBAL.CreateMenuOption(iMenuEstadistica, "Tablero de Control", "Tablero de Control", "EXE", "RepRh.exe", "&USR &PASS 25", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablero_Control, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuAumentoSueldos As Integer = oBAL.CreateMenuItem(iMenuRecHumanos, "Aumento de Sueldos", "Aumento de Sueldos", "Espirit")
                ' Both Aumento de Sueldos options launch VARIABILIDAD.exe. VARIABILIDAD.exe is
                ' used again throughout the root-level Seguro Social section.
                Dim iMenuAumentoMasivo As Integer = oBAL.CreateMenuOption(iMenuAumentoSueldos, "Aumento Masivo", "Aumento Masivo", "EXE", "VARIABILIDAD.exe", "&USR &PASS 50", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Aumento_Masivo, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuBorradoAumento As Integer = oBAL.CreateMenuOption(iMenuAumentoSueldos, "Borrado de Aumento", "Borrado de Aumento", "EXE", "VARIABILIDAD.exe", "&USR &PASS 52", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Borrado_Aumento, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuReportesRH As Integer = oBAL.CreateMenuItem(iMenuRecHumanos, "Reportes", "Reportes", "Espirit")
                ' All five options under iMenuReportesRH are report launchers. They mix RepRh.exe
                ' and REPRH.EXE.
                Dim iMenuRelEmpl As Integer = oBAL.CreateMenuOption(iMenuReportesRH, "Relación Empleados", "Relación Empleados", "EXE", "RepRh.exe", "&USR &PASS 40", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Relacion_Empleados, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Aniversarios uses the Captura_Vacaciones icon, which is also used by a Control
                ' Presencia capture option.
                Dim iMenuAniversario As Integer = oBAL.CreateMenuOption(iMenuReportesRH, "Aniversarios", "Aniversarios", "EXE", "RepRh.exe", "&USR &PASS 50", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Vacaciones, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuListadoGeneral As Integer = oBAL.CreateMenuOption(iMenuReportesRH, "Datos Generales", "Datos Generales", "EXE", "REPRH.EXE", "&USR &PASS NR16", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Generales, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The Material_Resguardo icon is used here a second time; the first use is the
                ' Configuración option of the same subject.
                Dim iMenuMaterialResg As Integer = oBAL.CreateMenuOption(iMenuReportesRH, "Material Resguardo", "Material Resguardo", "EXE", "REPRH.EXE", "&USR &PASS 17A", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Material_Resguardo, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuHistorialPromo As Integer = oBAL.CreateMenuOption(iMenuReportesRH, "Hist. de Promociones", "Hist. de Promociones", "EXE", "RepRh.exe", "&USR &PASS 60", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Promociones, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuContratos As Integer = oBAL.CreateMenuItem(iMenuRecHumanos, "Contratos", "Contratos", "Espirit")
                ' The five Contratos options all launch CAPTURAS.exe, spelled either CAPTURAS.EXE
                ' or CAPTURAS.exe.
                Dim iMenuTipoDocumentos As Integer = oBAL.CreateMenuOption(iMenuContratos, "Tipos de Documentos", "Tipos de Documentos", "EXE", "CAPTURAS.EXE", "&USR &PASS 54", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Documentos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDocumentosVarios As Integer = oBAL.CreateMenuOption(iMenuContratos, "Documentos Varios", "Documentos Varios", "EXE", "CAPTURAS.exe", "&USR &PASS 55", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Documentos_Varios, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option has the same name as its parent submenu, "Contratos". The two rows
                ' stay distinct because they have different ids.
                Dim iMenuContratosConsulta As Integer = oBAL.CreateMenuOption(iMenuContratos, "Contratos", "Contratos", "EXE", "CAPTURAS.EXE", "&USR &PASS 33A", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Contratos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuContratosMasivos As Integer = oBAL.CreateMenuOption(iMenuContratos, "Contratos Masivos", "Contratos Masivos", "EXE", "CAPTURAS.EXE", "&USR &PASS 431", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Contratos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuContratoConsulta As Integer = oBAL.CreateMenuOption(iMenuContratos, "Contratos Consulta", "Contratos Consulta", "EXE", "CAPTURAS.EXE", "&USR &PASS 43", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Contrato_Consulta, ImageFormat.Jpeg), " ", "Espirit", "")

                '13o Nomina 
                Dim iMenuNominaPrincipal As Integer = oBAL.CreateMenuItem(0, "Nómina", "Nómina", "Espirit")
                ' The Nómina root nests three levels deep: Nómina, then "Cálculo de Nómina", then
                ' "Capturas". Each level's id is needed before the next is created.
                Dim iMenuCalculoNomina As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Cálculo de Nómina", "Cálculo de Nómina", "Espirit")
                ' Capturas is the third level of the Nómina root, so its three options sit at the
                ' fourth level.
                Dim iMenuCapturas As Integer = oBAL.CreateMenuItem(iMenuCalculoNomina, "Capturas", "Capturas", "Espirit")
                ' The second text differs from the first by a missing letter. Both are stored
                ' exactly as written.
                Dim iMenuCapConcepto As Integer = oBAL.CreateMenuOption(iMenuCapturas, "Capturas x Concepto", "Capturas x Cocepto", "EXE", "CAPTURAS.exe", "&USR &PASS 25", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Conceptos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCapEmpleado As Integer = oBAL.CreateMenuOption(iMenuCapturas, "Capturas x Empleado", "Capturas x Empleado", "EXE", "CAPTURAS.exe", "&USR &PASS 26", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Captura_Empleado, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCapSaldos As Integer = oBAL.CreateMenuOption(iMenuCapturas, "Capturas Saldos", "Capturas Saldos", "EXE", "CAPTURAS.exe", "&USR &PASS 39", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Capturas_Saldos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The submenu texts are passed as written, "Impotar Datos". Renaming them here
                ' changes only newly built trees.
                Dim iMenuImptarDatos As Integer = oBAL.CreateMenuItem(iMenuCalculoNomina, "Impotar Datos", "Impotar Datos", "Espirit")
                ' The five Impotar Datos options launch four different executables. That shows the
                ' executable is independent of the submenu an option sits in.
                Dim iMenuCargaPercDeduc As Integer = oBAL.CreateMenuOption(iMenuImptarDatos, "Carga Percep/Deduc", "Carga Percep/Deduc", "EXE", "MigracionPerDeduc.exe", "&USR &PASS 01", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Carga_PercDeduc, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCargaTExtra As Integer = oBAL.CreateMenuOption(iMenuImptarDatos, "Carga Tiempo Extra", "Carga Tiempo Extra", "EXE", "ExportaHorasExtras.exe", "&USR &PASS 01", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Carga_Tiempo_Extra, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuInterRel As Integer = oBAL.CreateMenuOption(iMenuImptarDatos, "Interface Reloj", "Interface Reloj", "EXE", "RELOJ.exe", "&USR &PASS 33", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Interface_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Sueldos Netos and the next option launch CALCULO.exe. The same executable
                ' appears again for the calculation options after this group.
                Dim iMenuSueldosNetos As Integer = oBAL.CreateMenuOption(iMenuImptarDatos, "Sueldos Netos", "Sueldos Netos", "EXE", "CALCULO.exe", "&USR &PASS 59", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sueldos_Netos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuConcepSuper As Integer = oBAL.CreateMenuOption(iMenuImptarDatos, "Conceptos Supervisor", "Conceptos Supervisor", "EXE", "CALCULO.exe", "&USR &PASS 28", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conceptos_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")
                ' These options attach directly to "Cálculo de Nómina", after its two submenus, so
                ' they are siblings of "Capturas" and "Impotar Datos".
                Dim iMenuCalculoGral As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Cálculo General", "Cálculo General", "EXE", "CALCULO.exe", "&USR &PASS 51", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_General, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option and Cálculo General differ only in their texts, argument strings and
                ' icons. Both attach directly to iMenuCalculoNomina.
                Dim iMenuCalculoIndiv As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Cálculo Individual", "Cálculo Individual", "EXE", "CALCULO.exe", "&USR &PASS 52", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Individual, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The second text, "Pre_Nómina", differs from the first. The Prenomina icon is
                ' used again under Finiquitos.
                Dim iMenuPreNomina As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Pre-Nómina", "Pre_Nómina", "EXE", "REPNOM.EXE", "&USR &PASS 84", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Prenomina, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuConsultaNom As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Consulta de Nómina", "Consulta de Nómina", "EXE", "CAPTURAS.exe", "&USR &PASS 42", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Cierre de Nómina launches CALCULO.exe, and Cancela Nómina, next, launches
                ' CAPTURAS.exe. Siblings do not have to share an executable.
                Dim iMenuCierreNomina As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Cierre de Nómina", "Cierre de Nómina", "EXE", "CALCULO.exe", "&USR &PASS 03", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cierre_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCanNomina As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Cancela Nómina", "Cancela Nómina", "EXE", "CAPTURAS.exe", "&USR &PASS 08", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cancela_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuConNoCalc As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Conceptos No Calc.", "Conceptos No Calc.", "EXE", "RepNom.exe", "&USR &PASS 88", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conceptos_NoCalculados, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Conciliacion F.A. uses the Tablero_Control icon, which is also used by Tablero
                ' de Control under Recursos Humanos.
                Dim iMenuConcilia As Integer = oBAL.CreateMenuOption(iMenuCalculoNomina, "Conciliacion F.A.", "Conciliacion F.A.", "EXE", "RepNom.exe", "&USR &PASS 94", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablero_Control, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This Reportes submenu sits inside Cálculo de Nómina, so its ten options are at
                ' the fourth level: Nómina, then Cálculo de Nómina, then Reportes, then the
                ' option.
                Dim iMenuReportesNomina As Integer = oBAL.CreateMenuItem(iMenuCalculoNomina, "Reportes", "Reportes", "Espirit")
                ' Cifras Control uses the Centro_Costo icon, which is shared with the Centros de
                ' Costo option under Configuración.
                Dim iMenuCifrasControl As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Cifras Control", "Cifras Control", "EXE", "REPNOM.EXE", "&USR &PASS 01", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Centro_Costo, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDetalleNom As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Detalle de Nómina", "Detalle de Nómina", "EXE", "RepNom.exe", "&USR &PASS 873", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuRecibos As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Recibos", "Recibos", "EXE", "RepNom.exe", "&USR &PASS 86B", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Recibos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This report option launches CAPTURAS.exe and uses the Puestos icon, while most
                ' of its siblings launch RepNom.exe or REPNOM.EXE.
                Dim iMenuMsgRecibos As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Mensajes en Recibos", "Mensajes en Recibos", "EXE", "CAPTURAS.exe", "&USR &PASS 49", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAmarreNom As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Amarre de Nómina", "Amarre de Nómina", "EXE", "RepNom.exe", "&USR &PASS 16", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Amarre_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenunetosaPagar As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Netos a Pagar", "Netos a Pagar", "EXE", "RepNom.exe", "&USR &PASS 05", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Movimientos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenunominaconc As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Nómina por Concepto", "Nómina por Concepto", "EXE", "RepNom.exe", "&USR &PASS 09", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuEmplNocalc As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Empl. NO Calculados", "Empl. NO Calculados", "EXE", "REPNOM.EXE", "&USR &PASS 10", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Empleado_NoCalculado, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Saldos is the last child of this Reportes submenu. The next call goes back to
                ' the Nómina root as its parent.
                Dim iMenuSaldo As Integer = oBAL.CreateMenuOption(iMenuReportesNomina, "Saldos", "Saldos", "EXE", "REPNOM.EXE", "&USR &PASS 95", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Saldos, ImageFormat.Jpeg), " ", "Espirit", "")
                'Transferencia
                Dim iMenuTransBancos As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Transferencia Bancos", "Transferencia Bancos", "Espirit")
                ' Transferencia Bancos holds a single option, which launches LAYOUTS.exe.
                Dim iMenuTransBancosInte As Integer = oBAL.CreateMenuOption(iMenuTransBancos, "Bancos Integral", "Bancos Integral", "EXE", "LAYOUTS.exe", "&USR &PASS 9I", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Bancos_Integral, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuAcumuladosNom As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Acumulados Nómina", "Acumulados Nómina", "Espirit")
                ' Consulta Acumulados attaches directly to Acumulados Nómina. The four reports
                ' below hang from that submenu's own Reportes child.
                Dim iMenuConAcumulados As Integer = oBAL.CreateMenuOption(iMenuAcumuladosNom, "Consulta Acumulados", "Consulta Acumulados", "EXE", "CAPTURAS.exe", "&USR &PASS 30", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Carga_Tiempo_Extra, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAcumuladosRptos As Integer = oBAL.CreateMenuItem(iMenuAcumuladosNom, "Reportes", "Reportes", "Espirit")
                ' The four accumulated reports mix REPNOM.EXE and RepNom.exe. Each is stored
                ' exactly as typed.
                Dim iMenuAcumXConcepto As Integer = oBAL.CreateMenuOption(iMenuAcumuladosRptos, "Acum. por Concepto", "Acum. por Concepto", "EXE", "REPNOM.EXE", "&USR &PASS 89", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Concepto, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAcumFiscal As Integer = oBAL.CreateMenuOption(iMenuAcumuladosRptos, "Acumulado Fiscal", "Acumulado Fiscal", "EXE", "REPNOM.EXE", "&USR &PASS 90", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Fiscal, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAcumXTrabajador As Integer = oBAL.CreateMenuOption(iMenuAcumuladosRptos, "Acum x Trabajador", "Acum x Trabajador", "EXE", "RepNom.exe", "&USR &PASS 97", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAcumGeneral As Integer = oBAL.CreateMenuOption(iMenuAcumuladosRptos, "Acum. General", "Acum. General", "EXE", "RepNom.exe", "&USR &PASS 98", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_General, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option uses iMenuAcumuladosNom as its parent, not the reports submenu, so
                ' it appears beside "Reportes" rather than inside it.
                Dim iMenuConciliacionAcum As Integer = oBAL.CreateMenuOption(iMenuAcumuladosNom, "Concilia Acumulados", "Concilia Acumulados", "EXE", "RepNom.exe", "&USR &PASS 96", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Concilia_Acumulados, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Finiquitos is a direct child of the Nómina root, created after Acumulados
                ' Nómina.
                Dim iMenuFiniquitos As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Finiquitos", "Finiquitos", "Espirit")
                ' Finiquitos has four submenus (catalog, processes, history, reports). Each option
                ' below names the submenu it belongs to.
                Dim iMenuCatalogoFiniquitos As Integer = oBAL.CreateMenuItem(iMenuFiniquitos, "Catalogo Finiquitos", "Catalogo Finiquitos", "Espirit")
                ' Every catalog, process and history option under Finiquitos launches
                ' FINIQUITOS.exe. Only the reports below use the RepNom executable in its various
                ' casings.
                Dim iMenuTiposFiniquito As Integer = oBAL.CreateMenuOption(iMenuCatalogoFiniquitos, "Tipos de Finiquito", "Tipos de Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 00", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Finiquitos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCausasFiniquito As Integer = oBAL.CreateMenuOption(iMenuCatalogoFiniquitos, "Causas Separación", "Causas Separación", "EXE", "FINIQUITOS.exe", "&USR &PASS 01", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Causas_Finiquitos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuProcesosFin As Integer = oBAL.CreateMenuItem(iMenuFiniquitos, "Procesos Finiquitos", "Procesos Finiquitos", "Espirit")
                Dim iMenuCalculoFiniq As Integer = oBAL.CreateMenuOption(iMenuProcesosFin, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 02", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Finiquito, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuCierreFiniq As Integer = oBAL.CreateMenuOption(iMenuProcesosFin, "Cierre de Finiquito", "Cierre de Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 04", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Cierre_Finiquito, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Finiquitos Masivos uses the Empleados_st_Salud icon, which is shared with an
                ' Admon. de Personal report.
                Dim iMenuFiniqMasivos As Integer = oBAL.CreateMenuOption(iMenuProcesosFin, "Finiquitos Masivos", "Finiquitos Masivos", "EXE", "FINIQUITOS.exe", "&USR &PASS 65", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Empleados_st_Salud, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuConsultaHist As Integer = oBAL.CreateMenuItem(iMenuFiniquitos, "Consulta Histórico", "Consulta Histórico", "Espirit")
                Dim iMenuConsultaFiniq As Integer = oBAL.CreateMenuOption(iMenuConsultaHist, "Consulta Finiquito", "Consulta Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 03", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Finiquito, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuRptosFin As Integer = oBAL.CreateMenuItem(iMenuFiniquitos, "Reportes", "Reportes", "Espirit")
                ' The executable here is written Repnom.exe, a further casing of the RepNom name.
                Dim iMenuNetosFin As Integer = oBAL.CreateMenuOption(iMenuRptosFin, "Netos Finiquitos", "Netos Finiquitos", "EXE", "Repnom.exe", "&USR &PASS 05A", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Prenomina, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuNomFin As Integer = oBAL.CreateMenuOption(iMenuRptosFin, "Nómina Finiquitos", "Nómina Finiquitos", "EXE", "RepNom.exe", "&USR &PASS 874", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Finiquitos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Nómina por Conceptos uses the Nomina_Conceptos1 resource, which is separate from
                ' the Nomina_Conceptos icon used under Cálculo de Nómina.
                Dim iMenuNomXConceptos As Integer = oBAL.CreateMenuOption(iMenuRptosFin, "Nómina por Conceptos", "Nómina por Conceptos", "EXE", "REPNOM.EXE", "&USR &PASS 9Z", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos1, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuPTU As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "PTU", "PTU", "Espirit")
                ' The first text reads "Cáculo de PTU" while the second reads "Cálculo de PTU".
                ' Both are stored as given.
                Dim iMenuCalculoPTU As Integer = oBAL.CreateMenuOption(iMenuPTU, "Cáculo de PTU", "Cálculo de PTU", "EXE", "PTU.exe", "&USR &PASS 10", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_PTU, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Both PTU options launch PTU.exe and differ only in their texts, argument strings
                ' and icons.
                Dim iMenuReporteDeducc As Integer = oBAL.CreateMenuOption(iMenuPTU, "Reporte de PTU", "Reporte de PTU", "EXE", "PTU.exe", "&USR &PASS 30", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Reporte_PTU, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuAguinaldo As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Aguinaldo", "Aguinaldo", "Espirit")
                ' Both Aguinaldo options launch AGUINALDO.exe. Their argument strings end the same
                ' way as the two PTU options, but the executable differs.
                Dim iMenuCalculoAguinaldo As Integer = oBAL.CreateMenuOption(iMenuAguinaldo, "Cálculo de Aguinaldo", "Cálculo de Aguinaldo", "EXE", "AGUINALDO.exe", "&USR &PASS 10", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Aguinaldo, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDesglosaAnguinaldo As Integer = oBAL.CreateMenuOption(iMenuAguinaldo, "Desglosa Aguinaldo", "Desglosa Aguinaldo", "EXE", "AGUINALDO.exe", "&USR &PASS 30", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Reporte_Aguinaldo, ImageFormat.Jpeg), " ", "Espirit", "")

                Dim iMenuPRocesosAnuales As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Procesos Anuales", "Procesos Anuales", "Espirit")
                ' The Ajuste Anual option launches CALCULO.EXE and Declaracion Anual launches
                ' MELRETIX.exe. This submenu is the second place where MELRETIX.exe is used.
                Dim iMenuAjusteISR As Integer = oBAL.CreateMenuOption(iMenuPRocesosAnuales, "Ajuste Anual de ISR", "Ajuste Anual de ISR", "EXE", "CALCULO.EXE", "&USR &PASS 61", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDeclaraAnuales As Integer = oBAL.CreateMenuOption(iMenuPRocesosAnuales, "Declaracion Anual", "Declaracion Anual", "EXE", "MELRETIX.exe", "&USR &PASS 95", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Asignar_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Nomiexcel is attached directly to the Nómina root, with no submenu between them.
                Dim iMenuNomiexcel As Integer = oBAL.CreateMenuOption(iMenuNominaPrincipal, "Nomiexcel", "Nomiexcel", "EXE", "RepNom.exe", "&USR &PASS 9W", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomiexel, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Indicadores is created after Nomiexcel. Both are direct children of the Nómina
                ' root.
                Dim iMenuIndicadores As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Indicadores", "Indicadores", "Espirit")
                Dim iMenuConcentrado As Integer = oBAL.CreateMenuOption(iMenuIndicadores, "Concentrado Nómina", "Concentrado Nómina", "EXE", "REPNOM.EXE", "&USR &PASS NR11", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Concentrado_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Gastos de Personal launches REPORTES.exe, which is also used by both Auditoria
                ' options.
                Dim iMenuGtosPersonal As Integer = oBAL.CreateMenuOption(iMenuIndicadores, "Gastos de Personal", "Gastos de Personal", "EXE", "REPORTES.exe", "&USR &PASS 8Z1", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Capturas_Saldos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAusentismosColumnas As Integer = oBAL.CreateMenuOption(iMenuIndicadores, "Ausentismos Columnas", "Ausentismos Columnas", "EXE", "REPRH.EXE", "&USR &PASS NR12", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Manifiesto uses the Nomiexel icon resource, which is shared with the Nomiexcel
                ' option above.
                Dim iMenuManifiesto As Integer = oBAL.CreateMenuOption(iMenuIndicadores, "Manifiesto", "Manifiesto", "EXE", "REPNOM.EXE", "&USR &PASS 73", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Nomiexel, ImageFormat.Jpeg), " ", "Espirit", "")

                'Fiscales
                Dim iMenuFiscales As Integer = oBAL.CreateMenuItem(iMenuNominaPrincipal, "Fiscales", "Fiscales", "Espirit")
                ' The four Fiscales options launch RepNom.exe or Contabilidad.exe. Their argument
                ' strings end in three-digit codes or in a two-digit one.
                Dim iMenuTimbradoRec As Integer = oBAL.CreateMenuOption(iMenuFiscales, "Timbrado Recibos", "Timbrado Recibos", "EXE", "RepNom.exe", "&USR &PASS 99", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Instituciones, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuSincronizarUUID As Integer = oBAL.CreateMenuOption(iMenuFiscales, "Sincronizar UUID", "Sincronizar UUID", "EXE", "RepNom.exe", "&USR &PASS 995", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Sincronizar_Lectores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The executable is written Contabilidad.exe here and CONTABILIDAD.exe under the
                ' Contabilidad root. Each spelling is stored as typed.
                Dim iMenuPoliza As Integer = oBAL.CreateMenuOption(iMenuFiscales, "Poliza Electronica", "Poliza Electronica", "EXE", "Contabilidad.exe", "&USR &PASS 93", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Poliza_Contable, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuResumenAnual As Integer = oBAL.CreateMenuOption(iMenuFiscales, "Resumen Anual", "Resumen Anual", "EXE", "RepNom.exe", "&USR &PASS 997", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")

                '14 Contabilidad
                Dim iMenuContabilidad As Integer = oBAL.CreateMenuItem(0, "Contabilidad", "Contabilidad", "Espirit")
                ' The submenu and its only option share the text "Interfase Contable". They remain
                ' separate rows with different ids.
                Dim iMenuInterContable As Integer = oBAL.CreateMenuItem(iMenuContabilidad, "Interfase Contable", "Interfase Contable", "Espirit")
                ' The Poliza_Contable icon used here is also used by Poliza Electronica and by
                ' Desacumula.
                Dim iMenuInterfaseCon As Integer = oBAL.CreateMenuOption(iMenuInterContable, "Interfase Contable", "Interfase Contable", "EXE", "CONTABILIDAD.exe", "&USR &PASS 90", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Poliza_Contable, ImageFormat.Jpeg), " ", "Espirit", "")
                '15 Seguro Social
                Dim iMenuSegSocial As Integer = oBAL.CreateMenuItem(0, "Seguro Social", "Seguro Social", "Espirit")
                ' A second "Seguro Social" is created here at the root, separate from the one
                ' under Configuración. Entries are told apart by id, not by name, so the same name
                ' can appear at several levels.
                Dim iMenuVariables As Integer = oBAL.CreateMenuItem(iMenuSegSocial, "Variables", "Variables", "Espirit")
                ' All four Variables options launch VARIABILIDAD.exe and differ only in their
                ' texts, argument strings and icons.
                Dim iMenuCalculoVariables As Integer = oBAL.CreateMenuOption(iMenuVariables, "Cálculo de Variables", "Cálculo de Variables", "EXE", "VARIABILIDAD.exe", "&USR &PASS 41", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuKardexVariabilidad As Integer = oBAL.CreateMenuOption(iMenuVariables, "Kardex Variabilidad", "Kardex Variabilidad", "EXE", "VARIABILIDAD.exe", "&USR &PASS 40", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Kardex_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuConsultaVariabilidad As Integer = oBAL.CreateMenuOption(iMenuVariables, "Consulta Variabilidad", "Consulta Variabilidad", "EXE", "VARIABILIDAD.exe", "&USR &PASS 44", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDesafectarVariabilidad As Integer = oBAL.CreateMenuOption(iMenuVariables, "Desafectar", "Desafectar", "EXE", "VARIABILIDAD.exe", "&USR &PASS 52", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Desafectar_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuLiqImss As Integer = oBAL.CreateMenuItem(iMenuSegSocial, "Liquidación IMSS", "Liquidación IMSS", "Espirit")
                ' The three Liquidación IMSS options also launch VARIABILIDAD.exe, so this
                ' executable covers most of the root-level Seguro Social section.
                Dim iMenuLiqMensual As Integer = oBAL.CreateMenuOption(iMenuLiqImss, "Liq. Mensual", "Liq. Mensual", "EXE", "VARIABILIDAD.exe", "&USR &PASS 45", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Liq_Mensual, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuLiqBimestral As Integer = oBAL.CreateMenuOption(iMenuLiqImss, "Liq. Bimestral", "Liq. Bimestral", "EXE", "VARIABILIDAD.exe", "&USR &PASS 47", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Liq_Bimestral, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuReporteAcredita As Integer = oBAL.CreateMenuOption(iMenuLiqImss, "Reporte Acreditados", "Reporte Acreditados", "EXE", "VARIABILIDAD.exe", "&USR &PASS 53", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Reporte_Acreditados, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuTransArchIMSS As Integer = oBAL.CreateMenuItem(iMenuSegSocial, "Transf. de Archivos", "Transf. de Archivos", "Espirit")
                ' "SUA" sits two levels below the Seguro Social root, inside "Transf. de
                ' Archivos".
                Dim iMenuSUA As Integer = oBAL.CreateMenuItem(iMenuTransArchIMSS, "SUA", "SUA", "Espirit")
                ' All five SUA options launch LAYOUTS.exe and sit at the fourth level: Seguro
                ' Social, Transf. de Archivos, SUA, then the option.
                Dim iMenuAltaTabajadores As Integer = oBAL.CreateMenuOption(iMenuSUA, "Alta de Trabajadores", "Alta de Trabajadores", "EXE", "LAYOUTS.exe", "&USR &PASS 84", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Alta_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuMovimientos As Integer = oBAL.CreateMenuOption(iMenuSUA, "Movimientos", "Movimientos", "EXE", "LAYOUTS.exe", "&USR &PASS 85", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuIncapacidades As Integer = oBAL.CreateMenuOption(iMenuSUA, "Incapacidades", "Incapacidades", "EXE", "LAYOUTS.exe", "&USR &PASS 86", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Incapacidades_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAusentismos As Integer = oBAL.CreateMenuOption(iMenuSUA, "Ausentismos", "Ausentismos", "EXE", "LAYOUTS.exe", "&USR &PASS 87", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Ausentismos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Creditos Infonavit uses the same icon resource as Movimientos above. Only its
                ' texts and argument string differ.
                Dim iMenuCreditosInfonavit As Integer = oBAL.CreateMenuOption(iMenuSUA, "Creditos Infonavit", "Creditos Infonavit", "EXE", "LAYOUTS.exe", "&USR &PASS 871", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' These last two Seguro Social options attach to the root item itself, next to its
                ' three submenus.
                Dim iMenuConciliaIDSE As Integer = oBAL.CreateMenuOption(iMenuSegSocial, "Concilia IDSE", "Concilia IDSE", "EXE", "LAYOUTS.exe", "&USR &PASS 9J", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conciliacion_IDSE, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option shares the Conciliacion_IDSE icon with Concilia IDSE but launches
                ' VARIABILIDAD.exe instead of LAYOUTS.exe.
                Dim iMenuRecalculaSalInt As Integer = oBAL.CreateMenuOption(iMenuSegSocial, "Recalcula Salario Integrado", "Recalcula Salario Integrado", "EXE", "VARIABILIDAD.exe", "&USR &PASS 55", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Conciliacion_IDSE, ImageFormat.Jpeg), " ", "Espirit", "")
                '16 Utilerias
                Dim iMenuUtilerias As Integer = oBAL.CreateMenuItem(0, "Utilerías", "Utilerías", "Espirit")
                ' Utilerías root. Its options are split into four submenus: Empleados, Reloj
                ' Checador, Respaldos and Generales.
                Dim iMenuEmpleados As Integer = oBAL.CreateMenuItem(iMenuUtilerias, "Empleados", "Empleados", "Espirit")
                ' The Empleados submenu holds seven options that launch CAPTURAS.exe or
                ' CALCULO.exe.
                Dim iMenuBorrado As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Borrado Físico", "Borrado Físico", "EXE", "CAPTURAS.exe", "&USR &PASS P20", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Ausentismos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDesbloqueo As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Desbloqueo Trabajador", "Desbloqueo Trabajador", "EXE", "CAPTURAS.exe", "&USR &PASS 22", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Ausentismos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Argument strings for Desacumula and Acumula end in words rather than numbers.
                ' This method passes them through unchanged.
                Dim iMenuDesacumula As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Desacumula", "Desacumula", "EXE", "CALCULO.exe", "&USR &PASS DESACUMULA", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Poliza_Contable, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuAcumula As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Acumula", "Acumula", "EXE", "CALCULO.exe", "&USR &PASS REVERSA2", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumula, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuMovimientosMasivos As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Movimientos Masivos", "Movimientos Masivos", "EXE", "CAPTURAS.exe", "&USR &PASS 65", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Traspaso Entre Empresas sends the same executable, argument string and icon as
                ' Movimientos Masivos. The two rows differ only in their texts.
                Dim iMenuTraspaso As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Traspaso Entre Empresas", "Traspaso Entre Empresas", "EXE", "CAPTURAS.exe", "&USR &PASS 65", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuBuscaEmp As Integer = oBAL.CreateMenuOption(iMenuEmpleados, "Buscar", "Buscar", "EXE", "CAPTURAS.exe", "&USR &PASS 91", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This is the second "Reloj Checador" submenu; the first sits under Control
                ' Presencia. Its id is held in a differently named variable so the two parents are
                ' not mixed up.
                Dim iMenuRelojChecador As Integer = oBAL.CreateMenuItem(iMenuUtilerias, "Reloj Checador", "Reloj Checador", "Espirit")
                ' Limpia TBCHECA launches RELOJ.exe. The next option has a fixed path and no
                ' argument string.
                Dim iMenuLimpiaTbcheca As Integer = oBAL.CreateMenuOption(iMenuRelojChecador, "Limpia TBCHECA", "Limpia TBCHECA", "EXE", "RELOJ.exe", "&USR &PASS 40", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Limpia_Tbcheca, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The only option whose executable is an absolute path and whose argument string
                ' is empty. Every other EXE entry names a program file and begins its arguments
                ' with "&USR &PASS".
                Dim iMenuAdmonLectores As Integer = oBAL.CreateMenuOption(iMenuRelojChecador, "Administrador de LECTORES", "Administrador de LECTORES", "EXE", "C:\Program Files\Att2008\att.exe", "", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Administrador_Lectores, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Registros Historicos launches RelojNX.exe, like Sincroniza Lectores under
                ' Control Presencia.
                Dim iMenuRegHistoricos As Integer = oBAL.CreateMenuOption(iMenuRelojChecador, "Registros Historicos", "Registros Historicos", "EXE", "RelojNX.exe", "&USR &PASS 13", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Registros_Historicos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuRespaldos As Integer = oBAL.CreateMenuItem(iMenuUtilerias, "Respaldos", "Respaldos", "Espirit")
                ' Both Respaldos options launch RESPALDO.exe. Bitacora uses the Acumulado_General
                ' icon.
                Dim iMenuRespaldo As Integer = oBAL.CreateMenuOption(iMenuRespaldos, "Respaldo", "Respaldo", "EXE", "RESPALDO.exe", "&USR &PASS 30", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Respaldos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuBitacora As Integer = oBAL.CreateMenuOption(iMenuRespaldos, "Bitacora", "Bitacora", "EXE", "RESPALDO.exe", "&USR &PASS 20", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_General, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuGrl As Integer = oBAL.CreateMenuItem(iMenuUtilerias, "Generales", "Generales", "Espirit")
                ' Habilita Sesiones and Desbloquear USUARIO send the same executable and argument
                ' string. Only their texts and icons differ.
                Dim iMenuHbSesiones As Integer = oBAL.CreateMenuOption(iMenuGrl, "Habilita Sesiones", "Habilita Sesiones", "EXE", "CAPTURAS.exe", "&USR &PASS P21", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Habilita_Sesiones, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Menú opciones launches REPSUPERVISOR.exe with PRO01, next to the PRO02 to PRO04
                ' options under Control Presencia "Supervisores".
                Dim iMenuServidor As Integer = oBAL.CreateMenuOption(iMenuGrl, "Menú opciones", "Menú Opciones", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO01", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Menu_Opciones, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuImportarC As Integer = oBAL.CreateMenuOption(iMenuGrl, "Importar Catalogos", "Importar Catalogos", "EXE", "RepRh.exe", "&USR &PASS 70", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Importar_Catalogos, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuDesbloquea As Integer = oBAL.CreateMenuOption(iMenuGrl, "Desbloquear USUARIO", "Desbloquear Usuario", "EXE", "CAPTURAS.exe", "&USR &PASS P21", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Desbloquear_Usuario, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Bitacora Operacion is the last child of the Utilerías "Generales" submenu. The
                ' next call opens the Auditoria root.
                Dim iMenuBitOperacion As Integer = oBAL.CreateMenuOption(iMenuGrl, "Bitacora Operacion", "Bitacora Operacion", "EXE", "CAPTURAS.exe", "&USR &PASS 83", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Bitacora_Operacion, ImageFormat.Jpeg), " ", "Espirit", "")
                '17 Auditoria
                Dim iMenuAuditoria As Integer = oBAL.CreateMenuItem(0, "Auditoria", "Auditoria", "Espirit")
                ' Both Auditoria options attach directly to the root and launch REPORTES.exe.
                Dim iMenuRepAuditoria As Integer = oBAL.CreateMenuOption(iMenuAuditoria, "Reporte Auditoria", "Reporte Auditoria", "EXE", "REPORTES.exe", "&USR &PASS 7Q", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Reporte_Auditoria, ImageFormat.Jpeg), " ", "Espirit", "")
                Dim iMenuMovtosAusen As Integer = oBAL.CreateMenuOption(iMenuAuditoria, "Movtos. y Ausen.", "Movtos. y Ausen.", "EXE", "REPORTES.exe", "&USR &PASS 7R", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Movs_Ausen, ImageFormat.Jpeg), " ", "Espirit", "")

                '18 Modulo Costeo
                Dim iMenuModuloCosteo As Integer = oBAL.CreateMenuItem(0, "Modulo Costeo", "Modulo Costeo", "Espirit")
                ' Modulo Costeo holds a single option, which launches RepNom.exe.
                Dim iMenuCostNom As Integer = oBAL.CreateMenuOption(iMenuModuloCosteo, "Costeo de Nomina", "Costeo de Nomina", "EXE", "RepNom.exe", "&USR &PASS 92", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Modulo_Costeo, ImageFormat.Jpeg), " ", "Espirit", "")
                '19 Satelite
                Dim iMenuSatelites As Integer = oBAL.CreateMenuItem(0, "Satelites", "Satelites", "Espirit")
                ' The two display texts differ here: the short one and "Catalogo de Satelites".
                Dim iMenuCatSatelites As Integer = oBAL.CreateMenuOption(iMenuSatelites, "Catalogo", "Catalogo de Satelites", "EXE", "CAPTURAS.exe", "&USR &PASS 90", PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Satelites, ImageFormat.Jpeg), " ", "Espirit", "")
            End If
        Catch ex As Exception
            ' The new Exception carries the original message text but not the original exception
            ' object. Callers lose its type and stack trace. The text is also written to the
            ' console before rethrowing.
            Dim sMsg As String = String.Format("CLS_ChkEspirit.VerifyInventMenu: {0}", ex.Message)
            ' The line goes only to the console. The prefix is the fixed literal shown, so that
            ' literal is the text to search for in console output.
            Console.WriteLine(sMsg)
            ' The rethrow lets callers see that the build failed. Without it, the method would
            ' return normally after writing only part of the tree, and the next run would skip the
            ' build because a root row already exists.
            Throw New Exception(sMsg)
        End Try
    End Sub
#End Region

End Class
End Namespace
