' Turns a payroll XML file into receipt rows. CreateNominaObject loads the file into a DataSet and
' reads the payroll attributes into a NominaEntity, together with its deduction, overtime,
' disability and perception children. CreateRecibosBookDataSet then expands that entity into one
' header row per child item. Each row combines common data from FillRowInfo, the item's own
' fields, the comprobante identifiers from CreateComprobante and the class's Procesado value. When
' at least one row exists, a log record is saved first and the book dataset is updated after it;
' both methods report any failure by throwing a new plain Exception.
Imports System.Xml
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports MinetraDataServices
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_2
Imports NS = LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataAccessObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

Namespace BusinessLayer
    Partial Public Class CLS_ImportXml2ReciboBAL

#Region "Nomina"
        ''' <summary>
        ''' Returns a populated NominaEntity or throws, and never returns Nothing. Scalar fields
        ''' come from row 0 of their table, so only the first matching element in the file is read.
        ''' Child collections take every row of their inferred table. A field whose column is absent
        ''' keeps the entity's default value.
        ''' </summary>
        Private Function CreateNominaObject(ByVal FileName As String) As CFDLib.Entities.NominaEntity
            Try
                Dim Nomina As New CFDLib.Entities.NominaEntity
                ' Used only for GetIndexFromDataSet, whose result selects the table used for
                ' receiver fields such as Curp or NumEmpleado, and for the one issuer field.
                Dim ComprobanteBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL

                ' A null or empty path skips loading entirely and reaches the final Else branch,
                ' which throws.
                If Not String.IsNullOrEmpty(FileName) Then

                    Dim ds As New DataSet
                    ' ReadXml infers the schema: each element name becomes a table and its
                    ' attributes become columns. Repeated elements such as Deduccion therefore
                    ' become rows of one table, and an element that lacks an attribute a sibling
                    ' has gets DBNull in that column.
                    ds.ReadXml(FileName)

                    ' Without a Nomina table holding at least one row, the file is rejected with
                    ' an exception rather than returning an empty entity.
                    If ds IsNot Nothing AndAlso ds.Tables.Contains("Nomina") AndAlso ds.Tables("Nomina").Rows.Count > 0 Then

                        With Nomina
                            ' The table index is computed twice with the same arguments, once for
                            ' the column test and once for the read. If the column exists but row
                            ' 0 holds DBNull, CType throws InvalidCastException, which the outer
                            ' Catch rewraps.
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Antiguedad")).Columns.Contains("Antiguedad") Then
                                .Antiguedad = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Antiguedad")).Rows(0)("Antiguedad"), Integer)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Banco")).Columns.Contains("Banco") Then
                                .Banco = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Banco")).Rows(0)("Banco"), String)
                            End If
                            ' Clabe and the payment dates and paid days below are read from the
                            ' Nomina table itself, not through the receiver lookup.
                            If ds.Tables("Nomina").Columns.Contains("Clabe") Then
                                .Clabe = CType(ds.Tables("Nomina").Rows(0)("Clabe"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Curp")).Columns.Contains("Curp") Then
                                .Curp = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Curp")).Rows(0)("Curp"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Departamento")).Columns.Contains("Departamento") Then
                                .Departamento = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Departamento")).Rows(0)("Departamento"), String)
                            End If
                            If ds.Tables("Nomina").Columns.Contains("FechaFinalPago") Then
                                .FechaFinalPago = CType(ds.Tables("Nomina").Rows(0)("FechaFinalPago"), Date)
                            End If
                            If ds.Tables("Nomina").Columns.Contains("FechaInicialPago") Then
                                .FechaInicialPago = CType(ds.Tables("Nomina").Rows(0)("FechaInicialPago"), Date)
                            End If
                            If ds.Tables("Nomina").Columns.Contains("FechaPago") Then
                                .FechaPago = CType(ds.Tables("Nomina").Rows(0)("FechaPago"), Date)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "FechaInicioRelLaboral")).Columns.Contains("FechaInicioRelLaboral") Then
                                .FechaInicioRelLaboral = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "FechaInicioRelLaboral")).Rows(0)("FechaInicioRelLaboral"), Date)
                            Else
                                ' Falls back to FechaPago, so FechaPago has to be read earlier in
                                ' this block; if the Nomina table also lacks FechaPago, the
                                ' entity's default date is copied.
                                .FechaInicioRelLaboral = .FechaPago
                            End If
                            If ds.Tables("Nomina").Columns.Contains("NumDiasPagados") Then
                                .NumDiasPagados = CType(ds.Tables("Nomina").Rows(0)("NumDiasPagados"), Decimal)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "NumEmpleado")).Columns.Contains("NumEmpleado") Then
                                .NumEmpleado = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "NumEmpleado")).Rows(0)("NumEmpleado"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "NumSeguridadSocial")).Columns.Contains("NumSeguridadSocial") Then
                                .NumSeguridadSocial = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "NumSeguridadSocial")).Rows(0)("NumSeguridadSocial"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "PeriodicidadPago")).Columns.Contains("PeriodicidadPago") Then
                                .PeriodicidadPago = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "PeriodicidadPago")).Rows(0)("PeriodicidadPago"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Puesto")).Columns.Contains("Puesto") Then
                                .Puesto = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "Puesto")).Rows(0)("Puesto"), String)
                            End If
                            ' The only field looked up under Emisor instead of Receptor.
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Emisor", "RegistroPatronal")).Columns.Contains("RegistroPatronal") Then
                                .RegistroPatronal = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Emisor", "RegistroPatronal")).Rows(0)("RegistroPatronal"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "RiesgoPuesto")).Columns.Contains("RiesgoPuesto") Then
                                .RiesgoPuesto = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "RiesgoPuesto")).Rows(0)("RiesgoPuesto"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "SalarioBaseCotApor")).Columns.Contains("SalarioBaseCotApor") Then
                                ' The source column is SalarioBaseCotApor; the entity property
                                ' spelling differs and is used as it stands.
                                .SalarioBaseCotApoor = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "SalarioBaseCotApor")).Rows(0)("SalarioBaseCotApor"), Decimal)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "SalarioDiarioIntegrado")).Columns.Contains("SalarioDiarioIntegrado") Then
                                .SalarioDiarioIntegrado = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "SalarioDiarioIntegrado")).Rows(0)("SalarioDiarioIntegrado"), Decimal)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "TipoContrato")).Columns.Contains("TipoContrato") Then
                                .TipoContrato = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "TipoContrato")).Rows(0)("TipoContrato"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "TipoJornada")).Columns.Contains("TipoJornada") Then
                                .TipoJornada = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "TipoJornada")).Rows(0)("TipoJornada"), String)
                            End If
                            If ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "TipoRegimen")).Columns.Contains("TipoRegimen") Then
                                .TipoRegimen = CType(ds.Tables(ComprobanteBAL.GetIndexFromDataSet(ds, "Receptor", "TipoRegimen")).Rows(0)("TipoRegimen"), Integer)
                            End If
                            'DEDUCCIONES
                            If ds.Tables.Contains("Deducciones") AndAlso ds.Tables("Deducciones").Rows.Count > 0 Then
                                ' The container is created only when a Deducciones table has a
                                ' row, and its totals come from that row 0.
                                .DeduccionesEntity = New CFDLib.Entities.DeduccionesEntity
                                If ds.Tables("Deducciones").Columns.Contains("TotalExento") Then
                                    .DeduccionesEntity.TotalExento = CType(ds.Tables("Deducciones").Rows(0)("TotalExento"), Decimal)
                                End If
                                If ds.Tables("Deducciones").Columns.Contains("TotalGravado") Then
                                    .DeduccionesEntity.TotalGravado = CType(ds.Tables("Deducciones").Rows(0)("TotalGravado"), Decimal)
                                End If

                                ' Once a Deducciones element is present, Deduccion rows are
                                ' mandatory: a file with totals but no items fails the whole
                                ' import through the throw below.
                                If ds.Tables.Contains("Deduccion") AndAlso ds.Tables("Deduccion").Rows.Count > 0 Then
                                    .DeduccionesEntity.DeduccionEntity = New List(Of CFDLib.Entities.DeduccionEntity)

                                    ' Every Deduccion row in the file becomes one DeduccionEntity
                                    ' in table order; for example, three Deduccion elements give a
                                    ' list of three.
                                    For Each item As DataRow In ds.Tables("Deduccion").Rows
                                        Dim Deduccion As New CFDLib.Entities.DeduccionEntity
                                        If ds.Tables("Deduccion").Columns.Contains("Clave") Then
                                            Deduccion.Clave = CType(item("Clave"), String)
                                        End If
                                        If ds.Tables("Deduccion").Columns.Contains("Concepto") Then
                                            Deduccion.Concepto = CType(item("Concepto"), String)
                                        End If
                                        If ds.Tables("Deduccion").Columns.Contains("ImporteExento") Then
                                            Deduccion.ImporteExento = CType(item("ImporteExento"), Decimal)
                                        End If
                                        If ds.Tables("Deduccion").Columns.Contains("ImporteGravado") Then
                                            Deduccion.ImporteGravado = CType(item("ImporteGravado"), Decimal)
                                        End If
                                        If ds.Tables("Deduccion").Columns.Contains("TipoDeduccion") Then
                                            Deduccion.TipoDeduccion = CType(item("TipoDeduccion"), String)
                                        End If

                                        .DeduccionesEntity.DeduccionEntity.Add(Deduccion)
                                    Next
                                Else
                                    ' The message says the file has no deduction node; the outer
                                    ' Catch then appends the stack trace to it.
                                    Throw New Exception("Este archivo no tiene nodo deduccion.")
                                End If

                            End If
                            'HORAS EXTRA
                            If ds.Tables.Contains("HorasExtras") AndAlso ds.Tables.Contains("HorasExtra") AndAlso ds.Tables("HorasExtra").Rows.Count > 0 Then
                                ' Overtime needs both the HorasExtras container table and the
                                ' HorasExtra item table with rows. If either is missing, the
                                ' property is left untouched and no error is raised.
                                .HorasExtraEntity = New List(Of CFDLib.Entities.HoraExtraEntity)
                                For Each item As DataRow In ds.Tables("HorasExtra").Rows
                                    Dim HorasExtra As New CFDLib.Entities.HoraExtraEntity
                                    If ds.Tables("HorasExtra").Columns.Contains("Dias") Then
                                        HorasExtra.Dias = CType(item("Dias"), Integer)
                                    End If
                                    If ds.Tables("HorasExtra").Columns.Contains("HorasExtra") Then
                                        ' This column shares its name with its table, so the
                                        ' attribute on the HorasExtra element is what is read
                                        ' here.
                                        HorasExtra.HorasExtra = CType(item("HorasExtra"), Integer)
                                    End If
                                    If ds.Tables("HorasExtra").Columns.Contains("ImportePagado") Then
                                        HorasExtra.ImportePagado = CType(item("ImportePagado"), Decimal)
                                    End If
                                    If ds.Tables("HorasExtra").Columns.Contains("TipoHoras") Then
                                        HorasExtra.TipoHoras = CType(item("TipoHoras"), String)
                                    End If
                                    .HorasExtraEntity.Add(HorasExtra)
                                Next
                            End If
                            'INCAPACIDADES
                            If ds.Tables.Contains("Incapacidades") AndAlso ds.Tables.Contains("Incapacidad") AndAlso ds.Tables("Incapacidad").Rows.Count > 0 Then
                                ' Same rule as overtime: both tables must exist and the item table
                                ' must have rows, otherwise disabilities are skipped without an
                                ' error.
                                .IncapacidadEntity = New List(Of CFDLib.Entities.IncapacidadEntity)
                                For Each item As DataRow In ds.Tables("Incapacidad").Rows
                                    Dim Incapacidad As New CFDLib.Entities.IncapacidadEntity
                                    If ds.Tables("Incapacidad").Columns.Contains("Descuento") Then
                                        Incapacidad.Descuento = CType(item("Descuento"), Decimal)
                                    End If
                                    If ds.Tables("Incapacidad").Columns.Contains("DiasIncapacidad") Then
                                        Incapacidad.DiasIncapacidad = CType(item("DiasIncapacidad"), Decimal)
                                    End If
                                    If ds.Tables("Incapacidad").Columns.Contains("TipoIncapacidad") Then
                                        Incapacidad.TipoIncapacidad = CType(item("TipoIncapacidad"), Integer)
                                    End If
                                    .IncapacidadEntity.Add(Incapacidad)
                                Next
                            End If

                            'PERCEPCIONES
                            If ds.Tables.Contains("Percepciones") AndAlso ds.Tables.Contains("Percepcion") AndAlso ds.Tables("Percepcion").Rows.Count > 0 Then
                                ' Unlike deductions, Percepciones totals are read only when
                                ' Percepcion item rows also exist.
                                .PercepcionesEntity = New CFDLib.Entities.PercepcionesEntity

                                If ds.Tables("Percepciones").Columns.Contains("TotalExento") Then
                                    .PercepcionesEntity.TotalExento = CType(ds.Tables("Percepciones").Rows(0)("TotalExento"), Decimal)
                                End If
                                If ds.Tables("Percepciones").Columns.Contains("TotalGravado") Then
                                    .PercepcionesEntity.TotalGravado = CType(ds.Tables("Percepciones").Rows(0)("TotalGravado"), Decimal)
                                End If

                                For Each item As DataRow In ds.Tables("Percepcion").Rows
                                    Dim Percepcion As New CFDLib.Entities.PercepcionEntity
                                    If ds.Tables("Percepcion").Columns.Contains("Clave") Then
                                        Percepcion.Clave = CType(item("Clave"), String)
                                    End If
                                    If ds.Tables("Percepcion").Columns.Contains("Concepto") Then
                                        Percepcion.Concepto = CType(item("Concepto"), String)
                                    End If
                                    If ds.Tables("Percepcion").Columns.Contains("ImporteExento") Then
                                        Percepcion.ImporteExento = CType(item("ImporteExento"), Decimal)
                                    End If
                                    If ds.Tables("Percepcion").Columns.Contains("ImporteGravado") Then
                                        Percepcion.ImporteGravado = CType(item("ImporteGravado"), Decimal)
                                    End If
                                    If ds.Tables("Percepcion").Columns.Contains("TipoPercepcion") Then
                                        Percepcion.TipoPercepcion = CType(item("TipoPercepcion"), String)
                                    End If

                                    ' The list on the new PercepcionesEntity is not created here,
                                    ' so it comes from PercepcionesEntity itself.
                                    .PercepcionesEntity.PersepcionEntity.Add(Percepcion)
                                Next

                            End If

                        End With


                        ' Reached only when the file had a Nomina row and no deduction-node error
                        ' was raised.
                        Return Nomina

                    Else
                        ' The message says the file carries no data for the payroll complement.
                        Throw New Exception("El archivo no tiene informacion relacionada con el complemento Nomina.")
                    End If

                Else
                    ' The message says the XML path could not be accessed; it is raised only for a
                    ' null or empty FileName, not after a failed open.
                    Throw New Exception("No pude obtener acceso a la ruta del xml.")
                End If


            Catch ex As Exception
                ' Every failure, including those thrown above, is replaced by a plain Exception.
                ' Its message is the original message, a newline and the original stack trace; the
                ' original type is not kept.
                Throw New Exception(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        End Function

        ''' <summary>
        ''' Writes one header row per deduction, perception, overtime entry and disability, tagging
        ''' each with a TipoMovimiento letter. For example, 2 deductions, 4 perceptions and 1
        ''' overtime entry give 7 rows, all sharing one log id and the same comprobante ids. Nomina
        ''' itself is read without a Nothing check.
        ''' </summary>
        Private Sub CreateRecibosBookDataSet(ByVal Comprobante As Comprobante, ByVal Nomina As CFDLib.Entities.NominaEntity, ByVal FilePath As String)
            Try
                ' Its HeaderTable collects all rows, and its Update at the end persists them.
                Dim dataset As New CLS_BookDataset("eRecibos", "1>2")
                Dim infoBitacora As New CLS_BitacoraInfo
                Dim bitacoraBAL As New CLS_BitacoraBAL
                ' One log id is fetched up front and passed to every FillRowInfo call, so all rows
                ' of this import share it.
                Dim idBitacora = (New CLS_BitacoraBAL).GetNextIdBitacora
                ' CreateComprobante is called before any row is built, so it runs even when the
                ' payroll yields no rows. Its Id and ComprobanteBookId are written into every row.
                Dim infoComprobante As LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo = CType(CreateComprobante(Comprobante, FilePath), LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo)

                ' Skipped when the payroll has no deductions container or its list is empty.
                If Not Nomina.DeduccionesEntity Is Nothing AndAlso Nomina.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                    For Each item In Nomina.DeduccionesEntity.DeduccionEntity
                        Dim row As DataRow = dataset.HeaderTable.NewRow
                        ' Replaces the row assigned on the line before with the one FillRowInfo
                        ' returns for a fresh NewRow. The common columns come from FillRowInfo;
                        ' only the movement-specific columns are set below.
                        row = FillRowInfo(Comprobante, Nomina, dataset.HeaderTable.NewRow, idBitacora)
                        ' Deductions and perceptions share the TipoPercepcion_Deduccion, Concepto,
                        ' Clave and Importe columns, so this letter is what tells them apart.
                        row("TipoMovimiento") = "D"
                        row("TipoPercepcion_Deduccion") = item.TipoDeduccion
                        row("Concepto") = item.Concepto
                        row("Clave") = item.Clave
                        row("ImporteExento") = item.ImporteExento
                        row("ImporteGravado") = item.ImporteGravado
                        row("ComprobanteBookId") = infoComprobante.ComprobanteBookId
                        row("ComprobanteId") = infoComprobante.Id
                        ' Procesado is not set in this method, and every row of the import gets
                        ' the same value.
                        row("Procesado") = Me.Procesado
                        dataset.HeaderTable.Rows.Add(row)
                    Next
                End If

                ' Same pattern as deductions, with the letter P; the PersepcionEntity list is read
                ' without its own Nothing check.
                If Not Nomina.PercepcionesEntity Is Nothing AndAlso Nomina.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                    For Each item In Nomina.PercepcionesEntity.PersepcionEntity
                        Dim row As DataRow = dataset.HeaderTable.NewRow
                        row = FillRowInfo(Comprobante, Nomina, dataset.HeaderTable.NewRow, idBitacora)
                        row("TipoMovimiento") = "P"
                        row("TipoPercepcion_Deduccion") = item.TipoPercepcion
                        row("Concepto") = item.Concepto
                        row("Clave") = item.Clave
                        row("ImporteExento") = item.ImporteExento
                        row("ImporteGravado") = item.ImporteGravado
                        row("ComprobanteBookId") = infoComprobante.ComprobanteBookId
                        row("ComprobanteId") = infoComprobante.Id
                        row("Procesado") = Me.Procesado
                        dataset.HeaderTable.Rows.Add(row)
                    Next
                End If

                ' Overtime rows fill their own columns (days, hours, amount paid, hour type)
                ' instead of the concept and amount columns.
                If Not Nomina.HorasExtraEntity Is Nothing AndAlso Nomina.HorasExtraEntity.Count > 0 Then
                    For Each item In Nomina.HorasExtraEntity
                        Dim row As DataRow = dataset.HeaderTable.NewRow
                        row = FillRowInfo(Comprobante, Nomina, dataset.HeaderTable.NewRow, idBitacora)
                        row("TipoMovimiento") = "H"
                        row("DiasHorasExtra") = item.Dias
                        row("HorasExtra") = item.HorasExtra
                        row("ImportePagadoHorasExtra") = item.ImportePagado
                        row("TipoHorasExtra") = item.TipoHoras
                        row("ComprobanteBookId") = infoComprobante.ComprobanteBookId
                        row("ComprobanteId") = infoComprobante.Id
                        row("Procesado") = Me.Procesado
                        dataset.HeaderTable.Rows.Add(row)
                    Next
                End If

                If Not Nomina.IncapacidadEntity Is Nothing AndAlso Nomina.IncapacidadEntity.Count > 0 Then
                    For Each item In Nomina.IncapacidadEntity
                        Dim row As DataRow = dataset.HeaderTable.NewRow
                        row = FillRowInfo(Comprobante, Nomina, dataset.HeaderTable.NewRow, idBitacora)
                        ' Disability rows set only the discount, days and type columns; the other
                        ' movement columns stay as FillRowInfo returned them.
                        row("TipoMovimiento") = "I"
                        row("DescuentoIncapacidad") = item.Descuento
                        row("DiasIncapacidad") = item.DiasIncapacidad
                        row("TipoIncapacidad") = item.TipoIncapacidad
                        row("ComprobanteBookId") = infoComprobante.ComprobanteBookId
                        row("ComprobanteId") = infoComprobante.Id
                        row("Procesado") = Me.Procesado
                        dataset.HeaderTable.Rows.Add(row)
                    Next
                End If

                ' With no rows, nothing is persisted: neither the log record nor the dataset
                ' update happens. dataset is never Nothing here, so the row count decides.
                If Not dataset Is Nothing AndAlso dataset.HeaderTable.Rows.Count > 0 Then
                    Dim ReciboBAL As New CLS_ReciboBAL
                    With infoBitacora
                        .Completo = False
                        .Descripcion = "Importado"
                        ' Both dates are today's date without a time, meaning the import day and
                        ' not the payroll's FechaPago.
                        .FechaGeneracion = Now.Date
                        .FechaImportacion = Now.Date
                        .HasError = False
                        ' Keeps only the text after the last backslash and appends two spaces. For
                        ' example, "C:\in\rec.xml" gives "Importado-rec.xml  "; a path with no
                        ' backslash is used whole.
                        .NombreArchivo = "Importado-" & FilePath.Split("\"c).Last & "  "
                        ' Counts the array GetRFCs returns for the header rows; the same call is
                        ' repeated for NumRecinosGenerados, so both values come out equal.
                        .NumRecibos = ReciboBAL.GetRFCs(dataset.HeaderTable).Length
                        .NumRecinosGenerados = ReciboBAL.GetRFCs(dataset.HeaderTable).Length
                        ' Total rows across all four movement types; in the example above this is
                        ' 7.
                        .NumRegistros = dataset.HeaderTable.Rows.Count
                        ' Completo was set False at the start of this block and is overwritten
                        ' here, so the saved record is marked complete.
                        .Completo = True
                    End With
                    ' The log record is saved before the dataset is updated, so if Update throws,
                    ' the saved log record stays in place.
                    bitacoraBAL.Save(infoBitacora)
                    dataset.Update()
                End If

            Catch ex As Exception
                ' Only the message is kept; the stack trace and exception type from FillRowInfo,
                ' CreateComprobante, Save or Update are lost, unlike in CreateNominaObject, which
                ' appends the trace.
                Throw New Exception(ex.Message)
            End Try
        End Sub
#End Region

    End Class
End Namespace
