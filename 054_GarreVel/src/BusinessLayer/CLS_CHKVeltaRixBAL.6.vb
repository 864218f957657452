' Seeds the menu for the VeltaRix program. One private method builds a tree of menu items and
' options through a single CLS_MENU object. Items from CreateMenuItem are folders that return an
' id, and options from CreateMenuOption are leaves hung under such an id. An option either runs
' the m_NorberiaEXE executable with an argument string, opens a book whose id CLS_Book.GetId finds
' by name, or opens a report whose id CLS_ReportBAL.GetId finds. Between calls the method carries
' only the local id variables, so each parent variable must be assigned before any line that
' passes it. Icons are resource images converted with the PNG format, or Nothing when an option
' shows none.
Imports System.Data.Odbc
Imports ConsoftLogic
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Other
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.EntityObjects

Namespace BusinessLayer
    Partial Public Class CLS_CHKVeltaRixBAL
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' Builds the whole "VeltaRix" menu tree. Each CreateMenuItem returns the id of the new
        ''' node, and that id is the parent for what follows, so a parent must be created before its
        ''' children. Parent 0 puts a node at the top level.
        ''' </summary>
        Private Sub VerifyNorberiaMenu()
            ' Holds the criteria for the FindBy lookup below: a program code and a parent id.
            Dim menuInfo As New CLS_MenuInfo

            ' Every item and option below passes "VeltaRix" as its program, which is the same
            ' code this top-level lookup uses.
            menuInfo.ProgramCode = "VeltaRix"
            ' Parent 0 here is the same parent that the top-level CreateMenuItem calls below pass.
            menuInfo.ParentId = 0
            ' This one object both runs the lookup and creates every node, so each id used as a
            ' parent below comes from it.
            Dim menuBo As New CLS_MENU
            menuBo.FindBy(menuInfo)
            ' Used only by the two REPORTE options near the end, which turn a report code into an
            ' id and pass it as a string.
            Dim repBO As New CLS_ReportBAL
            ' Used by every BOOK option to turn a book name into the id the option stores. Each
            ' GetId runs at the moment its option is created, not once up front.
            Dim bookBo As CLS_Book = New CLS_Book
            Dim sub_set As New CLS_SubSet
            ' There is no Try block in this method. If this lookup or any later call throws, the
            ' method ends there, and every node created before that point stays in place.
            Dim integra As CLS_IntegradorConfigBAL = New CLS_IntegradorConfigBAL()
            Dim Empleados = integra.GetEntityObject("eIntegradorEmployee")

            ' Top-level Configuración item. Its id is the parent of the first option and of the
            ' Empresa, Generales, Nomina, Reportes, Seguro Social and Perfiles items created
            ' below.
            Dim Configura As Integer = menuBo.CreateMenuItem(0, "Configuración",
                                                                     "Configuración",
                                                                     "VeltaRix")
            ' EXE options pass, in order: parent id, caption, description, "EXE", the
            ' m_NorberiaEXE path, an argument string of "&USR &PASS" followed by a code, icon
            ' bytes or Nothing, an empty string, the program code, and another empty string.
            menuBo.CreateMenuOption(Configura, "Configuración General",
                                            "Configuración General",
                                            "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS AAA", Nothing, "", "VeltaRix", "")
            ' The variable Generales holds the item captioned Empresa, not the one captioned
            ' Generales, which is sGenerales further down. Options meant for the Empresa submenu
            ' must use this variable.
            Dim Generales As Integer = menuBo.CreateMenuItem(Configura, "Empresa", "Empresa", "VeltaRix")
            ' The icon is a project resource image turned into bytes with the PNG image format.
            ' Options without an icon pass Nothing in this slot instead.
            menuBo.CreateMenuOption(Generales, "Grupo Empresarial",
                                                "Grupo Empresarial",
                                                "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 76", My.Resources.Grupos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' This option has the same caption as its parent item. The two are separate nodes, one
            ' made by CreateMenuItem and one by CreateMenuOption, and they are told apart by kind
            ' and parent.
            menuBo.CreateMenuOption(Generales, "Empresa",
                                                "Empresa",
                                                "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 56", Nothing, "", "VeltaRix", "")

            menuBo.CreateMenuOption(Generales, "Registro Patronal", "Registro Patronal", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 57", My.Resources.Registro_Patronal.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Generales, "Sucursales", "Sucursales", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 58", My.Resources.Sucursal.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Generales, "Centros de Costo", "Centros de Costo", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 60", My.Resources.Centro_Costo.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Generales, "Divisiones", "Divisiones", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 78", My.Resources.Divisiones.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")



            ' Still parented to Generales, so it lands in the Empresa submenu with the options
            ' above it.
            menuBo.CreateMenuOption(Generales, "Tipos de Integracion", "Tipos de Integracion", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 53", My.Resources.Tipos_Integracion.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")




            ' A nested item inside Empresa. One of the options placed in it is also captioned
            ' Departamentos, so the caption appears on two levels.
            Dim Dep As Integer = menuBo.CreateMenuItem(Generales, "Departamentos",
                                                                "Departamentos",
                                                                "VeltaRix")
            ' No icon resource is given for Categorias, so Nothing goes in the image slot.
            menuBo.CreateMenuOption(Dep, "Categorias", "Categorias", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 88", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Dep, "Departamentos", "Departamentos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 61", My.Resources.Departamentos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")


            ' Groups three job-related options. Of the three, only Puestos Unicos passes an icon.
            Dim Puestos As Integer = menuBo.CreateMenuItem(Generales, "Puestos", "Puestos", "VeltaRix")
            menuBo.CreateMenuOption(Puestos, "Puestos Unicos", "Puestos Unicos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 89", My.Resources.Puestos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            menuBo.CreateMenuOption(Puestos, "Catalogo Puestos", "Catalogo Puestos", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 62", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Puestos, "Grupo Puestos",
                                                "Grupo Puestos",
                                                "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 87", Nothing, "", "VeltaRix", "")


            ' Created after the Departamentos and Puestos items but parented to Generales. It
            ' therefore sits beside them in the Empresa submenu, because the parent id, not the
            ' position of the call, decides where a node goes.
            menuBo.CreateMenuOption(Generales, "Frecuencias de Pago",
                                               "Frecuencias de Pago",
                                               "EXE", $"{m_NorberiaEXE}",
                                               "&USR &PASS 52", My.Resources.Frecuencia_Pago.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Parented to Generales like its neighbours, so it also belongs to the Empresa
            ' submenu.
            menuBo.CreateMenuOption(Generales, "Conf. Datos Extras", "Conf. Datos Extras", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 13", My.Resources.Datos_Extras.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Generales, "Parametros", "Parametros", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 59", My.Resources.Parametros.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            'submenu de generales

            Dim sGenerales As Integer = menuBo.CreateMenuItem(Configura, "Generales", "Generales", "VeltaRix")
            ' sGenerales is a child of Configura, which makes it a sibling of the Empresa item
            ' rather than a child of it.
            menuBo.CreateMenuOption(sGenerales, "Entidad Federativa", "Entidad Federativa", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 72", My.Resources.Entidad_Federativa.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' BOOK options pass one argument fewer than EXE options. In place of the executable
            ' path and argument string they pass the id that bookBo.GetId returns for the given
            ' book name.
            menuBo.CreateMenuOption(sGenerales, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK",
                                                bookBo.GetId("Tipo de Incapacidad"),
                                                 My.Resources.Tipos_Incapacidad.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' The book name looked up, "Tipo de Movimiento", differs from the caption shown,
            ' "Tipos de Movimientos". The lookup uses only the name passed to GetId.
            menuBo.CreateMenuOption(sGenerales, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK",
                                                bookBo.GetId("Tipo de Movimiento"),
                                                My.Resources.Tipos_Movimientos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            '********TERMINAN LOS TIPOS *********
            menuBo.CreateMenuOption(sGenerales, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 66", My.Resources.Tipos_Ausentismos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' Back to EXE options under sGenerales. These keep the same layout as the Empresa
            ' options and differ only in code and icon.
            menuBo.CreateMenuOption(sGenerales, "Tipo de Bajas", "Tipo de Bajas", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 68", My.Resources.Tipos_Baja.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(sGenerales, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 67", My.Resources.Cambio_Puesto.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            menuBo.CreateMenuOption(sGenerales, "Clasificacion Baja", "Clasificacion Baja", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 69", My.Resources.Clasificacion_Baja.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(sGenerales, "Bancos", "Bancos", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 70", My.Resources.Bancos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Holds payroll tables: two books for the tax tables, the concept catalogue and the
            ' MELRETIX submenu.
            Dim SMenu As Integer = menuBo.CreateMenuItem(Configura, "Nomina", "Nomina", "VeltaRix")
            ' Book names must match the stored books as written. The caption here reads "Tablas
            ' Art 113 y 115", while the name looked up is "Tablas Art. 113 y 115", with a period.
            menuBo.CreateMenuOption(SMenu, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK",
                                                bookBo.GetId("Tablas Art. 113 y 115"), Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(SMenu, "Tablas Art 114", "Tablas Art 114", "BOOK",
                                                bookBo.GetId("Tabla Art. 114"), Nothing, "", "VeltaRix", "")

            ' An EXE option placed among the BOOK options of the same item. Sibling options do not
            ' have to share a type.
            menuBo.CreateMenuOption(SMenu, "Catálogo Conceptos", "Catálogo Conceptos", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 51", My.Resources.Catalogo_Conceptos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' A third level: Configura, then Nomina, then this item. Its id is used straight away
            ' as the parent of the two options that follow.
            Dim submenu As Integer = menuBo.CreateMenuItem(SMenu, "Informativas MELRETIX", "Informativas MELRETIX", "VeltaRix")
            menuBo.CreateMenuOption(submenu, "Secciones", "Secciones", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 92", My.Resources.Secciones_MELRETIX.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(submenu, "Conf. Declaracion", "Conf. Declaracion", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 93", My.Resources.Conf_Declaracion.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' One of several items captioned Reportes. Each is kept in its own variable (Reportes,
            ' xreportes, RepRH, Reportes900, Reportes915, Reportes920, repexcel), so passing the
            ' wrong variable would attach an option to a different Reportes node.
            Dim Reportes As Integer = menuBo.CreateMenuItem(Configura, "Reportes", "Reportes", "VeltaRix")
            ' The caption "Catálogos Generales" and the description "Catálogo Generales" differ.
            ' Each is passed exactly as written.
            menuBo.CreateMenuOption(Reportes, "Catálogos Generales", "Catálogo Generales", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 9F", My.Resources.Catalogo_Generales.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            'Menu de Seguro Social

            Dim SeguroSocial As Integer = menuBo.CreateMenuItem(Configura, "Seguro Social", "Seguro Social", "VeltaRix")
            ' The book name is passed in lower case, "historial de minimos", while the caption is
            ' capitalised. The lookup receives exactly this string.
            menuBo.CreateMenuOption(SeguroSocial, "Salarios Minimos", "Salarios Minimos", "BOOK",
                                                bookBo.GetId("historial de minimos"),
                                                My.Resources.Salarios_Minimos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Nested under Seguro Social. Both of its options are books found by name.
            Dim Factores As Integer = menuBo.CreateMenuItem(SeguroSocial, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "VeltaRix")
            menuBo.CreateMenuOption(Factores, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK",
                                                bookBo.GetId("cuotas imss"),
                                                My.Resources.Porcentaje_Pagos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            menuBo.CreateMenuOption(Factores, "INPC y Recargos", "INPC y Recargos", "BOOK",
                                                bookBo.GetId("INPC y Recargos"),
                                                My.Resources.INPC_Recargos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Holds a single option, and unlike its BOOK siblings under Seguro Social, that option
            ' is an EXE entry.
            Dim UMA As Integer = menuBo.CreateMenuItem(SeguroSocial, "UMA", "UMA", "VeltaRix")
            menuBo.CreateMenuOption(UMA, "Registro del UMA", "Registro del UMA", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 84", My.Resources.UMA.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' The last child of Configura. Everything created after this belongs to other
            ' top-level items.
            Dim perfiles As Integer = menuBo.CreateMenuItem(Configura, "Perfiles", "Perfiles", "VeltaRix")
            menuBo.CreateMenuOption(perfiles, "Configurar", "Configurar", "EXE", $"{m_NorberiaEXE}",
                                               "&USR &PASS 63", My.Resources.Perfil_Configura.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(perfiles, "Asignar", "Asignar", "EXE", $"{m_NorberiaEXE}",
                                                "&USR &PASS 64", My.Resources.Perfil_Asigna.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Second top-level item, parent 0. Its only direct option is ABC Trabajadores, and its
            ' reports sit one level down in xreportes.
            Dim AdmPersonal As Integer = menuBo.CreateMenuItem(0, "Admon. de Personal", "Admon. de Personal", "VeltaRix")
            ' Here the code after "&USR &PASS" is letters and ends with a space. Argument strings
            ' are passed exactly as written, so spacing differs from option to option.
            menuBo.CreateMenuOption(AdmPersonal, "ABC Trabajadores", "ABC Trabajadores", "EXE", $"{m_NorberiaEXE}",
                                               "&USR &PASS ABC ", My.Resources.ABC_Trabajadores.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' A Reportes item under Admon. de Personal, separate from the one under Configura.
            Dim xreportes As Integer = menuBo.CreateMenuItem(AdmPersonal, "Reportes", "Reportes", "VeltaRix")
            menuBo.CreateMenuOption(xreportes, "Datos C. Infonavit", "Datos C. Infonavit", "EXE", $"{m_NorberiaEXE}",
                                               "&USR &PASS 10", My.Resources.Datos_Infonavit.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(xreportes, "Movimientos Grales.", "Movimientos Grales.", "EXE", $"{m_NorberiaEXE}",
                                               "&USR &PASS 20", My.Resources.Movimientos_Grales.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            'Submenu de la Recursos Humanos
            Dim Rh As Integer = menuBo.CreateMenuItem(0, "Recursos Humanos", "Recursos Humanos", "VeltaRix")
            ' Recursos Humanos gets no options of its own. Only the Reportes and Contratos items
            ' are created under Rh.
            Dim RepRH As Integer = menuBo.CreateMenuItem(Rh, "Reportes", "Reportes", "VeltaRix")
            menuBo.CreateMenuOption(RepRH, "Relación Empleados", "Relación Empleado", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 40", My.Resources.Relacion_Empleados.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            menuBo.CreateMenuOption(RepRH, "Aniversarios", "Aniversarios", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 50", Nothing, "", "VeltaRix", "")
            ' Codes mix letters and digits, such as "NR16" here and "17A" below, so no numeric
            ' form is assumed.
            menuBo.CreateMenuOption(RepRH, "Datos Generales", "Datos Generales", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS NR16", Nothing, "", "VeltaRix", "")

            menuBo.CreateMenuOption(RepRH, "Material Resguardado", "Material Resguardado", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 17A", My.Resources.Material_Resguardo.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' The description "Hist. de Promocioneso" differs from the caption. Both strings are
            ' passed as written.
            menuBo.CreateMenuOption(RepRH, "Hist. de Promociones", "Hist. de Promocioneso", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 60HI ", My.Resources.Historial_Promociones.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            Dim Contratos As Integer = menuBo.CreateMenuItem(Rh, "Contratos", "Contratos", "VeltaRix")
            ' Contratos holds two EXE options, and each argument string ends with a space.
            menuBo.CreateMenuOption(Contratos, "Tipos de Documentos", "Tipos de Documentos", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 54 ", My.Resources.Tipos_Documentos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Contratos, "Documentos Varios", "Documentos Varios", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 55 ", My.Resources.Documentos_Varios.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Third top-level item. Cálculo de Nómina and then Reportes900 are each created from
            ' the id returned just before, forming a three-level chain.
            Dim Nomina As Integer = menuBo.CreateMenuItem(0, "Nómina", "Nómina", "VeltaRix")
            Dim CalculoNomina As Integer = menuBo.CreateMenuItem(Nomina, "Cálculo de Nómina", "Cálculo de Nómina", "VeltaRix")
            Dim Reportes900 As Integer = menuBo.CreateMenuItem(CalculoNomina, "Reportes", "Reportes", "VeltaRix")

            ' The first option under Reportes900 passes no icon, while most of the ones after it
            ' do.
            menuBo.CreateMenuOption(Reportes900, "Detalle de Nómina", "Detalle de Nómina", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 873 ", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes900, "Recibos", "Recibos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 86B ", My.Resources.Recibos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes900, "Amarre de Nómina", "Amarre de Nómina", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 16 ", My.Resources.Amarre_Nomina.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes900, "Netos a Pagar", "Netos a Pagar", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 05 ", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes900, "Nómina por Concepto", "Nómina por Concepto", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 09 ", My.Resources.Nomina_Conceptos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Acumulados holds an option of its own and also the Reportes915 item, so options and
            ' items can be siblings under one parent.
            Dim Acumulados As Integer = menuBo.CreateMenuItem(Nomina, "Acumulados nómina", "Acumulados nómina", "VeltaRix")
            menuBo.CreateMenuOption(Acumulados, "Consulta Acumulados", "Consulta Acumulados", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS AAH ", Nothing, "", "VeltaRix", "")
            Dim Reportes915 As Integer = menuBo.CreateMenuItem(Acumulados, "Reportes", "Reportes", "VeltaRix")

            ' The four accumulated-report options all share the parent Reportes915.
            menuBo.CreateMenuOption(Reportes915, "Acum. por Concepto", "Acum. por Concepto", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 89AC ", My.Resources.Acumulado_Concepto.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes915, "Acumulado Fiscal", "Acumulado Fiscal", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 90 ", My.Resources.Acumulado_Fiscal.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes915, "Acum. x Trabajador", "Acum. x Trabajador", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 97 ", My.Resources.Acumulado_Trabajador.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes915, "Acum. General", "Acum. General", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 98 ", My.Resources.Acumulado_General.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            ' Finiquitos gets four child items: catalogue, processes, history and reports. Each
            ' returned id is kept so its options can be attached afterwards.
            Dim Finiquitos As Integer = menuBo.CreateMenuItem(Nomina, "Finiquitos", "Finiquitos", "VeltaRix")
            Dim CatalogoFiniq As Integer = menuBo.CreateMenuItem(Finiquitos, "Catalogo Finiquitos", "Catalogo Finiquitos", "VeltaRix")
            menuBo.CreateMenuOption(CatalogoFiniq, "Tipos de Finiquito", "Tipos de Finiquito", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 00 ", My.Resources.Tipos_Finiquitos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(CatalogoFiniq, "Causas Separacion", "Causas Separacion", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 01 ", My.Resources.Causas_Finiquitos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' Procesos Finiquitos is a sibling of Catalogo Finiquitos, because both pass
            ' Finiquitos as their parent.
            Dim ProcFiniq As Integer = menuBo.CreateMenuItem(Finiquitos, "Procesos Finiquitos", "Procesos Finiquitos", "VeltaRix")

            ' The argument string here has no trailing space, unlike most of its neighbours.
            menuBo.CreateMenuOption(ProcFiniq, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 02", My.Resources.Calculo_Finiquito.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")

            menuBo.CreateMenuOption(ProcFiniq, "Cierre de Finiquito", "Cierre de Finiquito", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 04 ", My.Resources.Cierre_Finiquito.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            menuBo.CreateMenuOption(ProcFiniq, "Finiquitos Masivos", "Finiquitos Masivos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 65 ", Nothing, "", "VeltaRix", "")

            ' Holds a single option for looking up past settlements.
            Dim HistoricoFiniq As Integer = menuBo.CreateMenuItem(Finiquitos, "Consulta Histórico", "Consulta Histórico", "VeltaRix")
            menuBo.CreateMenuOption(HistoricoFiniq, "Consulta Finiquito", "Consulta Finiquito", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 03 ", My.Resources.Consulta_Finiquito.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' The Reportes item for Finiquitos, separate from the Reportes items under Nómina.
            Dim Reportes920 As Integer = menuBo.CreateMenuItem(Finiquitos, "Reportes", "Reportes", "VeltaRix")
            menuBo.CreateMenuOption(Reportes920, "Netos Finiquitos", "Netos Finiquitos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 05A ", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Reportes920, "Nómina Finiquitos", "Nómina Finiquitos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 874", My.Resources.Nomina_Finiquitos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' Reuses the Nomina_Conceptos resource that the "Nómina por Concepto" option under
            ' Reportes900 also uses. The same image serves two options.
            menuBo.CreateMenuOption(Reportes920, "Nómina por Conceptos", "Nómina por Conceptos", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 9Z", My.Resources.Nomina_Conceptos.ConvertImageToByteArray(Imaging.ImageFormat.Png), "", "VeltaRix", "")
            ' Attached straight to Nomina, next to its items, instead of inside one of them.
            menuBo.CreateMenuOption(Nomina, "NomiExcel", "NomiExcel", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS 9W ", Nothing, "", "VeltaRix", "")
            ' The last child item of Nomina. Its two options end the Nómina subtree.
            Dim Fiscales As Integer = menuBo.CreateMenuItem(Nomina, "Fiscales", "Fiscales", "VeltaRix")
            menuBo.CreateMenuOption(Fiscales, "Sincronizar UUID", "Sincronizar UUID", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 995 ", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Fiscales, "Resumen Anual", "Resumen Anual", "EXE", $"{m_NorberiaEXE}",
                                           "&USR &PASS 997 ", Nothing, "", "VeltaRix", "")
            ' The caption "Importacón" and the description "Importación de Información" are
            ' different strings.
            Dim Importacion As Integer = menuBo.CreateMenuItem(0, "Importacón", "Importación de Información", "VeltaRix")
            menuBo.CreateMenuOption(Importacion, "Importación XML", "Importación XML", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS AAB", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Importacion, "Importación Acumulados ", "Importación Acumulados", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS AAE", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(Importacion, "Confronta XML vs Acumulados", "Confronta XML vs Acumulados", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS AAG", Nothing, "", "VeltaRix", "")


            'Reportes Excel
            Dim repexcel As Integer = menuBo.CreateMenuItem(0, "Reportes", "Reportes", "VeltaRix")
            ' REPORTE options pass a report name where EXE options put the path, then the id from
            ' repBO.GetId turned into a string where EXE options put the argument string. The code
            ' looked up ("NOMIEXCELRECIBO") is not the same text as the name passed before it.
            menuBo.CreateMenuOption(repexcel, "NOMIEXCEL RECIBO", "NOMIEXCEL RECIBO X CATALOGO NOMINA", "REPORTE", "NominaExcelRecibo", repBO.GetId("NOMIEXCELRECIBO").ToString(), Nothing, "", "VeltaRix", "")
            ' The name "NOMINASIMPORTADAS" and the lookup code "NOMIEXCELRECIBOSAT" are separate
            ' values, and each can be changed without touching the other.
            menuBo.CreateMenuOption(repexcel, "NOMIEXCEL RECIBO SAT", "NOMIEXCEL RECIBO X  CATALOGO SAT", "REPORTE", "NOMINASIMPORTADAS", repBO.GetId("NOMIEXCELRECIBOSAT").ToString(), Nothing, "", "VeltaRix", "")
            ' An EXE option sitting beside the two REPORTE options under the same top-level
            ' Reportes item.
            menuBo.CreateMenuOption(repexcel, "Recibos Nomina", "Recibos Nomina", "EXE", $"{m_NorberiaEXE}",
                                            "&USR &PASS AAI", Nothing, "", "VeltaRix", "")

            ' The Procesos item is created with an empty description, and the first option under
            ' it also has an empty description.
            Dim adminparam As Integer = menuBo.CreateMenuItem(0, "Procesos", "", "VeltaRix")


            ' These three pass m_NorberiaEXE directly, where the other options use $"{m_NorberiaEXE}".
            ' The screen codes here include "CHK_NORBERIA", so codes are free text and not limited
            ' to short values.
            menuBo.CreateMenuOption(adminparam, $"Verificación de tablas TMP", "", "EXE", m_NorberiaEXE, "&USR &PASS CHK_NORBERIA", Nothing, "", "VeltaRix", "")
            ' According to its description, this option deletes every Norberia record. It is placed
            ' under Procesos, apart from the everyday menus.
            menuBo.CreateMenuOption(adminparam, $"Limpiar Tablas NORBERIA", "Elimina todos los registro de Norberia", "EXE", m_NorberiaEXE, "&USR &PASS AAC", Nothing, "", "VeltaRix", "")
            ' The last of the three options that receive m_NorberiaEXE without string
            ' interpolation.
            menuBo.CreateMenuOption(adminparam, $"Activar Carga Inicial", "Carga Inicial de Importacion XML", "EXE", m_NorberiaEXE, "&USR &PASS AAD", Nothing, "", "VeltaRix", "")

            ' A child item of Procesos. Its single option uses the interpolated executable path,
            ' like the everyday menus.
            Dim empleado As Integer = menuBo.CreateMenuItem(adminparam, "Empleados", "Empleados", "VeltaRix")
            menuBo.CreateMenuOption(empleado, "Borrado Fisico", "Borrado Fisico", "EXE", $"{m_NorberiaEXE}", "&USR &PASS P20 ", Nothing, "", "VeltaRix", "")


            ' Respaldos holds two options, Respaldo and Bitacora, both under the same parent id.
            Dim respaldo As Integer = menuBo.CreateMenuItem(adminparam, "Respaldos", "Respaldos", "VeltaRix")
            menuBo.CreateMenuOption(respaldo, "Respaldo", "Respaldo", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 30R ", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(respaldo, "Bitacora", "Bitacora", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 20B ", Nothing, "", "VeltaRix", "")


            ' The variable controles holds a second item captioned Generales, this one under
            ' Procesos. It is separate from sGenerales under Configura.
            Dim controles As Integer = menuBo.CreateMenuItem(adminparam, "Generales", "Generales", "VeltaRix")
            menuBo.CreateMenuOption(controles, "Menú Opciones", "Menú Opciones", "EXE", $"{m_NorberiaEXE}", "&USR &PASS PRO01 ", Nothing, "", "VeltaRix", "")
            menuBo.CreateMenuOption(controles, "Desbloquear Usuario", "Desbloquear Usuario", "EXE", $"{m_NorberiaEXE}", "&USR &PASS P21 ", Nothing, "", "VeltaRix", "")
            ' The caption "Bitacora Operacion" and the description "Operacion Bitacora" use
            ' different word order. This is the last node created, so the tree ends here.
            menuBo.CreateMenuOption(controles, "Bitacora Operacion", "Operacion Bitacora", "EXE", $"{m_NorberiaEXE}", "&USR &PASS 83 ", Nothing, "", "VeltaRix", "")

        End Sub


    End Class
End Namespace
