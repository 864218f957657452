' Seeds the ribbon configuration with the menu tree for the 'Espirit' program code. There is one
' private routine per top-level section: Incidencias, Calculo de Nomina, Finiquitos, Seguro
' Social, Reloj Checador and Utilerias. Each routine reads the existing ribbon table through
' CLS_RibbonConfiguration and does nothing when its top-level row, matched by description and
' program code, is already present. Otherwise it inserts a three-level tree: a root item (ItemType
' 0, ParentId 0), one or more groups under it (ItemType 1), and under each group one item per
' named option (ItemType 2) that points at the option's row in the option-menu table. Ids flow
' downward from the return values of InsertParent, so each row must be inserted after its parent.
' An exception inside the Try ends the routine and is shown in a message box instead of being
' rethrown.
Imports System.Data.Common
Imports GarreVel.DataLayer

Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports Procnasa.Enumeraciones.Advertencias
Imports Procnasa.Enumeraciones.HorasExtra
Imports Procnasa.GeneralLogic
Imports Procnasa.TablasGenerales
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports ConsoftLogic
Imports ConsoftCore
Imports CFDLib
Imports eFacturasCore.Linq
Imports CFDlibSerializer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports System.ComponentModel
Imports System.ServiceModel
Imports CFDLib.Serialization
Imports eFacturasCore
Imports CFDNet = CFDLib.CFDv4
Imports CFDLib.CFDv4.CFDv4Types
Imports Procnasa.Enumeraciones.Catalogos
Imports ConsoftCore.GlobalCore
Imports ConsoftCore.Logica.Bases
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.ProcesosNomina
Imports DevExpress.Utils.Common

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Personalizacion de ribbon"

    ''' <summary>
    ''' Builds Incidencias &gt; Personal &gt; seven capture and attendance options. It is the only
    ''' routine here that confirms every option name exists in the option-menu table before its
    ''' first insert.
    ''' </summary>
    Private Sub VerifyEspirit_Incidencias_Ribbon()
        Dim menuIds, processIds As Integer
        Dim ribbonIncidenciasOptions As New List(Of String)
        Dim configuration As New CLS_RibbonConfiguration
        Dim itemInfo As CLS_RibbonConfigurationInfo
        ' The ribbon table is loaded before the Try, so an exception while loading it is not
        ' handled by this routine's Catch and reaches the caller instead.
        Dim tableSample = configuration.GetSimpleTable

        Try
            ' DataTable.Select filter where both conditions must hold. For example, a top-level
            ' 'Incidencias' row under some other program code does not stop this routine from
            ' creating the Espirit one.
            Dim resultsController As Array = tableSample.Select("Description = 'Incidencias' and ProgramCode = 'Espirit'")

            ' Only the top-level row is checked. Every option is looked up before anything is
            ' inserted, so a missing option leaves no partial group for later runs to skip.
            If resultsController.Length <= 0 Then

                ribbonIncidenciasOptions.Clear()

                ribbonIncidenciasOptions.Add("Captura Ausentismos")
                ribbonIncidenciasOptions.Add("Captura Incapacidade")
                ribbonIncidenciasOptions.Add("Captura Vacaciones")
                ribbonIncidenciasOptions.Add("Captura Hrs. Extra")
                ribbonIncidenciasOptions.Add("Ausentismos por Fecha")
                ribbonIncidenciasOptions.Add("Interface Reloj")
                ribbonIncidenciasOptions.Add("Lista de Asistencia")
                ' Option names are matched against the Opcion column of this table. Each name is
                ' interpolated verbatim between single quotes, so it must equal the stored text,
                ' accents and spacing included.
                Dim optionsMenu = configuration.GetOptionMenu()
                For Each [option] In ribbonIncidenciasOptions
                    ' The loop stops at the first name that is not found, so the message names
                    ' only that one even when several are absent.
                    If optionsMenu.Select($"Opcion = '{[option]}'").Length = 0 Then
                        Throw New Exception(String.Format("No existe la opcion '{0}'.", [option]))
                    End If
                Next

                ' Root row: ParentId 0 and ItemType 0 mark the top level, the same pair every
                ' routine here uses for its section.
                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Incidencias"
                    .ParentId = 0
                    .Order = 0
                    .ItemType = 0
                    .ProgramCode = "Espirit"
                End With
                ' InsertParent returns the id of the new row. That id becomes the ParentId of the
                ' group inserted next, so the group cannot be created before this call.
                menuIds = configuration.InsertParent(itemInfo)

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Personal"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                ' processIds now holds the Personal group's id and is the ParentId of every option
                ' row inserted by the loop below.
                processIds = configuration.InsertParent(itemInfo)

                ' Options are inserted in list order. Every row gets Order 0, so this code sets no
                ' explicit position among siblings.
                For Each [option] In ribbonIncidenciasOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    ' Every option was found above, so GetValue(0) has a row.
                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    ' Column 0 is taken as the option id and column 1 as its text. Both are
                    ' implicit conversions from Object, so a DBNull or a non-numeric id raises a
                    ' cast error that lands in the Catch.
                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        ' The stored description comes from the option-menu row, not from the list
                        ' entry, so the ribbon carries the table's text for the option.
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    ' Leaf rows go through InsertChild rather than InsertParent. Its result is not
                    ' kept because nothing is attached below an option.
                    configuration.InsertChild(itemInfo)

                Next

            End If

        Catch ex As Exception
            ' Errors are reported, not rethrown, so the caller carries on with its next step. The
            ' caption names the routine so the user can tell which section failed.
            MessageBox.Show(ex.Message, "VerifyEspirit_Incidencias_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Builds Calculo de Nomina with three groups in this order: Incidencias (five options),
    ''' Calculo (ten) and Procesos Especiales (three). All three hang from the same root id.
    ''' </summary>
    Private Sub VerifyEspirit_Nomina_Ribbon()
        Dim menuIds, processIds As Integer
        Dim ribbonNominaOptions As New List(Of String)
        Dim configuration As New CLS_RibbonConfiguration
        Dim itemInfo As CLS_RibbonConfigurationInfo
        Dim tableSample = configuration.GetSimpleTable

        Try
            Dim resultsController As Array = tableSample.Select("Description = 'Calculo de Nomina' and ProgramCode = 'Espirit'")

            If resultsController.Length <= 0 Then

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Calculo de Nomina"
                    .ParentId = 0
                    .Order = 0
                    .ItemType = 0
                    .ProgramCode = "Espirit"
                End With
                ' menuIds is set once here and stays fixed. It is the ParentId of all three groups
                ' below.
                menuIds = configuration.InsertParent(itemInfo)

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Incidencias"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                ' Each later group insert overwrites processIds. Because of that, each option loop
                ' must run right after its own group and before the next group is inserted.
                processIds = configuration.InsertParent(itemInfo)


                ribbonNominaOptions.Clear()

                ribbonNominaOptions.Add("Capturas x Concepto")
                ribbonNominaOptions.Add("Capturas x Empleado")
                ribbonNominaOptions.Add("Capturas Saldos")
                ribbonNominaOptions.Add("Carga Percep/Deduc")
                ribbonNominaOptions.Add("Carga Tiempo Extra")
                ' No existence pass is made in this routine. A name absent from the table makes
                ' Select return an empty array and GetValue(0) throw, and the Catch reports it
                ' after the root and group rows above have already been written.
                Dim optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonNominaOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    ' Only the first matching row is used. If several rows share the same Opcion
                    ' text, the rest are ignored.
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

                ' Second group. Its parent is menuIds, not processIds, which keeps all groups on
                ' the same level under the root.
                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Calculo"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                processIds = configuration.InsertParent(itemInfo)

                ribbonNominaOptions.Clear()

                ribbonNominaOptions.Add("Frecuencias de Pago")
                ribbonNominaOptions.Add("Cálculo General")
                ribbonNominaOptions.Add("Cálculo Individual")
                ribbonNominaOptions.Add("Detalle de Nómina")
                ribbonNominaOptions.Add("Recibos")
                ribbonNominaOptions.Add("Nomiexcel")
                ribbonNominaOptions.Add("Bancos Integral")
                ribbonNominaOptions.Add("Cierre de Nómina")
                ribbonNominaOptions.Add("Consulta Acumulados")
                ribbonNominaOptions.Add("Interfase Contable")
                ' The option table is read again before this group's lookups. The new read
                ' replaces the earlier one only for the loop that follows.
                optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonNominaOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

                ' Third group, again under menuIds. Its three options are attached to the id
                ' returned here.
                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Procesos Especiales"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                processIds = configuration.InsertParent(itemInfo)

                ribbonNominaOptions.Clear()

                ribbonNominaOptions.Add("Cáculo de PTU")
                ribbonNominaOptions.Add("Cálculo de Aguinaldo")
                ribbonNominaOptions.Add("Ajuste Anual de ISR")
                optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonNominaOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_Nomina_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Builds Finiquitos with a single group of five options under one root row.
    ''' </summary>
    Private Sub VerifyEspirit_Finiquitos_Ribbon()
        Dim menuIds, processIds As Integer
        Dim ribbonFiniquitosOptions As New List(Of String)
        Dim configuration As New CLS_RibbonConfiguration
        Dim itemInfo As CLS_RibbonConfigurationInfo
        Dim tableSample = configuration.GetSimpleTable

        Try
            Dim resultsController As Array = tableSample.Select("Description = 'Finiquitos' and ProgramCode = 'Espirit'")

            If resultsController.Length <= 0 Then

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Finiquitos"
                    .ParentId = 0
                    .Order = 0
                    .ItemType = 0
                    .ProgramCode = "Espirit"
                End With
                menuIds = configuration.InsertParent(itemInfo)

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    ' The root and its group both use the text 'Finiquitos'. The two rows differ
                    ' by ItemType 0 versus 1 and by ParentId, 0 versus the root's id.
                    .Descripcion = "Finiquitos"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                ' The id returned here is the parent for all five options in the loop below.
                processIds = configuration.InsertParent(itemInfo)

                ribbonFiniquitosOptions.Clear()

                ribbonFiniquitosOptions.Add("Tipos de Finiquito")
                ribbonFiniquitosOptions.Add("Cálculo de Finiquito")
                ribbonFiniquitosOptions.Add("Nómina Finiquitos")
                ribbonFiniquitosOptions.Add("Cierre de Finiquito")
                ribbonFiniquitosOptions.Add("Consulta Finiquito")
                Dim optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonFiniquitosOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    ' Array.GetValue(0) on an empty result throws IndexOutOfRangeException, which
                    ' the Catch below shows under this routine's name.
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_Finiquitos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Builds Seguro Social with three groups in this order: Seguro Social (seven options),
    ''' Interface IDSE (one) and Interface SUA (four).
    ''' </summary>
    Private Sub VerifyEspirit_SeguroSocial_Ribbon()
        Dim menuIds, processIds As Integer
        Dim ribbonSeguroOptions As New List(Of String)
        Dim configuration As New CLS_RibbonConfiguration
        Dim itemInfo As CLS_RibbonConfigurationInfo
        Dim tableSample = configuration.GetSimpleTable

        Try
            Dim resultsController As Array = tableSample.Select("Description = 'Seguro Social' and ProgramCode = 'Espirit'")

            If resultsController.Length <= 0 Then

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Seguro Social"
                    .ParentId = 0
                    .Order = 0
                    .ItemType = 0
                    .ProgramCode = "Espirit"
                End With
                ' All three groups below take this root id as their ParentId.
                menuIds = configuration.InsertParent(itemInfo)

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Seguro Social"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                ' processIds first holds the Seguro Social group's id. The seven options in the
                ' next loop hang from it.
                processIds = configuration.InsertParent(itemInfo)

                ribbonSeguroOptions.Clear()

                ribbonSeguroOptions.Add("Salarios Minimos")
                ribbonSeguroOptions.Add("Porcentajes de Pagos")
                ribbonSeguroOptions.Add("Registro del UMA")
                ribbonSeguroOptions.Add("Cálculo de Variables")
                ribbonSeguroOptions.Add("Liq. Mensual")
                ribbonSeguroOptions.Add("Liq. Bimestral")
                ribbonSeguroOptions.Add("Movimientos Masivos")
                Dim optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonSeguroOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

                ' Group texts such as this one are stored as written and never looked up. Only the
                ' option names in the list below must exist in the option-menu table.
                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Interface IDSE"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                processIds = configuration.InsertParent(itemInfo)

                ribbonSeguroOptions.Clear()

                ribbonSeguroOptions.Add("Interfase IDSE")
                optionsMenu = configuration.GetOptionMenu()

                ' The one-element list still goes through the same loop, so the lookup and insert
                ' steps match those of the other groups.
                For Each [option] In ribbonSeguroOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Interface SUA"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                ' processIds is overwritten again here. The IDSE option was inserted before this
                ' point, so it keeps the earlier group as its parent.
                processIds = configuration.InsertParent(itemInfo)

                ribbonSeguroOptions.Clear()

                ribbonSeguroOptions.Add("Alta de Trabajadores")
                ribbonSeguroOptions.Add("Movimientos")
                ribbonSeguroOptions.Add("Ausentismos")
                ribbonSeguroOptions.Add("Incapacidades")
                optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonSeguroOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_SeguroSocial_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Builds Reloj Checador with two groups, Generales and Registros, each holding three options.
    ''' </summary>
    Private Sub VerifyEspirit_RelojChecador_Ribbon()
        Dim menuIds, processIds As Integer
        Dim ribbonRelojOptions As New List(Of String)
        Dim configuration As New CLS_RibbonConfiguration
        Dim itemInfo As CLS_RibbonConfigurationInfo
        Dim tableSample = configuration.GetSimpleTable

        Try
            Dim resultsController As Array = tableSample.Select("Description = 'Reloj Checador' and ProgramCode = 'Espirit'")

            If resultsController.Length <= 0 Then

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Reloj Checador"
                    .ParentId = 0
                    .Order = 0
                    .ItemType = 0
                    .ProgramCode = "Espirit"
                End With
                ' Both groups below are attached to this root id.
                menuIds = configuration.InsertParent(itemInfo)

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Generales"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                ' The Generales group id is the parent of the shift, holiday and message options
                ' in the next loop.
                processIds = configuration.InsertParent(itemInfo)

                ribbonRelojOptions.Clear()

                ribbonRelojOptions.Add("Turnos y Horarios")
                ribbonRelojOptions.Add("Captura de Festivos")
                ribbonRelojOptions.Add("Mensajes Personales")
                Dim optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonRelojOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

                ' Second group under the same root. processIds is replaced only after the
                ' Generales loop has finished, so those options keep their own parent.
                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Registros"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                processIds = configuration.InsertParent(itemInfo)

                ribbonRelojOptions.Clear()

                ribbonRelojOptions.Add("Control Acceso")
                ribbonRelojOptions.Add("Checadas Diarias")
                ribbonRelojOptions.Add("Historial de Turnos")
                optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonRelojOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_RelojChecador_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Builds Utilerias with one group of three options. The existence check uses the root text
    ''' 'Utilerias'; the group text 'Utileria' plays no part in it.
    ''' </summary>
    Private Sub VerifyEspirit_Utileria_Ribbon()
        Dim menuIds, processIds As Integer
        Dim ribbonUtileriaOptions As New List(Of String)
        Dim configuration As New CLS_RibbonConfiguration
        Dim itemInfo As CLS_RibbonConfigurationInfo
        ' As in every routine here, this read happens outside the Try, so a failure loading the
        ' table propagates to the caller instead of showing a message box.
        Dim tableSample = configuration.GetSimpleTable

        Try
            Dim resultsController As Array = tableSample.Select("Description = 'Utilerias' and ProgramCode = 'Espirit'")

            If resultsController.Length <= 0 Then

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Utilerias"
                    .ParentId = 0
                    .Order = 0
                    .ItemType = 0
                    .ProgramCode = "Espirit"
                End With
                menuIds = configuration.InsertParent(itemInfo)

                itemInfo = New CLS_RibbonConfigurationInfo()
                With itemInfo
                    .Descripcion = "Utileria"
                    .ParentId = menuIds
                    .Order = 0
                    .ItemType = 1
                    .ProgramCode = "Espirit"
                End With
                processIds = configuration.InsertParent(itemInfo)

                ribbonUtileriaOptions.Clear()

                ribbonUtileriaOptions.Add("Respaldo")
                ribbonUtileriaOptions.Add("Bitacora")
                ribbonUtileriaOptions.Add("Desbloqueo Trabajador")
                Dim optionsMenu = configuration.GetOptionMenu()

                For Each [option] In ribbonUtileriaOptions
                    itemInfo = New CLS_RibbonConfigurationInfo()

                    Dim s = optionsMenu.Select($"Opcion = '{[option]}'")
                    Dim dr As DataRow = DirectCast(s.GetValue(0), DataRow)

                    Dim id As Integer = dr(0)
                    Dim descripcion As String = dr(1)

                    With itemInfo
                        .Descripcion = descripcion
                        .ItemType = 2
                        .MenuOptionId = id
                        .Order = 0
                        .ParentId = processIds
                        .ProgramCode = "Espirit"
                    End With

                    configuration.InsertChild(itemInfo)

                Next
            End If

        Catch ex As Exception
            ' The message is the exception text. For example, an index error appears when an
            ' option name has no row in the option-menu table, after the root and group rows were
            ' already inserted.
            MessageBox.Show(ex.Message, "VerifyEspirit_Utileria_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

End Class
End Namespace
