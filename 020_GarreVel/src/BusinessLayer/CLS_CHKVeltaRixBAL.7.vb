' Seeds the menu tree of the VeltaRix program through CLS_MENU. CreateMenuItem makes a branch and
' returns its id, and CreateMenuOption hangs a leaf entry under a given branch id. Leaves come in
' three kinds, chosen by the fourth argument. EXE entries launch the executable held in
' m_NorberiaEXE with an option code. BOOK entries carry an id that CLS_Book.GetId resolves from a
' book name. REPORTE entries carry a report id from CLS_ReportBAL.GetId, turned into text. Every
' id lookup and icon conversion runs inline as its call is built, and the shape of the tree is set
' only by which returned id each call receives as its parent.
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.Xml.Serialization
Imports ConsoftCore
Imports ConsoftData
Imports ConsoftLogic
Imports eFacturasCore.BusinessLayer
Imports ICSharpCode.SharpZipLib.Zip
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.EntityObjects
Imports LORVAVEX.Procnasa.FTP

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits CLS_AssemblyStructure

#Region ".......::::::::::VERIFICA PUNTOS DE MENU DE NORBERIA EN FORMA::::::::::......"

    ''' <summary>
    ''' Builds the VeltaRix menu tree from the top down. Each CreateMenuItem returns the id that
    ''' the calls after it pass as their parent, so an entry can only follow the line that creates
    ''' its parent. Nothing here catches exceptions, so a failing call ends the method and every
    ''' entry after it is left uncreated.
    ''' </summary>
    Private Sub VerifyNorberiaMenu()
        ' A criteria object for FindBy, holding program code "VeltaRix" with ParentId 0. That is
        ' the same parent value that _ModuleId gives the root branches below, so it names the
        ' level at which those branches are created.
        Dim _MenuInforBAL As New CLS_MenuInfo
        _MenuInforBAL.ProgramCode = "VeltaRix"
        _MenuInforBAL.ParentId = 0
        Dim _MenuBAL As New CLS_MENU
        Dim _Menu As List(Of CLS_MenuInfo) = _MenuBAL.FindBy(_MenuInforBAL)
        ' Only the two REPORTE entries under the root Reportes branch use this object. There,
        ' GetId turns a report name into the id that is stored as text.
        Dim _ReportBAL As New CLS_ReportBAL
        ' Every BOOK entry uses this object. Each GetId call resolves a book name at the moment
        ' its entry is built, so the ids are looked up again on each run of this method rather
        ' than written into the code.
        Dim _BookBAL As New CLS_Book
        Dim _SubSetBAL As New CLS_SubSet
        Dim _DefaultBAL As New CLS_IntegradorConfigBAL
        Dim _DefaultInfo As CLS_IntegradorConfigInfo = _DefaultBAL.GetEntityObject("eIntegradorEmployee")

        ' Parent value for the root level. Seven branches take it: Configuración, Admon. de
        ' Personal, Recursos Humanos, Nómina, the import branch, Reportes and Procesos. Every
        ' other branch hangs from an id returned by an earlier call.
        Dim _ModuleId As Integer = 0

        ' BUG ID:= <2D36EFF1-09EC-4316-AA95-1EFCE7D02D9A>
        ' Configuraciones
        Dim _Config As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Configuración", "Configuración", "VeltaRix")
        ' EXE entries take ten arguments: parent, label, description, kind, executable path,
        ' argument line, icon bytes or Nothing, "", program code and "". The argument line keeps
        ' the &USR &PASS tokens and ends with the option code the executable is launched with.
        ' That code is what tells apart the many entries that share one executable.
        ' String.Format("{0}", m_NorberiaEXE) yields an empty string when m_NorberiaEXE is Nothing.
        _MenuBAL.CreateMenuOption(_Config, "Configuración General", "Configuración General", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAA", Nothing, "", "VeltaRix", "")


        'Empresa
        Dim _Empresa = _MenuBAL.CreateMenuItem(_Config, "Empresa", "Empresa", "VeltaRix")
        ' Icons are built per call. CLS_Image.ConvertImageToByteArray encodes the resource image
        ' as PNG, and the bytes go in the seventh argument. Entries that pass Nothing there get no
        ' icon bytes.
        _MenuBAL.CreateMenuOption(_Empresa, "Grupo Empresarial", "Grupo Empresarial", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 76", CLS_Image.ConvertImageToByteArray(My.Resources.Grupos, ImageFormat.Png), "", "VeltaRix", "")
        ' Option codes are strings, not numbers, so leading zeros and letters are kept. For
        ' example, "00" and "01" under Catalogo Finiquitos are separate codes. No two EXE entries
        ' in this method share a code.
        _MenuBAL.CreateMenuOption(_Empresa, "Empresa", "Empresa", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 56", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Registro Patronal", "Registro Patronal", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 57", CLS_Image.ConvertImageToByteArray(My.Resources.Registro_Patronal, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Sucursales", "Sucursales", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 58", CLS_Image.ConvertImageToByteArray(My.Resources.Sucursal, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Centros de Costo", "Centros de Costo", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 60", CLS_Image.ConvertImageToByteArray(My.Resources.Centro_Costo, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Divisiones", "Divisiones", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 78", CLS_Image.ConvertImageToByteArray(My.Resources.Divisiones, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Tipos de Integracion", "Tipos de Integracion", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 53", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Integracion, ImageFormat.Png), "", "VeltaRix", "")
        ' Departamentos is a branch inside Empresa, three levels below the root (Configuración >
        ' Empresa > Departamentos). Its two entries must come after it because they take
        ' _Departamento as their parent.
        Dim _Departamento As Integer = _MenuBAL.CreateMenuItem(_Empresa, "Departamentos", "Departamentos", "VeltaRix")
        _MenuBAL.CreateMenuOption(_Departamento, "Categorias", "Categorias", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 88", Nothing, "", "VeltaRix", "")
        ' This entry has the same label as its branch. The two stay distinct because the branch
        ' comes from CreateMenuItem and this entry from CreateMenuOption under the branch's id.
        _MenuBAL.CreateMenuOption(_Departamento, "Departamentos", "Departamentos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 61", CLS_Image.ConvertImageToByteArray(My.Resources.Departamentos, ImageFormat.Png), "", "VeltaRix", "")
        ' BUG ID:<2D36EFF1-09EC-4316-AA95-1EFCE7D02D9A>
        Dim _Puestos = _MenuBAL.CreateMenuItem(_Empresa, "Puestos", "Puestos", "VeltaRix")
        ' Puestos takes _Empresa as its parent, so it sits beside Departamentos, not inside it.
        _MenuBAL.CreateMenuOption(_Puestos, "Puestos Unicos", "Puestos Unicos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 89", CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Puestos, "Catalogo Puestos", "Catalogo Puestos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 62", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Puestos, "Grupo Puestos", "Grupo Puestos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 87", Nothing, "", "VeltaRix", "")


        ' These three entries go back to _Empresa as parent after the Puestos block. In the tree
        ' they are siblings of Grupo Empresarial, not children of Puestos, because the parent
        ' argument places them.
        _MenuBAL.CreateMenuOption(_Empresa, "Frecuencias de Pago", "Frecuencias de Pago", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 52", CLS_Image.ConvertImageToByteArray(My.Resources.Frecuencia_Pago, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Conf. Datos Extras", "Conf. Datos Extras", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 13", CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Extras, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Empresa, "Parametros", "Parametros", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 59", CLS_Image.ConvertImageToByteArray(My.Resources.Parametros, ImageFormat.Png), "", "VeltaRix", "")

        'Generales
        Dim _Generales As Integer = _MenuBAL.CreateMenuItem(_Config, "Generales", "Generales", "VeltaRix")
        ' Generales hangs from _Config and mixes EXE entries and BOOK entries under one branch.
        _MenuBAL.CreateMenuOption(_Generales, "Entidad Federativa", "Entidad Federativa", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 72", CLS_Image.ConvertImageToByteArray(My.Resources.Entidad_Federativa, ImageFormat.Png), "", "VeltaRix", "")
        ' BOOK entries take nine arguments. The book id from GetId stands where EXE entries put
        ' the executable path and argument line, followed by the icon bytes, "", the program code
        ' and "".
        _MenuBAL.CreateMenuOption(_Generales, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK", _BookBAL.GetId("Tipo de Incapacidad"), CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Incapacidad, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Generales, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK", _BookBAL.GetId("Tipo de Movimiento"), CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Movimientos, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Generales, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 66", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Ausentismos, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Generales, "Tipo de Bajas", "Tipo de Bajas", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 68", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Baja, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Generales, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 67", CLS_Image.ConvertImageToByteArray(My.Resources.Cambio_Puesto, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Generales, "Clasificacion Baja", "Clasificacion Baja", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 69", CLS_Image.ConvertImageToByteArray(My.Resources.Clasificacion_Baja, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Generales, "Bancos", "Bancos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 70", CLS_Image.ConvertImageToByteArray(My.Resources.Bancos, ImageFormat.Png), "", "VeltaRix", "")


        ' NOMINA
        Dim _Nomina As Integer = _MenuBAL.CreateMenuItem(_Config, "Nomina", "Nomina", "VeltaRix")
        ' Both Nomina tables are BOOK entries with no icon bytes. This _Nomina is the Nomina
        ' branch inside Configuración, separate from the root-level Nómina branch held in
        ' _Nomina1.
        _MenuBAL.CreateMenuOption(_Nomina, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK", _BookBAL.GetId("Tablas Art. 113 y 115"), Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Nomina, "Tablas Art 114", "Tablas Art 114", "BOOK", _BookBAL.GetId("Tabla Art. 114"), Nothing, "", "VeltaRix", "")

        'Catalogo Conceptos
        _MenuBAL.CreateMenuOption(_Nomina, "Catálogo Conceptos", "Catálogo Conceptos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 51", CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Conceptos, ImageFormat.Png), "", "VeltaRix", "")

        'MELRETIX
        Dim _MELRETIX As Integer = _MenuBAL.CreateMenuItem(_Nomina, "Informativas MELRETIX", "Informativas MELRETIX", "VeltaRix")
        ' Informativas MELRETIX sits under the Configuración > Nomina branch, so its two entries
        ' are four levels deep: Configuración > Nomina > Informativas MELRETIX > entry.
        _MenuBAL.CreateMenuOption(_MELRETIX, "Secciones", "Secciones", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 92", CLS_Image.ConvertImageToByteArray(My.Resources.Secciones_MELRETIX, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_MELRETIX, "Conf. Declaracion", "Conf. Declaracion", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 93", CLS_Image.ConvertImageToByteArray(My.Resources.Conf_Declaracion, ImageFormat.Png), "", "VeltaRix", "")

        'Reportes Generales
        Dim _Reportes As Integer = _MenuBAL.CreateMenuItem(_Config, "Reportes", "Reportes", "VeltaRix")
        ' Codes need not be decimal digits. "9F" here, and "9Z" and "9W" further down, are stored
        ' exactly as written.
        _MenuBAL.CreateMenuOption(_Reportes, "Catálogos Generales", "Catálogo Generales", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 9F", CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Generales, ImageFormat.Png), "", "VeltaRix", "")

        'Seguro Social
        Dim _Seguro As Integer = _MenuBAL.CreateMenuItem(_Config, "Seguro Social", "Seguro Social", "VeltaRix")
        ' Salarios Minimos hangs directly from Seguro Social, while the cuota factors and UMA get
        ' their own sub-branches of it below. The book name is passed in lower case, as written.
        _MenuBAL.CreateMenuOption(_Seguro, "Salarios Minimos", "Salarios Minimos", "BOOK", _BookBAL.GetId("historial de minimos"), CLS_Image.ConvertImageToByteArray(My.Resources.Salarios_Minimos, ImageFormat.Png), "", "VeltaRix", "")

        ' CUOTAS
        Dim _Cuotas As Integer = _MenuBAL.CreateMenuItem(_Seguro, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "VeltaRix")
        ' Both cuota entries are BOOK entries resolved by name. "cuotas imss" is in lower case and
        ' "INPC y Recargos" in mixed case, and each goes to GetId unchanged.
        _MenuBAL.CreateMenuOption(_Cuotas, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK", _BookBAL.GetId("cuotas imss"), CLS_Image.ConvertImageToByteArray(My.Resources.Porcentaje_Pagos, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Cuotas, "INPC y Recargos", "INPC y Recargos", "BOOK", _BookBAL.GetId("INPC y Recargos"), CLS_Image.ConvertImageToByteArray(My.Resources.INPC_Recargos, ImageFormat.Png), "", "VeltaRix", "")

        'UMA
        Dim _UMA As Integer = _MenuBAL.CreateMenuItem(_Seguro, "UMA", "UMA", "VeltaRix")
        ' UMA is a branch of Seguro Social that holds a single EXE entry rather than a BOOK entry.
        _MenuBAL.CreateMenuOption(_UMA, "Registro del UMA", "Registro del UMA", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 84", CLS_Image.ConvertImageToByteArray(My.Resources.UMA, ImageFormat.Png), "", "VeltaRix", "")

        ' PERFILES
        Dim _Perfiles As Integer = _MenuBAL.CreateMenuItem(_Config, "Perfiles", "Perfiles", "VeltaRix")
        ' Perfiles closes the Configuración subtree. From here on, the root branches take
        ' _ModuleId again as their parent.
        _MenuBAL.CreateMenuOption(_Perfiles, "Configurar", "Configurar", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 63", CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Configura, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Perfiles, "Asignar", "Asignar", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 64", CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Asigna, ImageFormat.Png), "", "VeltaRix", "")


        ' ADMINISTRACION DE PERSONAL
        Dim _AdmonPer As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Admon. de Personal", "Admon. de Personal", "VeltaRix")
        ' The argument line ends with a space after the code ("ABC "). Strings are stored as
        ' written, so this trailing space is part of the value, as it is for most entries from
        ' here down.
        _MenuBAL.CreateMenuOption(_AdmonPer, "ABC Trabajadores", "ABC Trabajadores", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS ABC ", CLS_Image.ConvertImageToByteArray(My.Resources.ABC_Trabajadores, ImageFormat.Png), "", "VeltaRix", "")

        'Reportes
        Dim _RepAdmonPer As Integer = _MenuBAL.CreateMenuItem(_AdmonPer, "Reportes", "Reportes", "VeltaRix")
        ' This Reportes branch is a child of Admon. de Personal. The same label repeats under
        ' Configuración, Recursos Humanos, Cálculo de Nómina, Acumulados nómina, Finiquitos and
        ' the root, and each one has its own id from its own CreateMenuItem call.
        _MenuBAL.CreateMenuOption(_RepAdmonPer, "Datos C. Infonavit", "Datos C. Infonavit", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 10", CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Infonavit, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepAdmonPer, "Movimientos Grales.", "Movimientos Grales.", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 20", CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Grales, ImageFormat.Png), "", "VeltaRix", "")

        'RECURSOS HUMANOS
        Dim _RecursosHumanos As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Recursos Humanos", "Recursos Humanos", "VeltaRix")
        ' Recursos Humanos gets no entries of its own. Only its Reportes and Contratos
        ' sub-branches carry entries.
        Dim _RepRecursosHumanos As Integer = _MenuBAL.CreateMenuItem(_RecursosHumanos, "Reportes", "Reportes", "VeltaRix")
        _MenuBAL.CreateMenuOption(_RepRecursosHumanos, "Relación Empleados", "Relación Empleado", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 40", CLS_Image.ConvertImageToByteArray(My.Resources.Relacion_Empleados, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepRecursosHumanos, "Aniversarios", "Aniversarios", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 50", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepRecursosHumanos, "Datos Generales", "Datos Generales", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS NR16", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepRecursosHumanos, "Material Resguardado", "Material Resguardado", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 17A", CLS_Image.ConvertImageToByteArray(My.Resources.Material_Resguardo, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepRecursosHumanos, "Hist. de Promociones", "Hist. de Promocioneso", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 60HI ", CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Promociones, ImageFormat.Png), "", "VeltaRix", "")

        'Contratos
        Dim _Contrato As Integer = _MenuBAL.CreateMenuItem(_RecursosHumanos, "Contratos", "Contratos", "VeltaRix")
        ' Contratos is created after the Reportes entries but also takes _RecursosHumanos as
        ' parent, so it is a sibling of that Reportes branch.
        _MenuBAL.CreateMenuOption(_Contrato, "Tipos de Documentos", "Tipos de Documentos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 54 ", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Documentos, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Contrato, "Documentos Varios", "Documentos Varios", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 55 ", CLS_Image.ConvertImageToByteArray(My.Resources.Documentos_Varios, ImageFormat.Png), "", "VeltaRix", "")


        'NOMINA
        Dim _Nomina1 As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Nómina", "Nómina", "VeltaRix")
        ' The parent here is _Nomina1, the root-level Nómina branch, not the Configuración >
        ' Nomina branch in _Nomina. Passing _Nomina instead would move the whole payroll
        ' calculation subtree under Configuración.
        Dim _CalcNomina As Integer = _MenuBAL.CreateMenuItem(_Nomina1, "Cálculo de Nómina", "Cálculo de Nómina", "VeltaRix")
        Dim _RepNomina = _MenuBAL.CreateMenuItem(_CalcNomina, "Reportes", "Reportes", "VeltaRix")
        ' Reports for the payroll calculation sit three levels under the root: Nómina > Cálculo de
        ' Nómina > Reportes.
        _MenuBAL.CreateMenuOption(_RepNomina, "Detalle de Nómina", "Detalle de Nómina", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 873 ", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepNomina, "Recibos", "Recibos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 86B ", CLS_Image.ConvertImageToByteArray(My.Resources.Recibos, ImageFormat.Png), "", "VeltaRix", "")
        ' "16 " here and "NR16" under Recursos Humanos are different strings, even though they
        ' share the digits 16.
        _MenuBAL.CreateMenuOption(_RepNomina, "Amarre de Nómina", "Amarre de Nómina", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 16 ", CLS_Image.ConvertImageToByteArray(My.Resources.Amarre_Nomina, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepNomina, "Netos a Pagar", "Netos a Pagar", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 05 ", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepNomina, "Nómina por Concepto", "Nómina por Concepto", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 09 ", CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, ImageFormat.Png), "", "VeltaRix", "")

        'Acumulados
        Dim _Acumulados As Integer = _MenuBAL.CreateMenuItem(_Nomina1, "Acumulados nómina", "Acumulados nómina", "VeltaRix")
        ' Consulta Acumulados hangs directly from Acumulados nómina, while the four accumulated
        ' reports go one level deeper, into its Reportes branch.
        _MenuBAL.CreateMenuOption(_Acumulados, "Consulta Acumulados", "Consulta Acumulados", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAH ", Nothing, "", "VeltaRix", "")
        'Acumulados reportes
        Dim _RepAcum As Integer = _MenuBAL.CreateMenuItem(_Acumulados, "Reportes", "Reportes", "VeltaRix")
        _MenuBAL.CreateMenuOption(_RepAcum, "Acum. por Concepto", "Acum. por Concepto", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 89AC ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Concepto, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepAcum, "Acumulado Fiscal", "Acumulado Fiscal", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 90 ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Fiscal, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepAcum, "Acum. x Trabajador", "Acum. x Trabajador", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 97 ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepAcum, "Acum. General", "Acum. General", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 98 ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_General, ImageFormat.Png), "", "VeltaRix", "")


        'FINIQUITOS
        Dim _Finiquito As Integer = _MenuBAL.CreateMenuItem(_Nomina1, "Finiquitos", "Finiquitos", "VeltaRix")
        ' Catalogo Finiquitos, Procesos Finiquitos, Consulta Histórico and Reportes are four
        ' sibling branches under Finiquitos. Each is created before the entries that take its id.
        Dim _CatFini As Integer = _MenuBAL.CreateMenuItem(_Finiquito, "Catalogo Finiquitos", "Catalogo Finiquitos", "VeltaRix")
        _MenuBAL.CreateMenuOption(_CatFini, "Tipos de Finiquito", "Tipos de Finiquito", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 00 ", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Finiquitos, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_CatFini, "Causas Separacion", "Causas Separacion", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 01 ", CLS_Image.ConvertImageToByteArray(My.Resources.Causas_Finiquitos, ImageFormat.Png), "", "VeltaRix", "")
        Dim _PCalcNomina As Integer = _MenuBAL.CreateMenuItem(_Finiquito, "Procesos Finiquitos", "Procesos Finiquitos", "VeltaRix")
        ' The code "02" has no trailing space, while the entries around it have one. Each string
        ' is stored exactly as given.
        _MenuBAL.CreateMenuOption(_PCalcNomina, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 02", CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Finiquito, ImageFormat.Png), "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_PCalcNomina, "Cierre de Finiquito", "Cierre de Finiquito", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 04 ", CLS_Image.ConvertImageToByteArray(My.Resources.Cierre_Finiquito, ImageFormat.Png), "", "VeltaRix", "")
        ' Finiquitos Masivos passes Nothing for its icon, unlike the other two process entries.
        _MenuBAL.CreateMenuOption(_PCalcNomina, "Finiquitos Masivos", "Finiquitos Masivos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 65 ", Nothing, "", "VeltaRix", "")

        'consulta historico
        Dim _HistFinq As Integer = _MenuBAL.CreateMenuItem(_Finiquito, "Consulta Histórico", "Consulta Histórico", "VeltaRix")
        _MenuBAL.CreateMenuOption(_HistFinq, "Consulta Finiquito", "Consulta Finiquito", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 03 ", CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Finiquito, ImageFormat.Png), "", "VeltaRix", "")

        'REPORTES de Finiquitos
        Dim _RepFini = _MenuBAL.CreateMenuItem(_Finiquito, "Reportes", "Reportes", "VeltaRix")
        ' "05A " differs from the "05 " of Netos a Pagar under Cálculo de Nómina only by its last
        ' letter, and each is a separate string.
        _MenuBAL.CreateMenuOption(_RepFini, "Netos Finiquitos", "Netos Finiquitos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 05A ", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_RepFini, "Nómina Finiquitos", "Nómina Finiquitos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 874", CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Finiquitos, ImageFormat.Png), "", "VeltaRix", "")
        ' This is the same Nomina_Conceptos resource used by Nómina por Concepto, and it is
        ' encoded to PNG again on this call.
        _MenuBAL.CreateMenuOption(_RepFini, "Nómina por Conceptos", "Nómina por Conceptos", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 9Z", CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, ImageFormat.Png), "", "VeltaRix", "")

        'NOMIEXCEL CONCEPTOS
        _MenuBAL.CreateMenuOption(_Nomina1, "NomiExcel", "NomiExcel", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 9W ", Nothing, "", "VeltaRix", "")

        'FISCALES
        Dim _Fiscales As Integer = _MenuBAL.CreateMenuItem(_Nomina1, "Fiscales", "Fiscales", "VeltaRix")
        ' The Fiscales entries are EXE entries without icons. Their codes "995" and "997" are
        ' passed as text, like all the others.
        _MenuBAL.CreateMenuOption(_Fiscales, "Sincronizar UUID", "Sincronizar UUID", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 995 ", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Fiscales, "Resumen Anual", "Resumen Anual", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 997 ", Nothing, "", "VeltaRix", "")

        'NUEVO MENU DE IMPORTACION
        Dim _Import As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Importacón", "Importación de Información", "VeltaRix")
        ' The import branch's three entries have no trailing space after the code and no icon
        ' bytes.
        _MenuBAL.CreateMenuOption(_Import, "Importación XML", "Importación XML", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAB", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Import, "Importación Acumulados ", "Importación Acumulados", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAE", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Import, "Confronta XML vs Acumulados", "Confronta XML vs Acumulados", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAG", Nothing, "", "VeltaRix", "")

        'REPORTES DE NORBERIA
        Dim _Report As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Reportes", "Reportes", "VeltaRix")
        ' REPORTE entries take ten arguments. The fifth is a name string ("NominaExcelRecibo"
        ' here, "NOMINASIMPORTADAS" on the next line). The sixth is the report id from GetId
        ' converted with ToString, in the slot where EXE entries put the argument line.
        _MenuBAL.CreateMenuOption(_Report, "NOMIEXCEL RECIBO", "NOMIEXCEL RECIBO X CATALOGO NOMINA", "REPORTE", "NominaExcelRecibo", _ReportBAL.GetId("NOMIEXCELRECIBO").ToString, Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Report, "NOMIEXCEL RECIBO SAT", "NOMIEXCEL RECIBO X  CATALOGO SAT", "REPORTE", "NOMINASIMPORTADAS", _ReportBAL.GetId("NOMIEXCELRECIBOSAT").ToString, Nothing, "", "VeltaRix", "")
        ' Recibos Nomina sits in the same root Reportes branch but is an EXE entry, so a single
        ' branch can mix entry kinds.
        _MenuBAL.CreateMenuOption(_Report, "Recibos Nomina", "Recibos Nomina", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS AAI", Nothing, "", "VeltaRix", "")

        ' BARRA DE PROCESOS
        Dim _Process As Integer = _MenuBAL.CreateMenuItem(_ModuleId, "Procesos", "", "VeltaRix")
        ' These three entries pass m_NorberiaEXE directly rather than through String.Format("{0}",
        ' ...). The formatted form turns Nothing into an empty string, but the direct form passes
        ' Nothing through. The Procesos branch and this first entry also pass an empty
        ' description.
        _MenuBAL.CreateMenuOption(_Process, "Verificación de tablas TMP", "", "EXE", m_NorberiaEXE, "&USR &PASS CHK_NORBERIA", Nothing, "", "VeltaRix", "")
        ' Unlike the first Procesos entry, these two carry a description that differs from their
        ' label.
        _MenuBAL.CreateMenuOption(_Process, "Limpiar Tablas NORBERIA", "Elimina todos los registro de Norberia", "EXE", m_NorberiaEXE, "&USR &PASS AAC", Nothing, "", "VeltaRix", "")
        _MenuBAL.CreateMenuOption(_Process, "Activar Carga Inicial", "Carga Inicial de Importacion XML", "EXE", m_NorberiaEXE, "&USR &PASS AAD", Nothing, "", "VeltaRix", "")

        'BORRADO Fisico de EMPLEADOS
        Dim _EmpProcess As Integer = _MenuBAL.CreateMenuItem(_Process, "Empleados", "Empleados", "VeltaRix")
        ' Empleados is a sub-branch of Procesos and goes back to formatting m_NorberiaEXE. From
        ' here on, a Nothing path becomes an empty string, as it does in the other branches.
        _MenuBAL.CreateMenuOption(_EmpProcess, "Borrado Fisico", "Borrado Fisico", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS P20 ", Nothing, "", "VeltaRix", "")

        'Respaldo y Bitácora
        Dim _RespaldoBitKCA As Integer = _MenuBAL.CreateMenuItem(_Process, "Respaldos", "Respaldos", "VeltaRix")
        ' Respaldos holds two EXE entries with codes "30R " and "20B ". "20B" differs from the
        ' "20" of Movimientos Grales. only by its last letter.
        Dim _Bit_KCA_57 As Integer = _MenuBAL.CreateMenuOption(_RespaldoBitKCA, "Respaldo", "Respaldo", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 30R ", Nothing, "", "VeltaRix", "")
        Dim _Bit_KCA_20B As Integer = _MenuBAL.CreateMenuOption(_RespaldoBitKCA, "Bitacora", "Bitacora", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 20B ", Nothing, "", "VeltaRix", "")


        ' RESTAURACION DE VALORES DEFAULT
        Dim _Restaurar As Integer = _MenuBAL.CreateMenuItem(_Process, "Generales", "Generales", "VeltaRix")
        ' "Generales" is reused as a label here. This branch hangs from _Process and is separate
        ' from the Configuración > Generales branch held in _Generales.
        Dim _Defecto As Integer = _MenuBAL.CreateMenuOption(_Restaurar, "Menú Opciones", "Menú Opciones", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS PRO01 ", Nothing, "", "VeltaRix", "")
        Dim _unblock As Integer = _MenuBAL.CreateMenuOption(_Restaurar, "Desbloquear Usuario", "Desbloquear Usuario", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS P21 ", Nothing, "", "VeltaRix", "")
        ' All three Generales entries end their argument lines with a trailing space, like the
        ' Empleados and Respaldos entries in the Procesos subtree.
        Dim _Bitacora As Integer = _MenuBAL.CreateMenuOption(_Restaurar, "Bitacora Operacion", "Operacion Bitacora", "EXE", String.Format("{0}", m_NorberiaEXE), "&USR &PASS 83 ", Nothing, "", "VeltaRix", "")

    End Sub

#End Region

End Class
End Namespace
