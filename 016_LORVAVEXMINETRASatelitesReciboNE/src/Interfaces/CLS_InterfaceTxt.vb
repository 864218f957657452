' Imports a pipe-delimited payroll receipt text file into a CLS_BookDataset and builds one
' HeaderTable row for each detail line. Each line is cleaned, split on "|" and dispatched on its
' first field. FE, FD, FO and GT lines collect group-level values into a Hashtable. DP, DD, DI and
' DH lines each create a row that FillRow stamps with those group values before the line's own
' fields are added, and FR clears the Hashtable to start the next group. Missing or invalid field
' values are appended to ErroMessage without stopping the import, while short lines and conversion
' failures throw. After the file is read, the rows and a log entry are saved, and persisting the
' dataset itself is left to a separate call to Save.
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina
Imports System.IO
Imports System.Text
Imports LORVAVEX.EVRERA.BusinessLayer

Namespace Interfaces

    ''' <summary>
    ''' ImportDocument and ValidateField share ErroMessage and RFC through instance fields, so every
    ''' message ValidateField writes names the RFC of the FE line read most recently.
    ''' </summary>
    Public Class CLS_InterfaceTxt
        ''' <summary>
        ''' Collects one message for each missing mandatory field or failed catalogue or length
        ''' check, each message ending in a newline. ImportDocument reads it only to set the log
        ''' entry's HasError flag, so the caller must read it to see the details. Nothing in this
        ''' class clears it.
        ''' </summary>
        Public Property ErroMessage As String = String.Empty

        ''' <summary>
        ''' Holds the RFC of the current group, taken from field 9 of each FE line. It is quoted in
        ''' every validation message and in the wrapped exception, so failures on lines before the
        ''' first FE show an empty RFC.
        ''' </summary>
        Private RFC As String = String.Empty
        Private NameFile As String = String.Empty
        Private ClaveNomina As String = String.Empty


        ''' <summary>
        ''' Reads the file at txtPath and replaces the ByRef BookDataSet with a newly built dataset.
        ''' The return value is always Nothing, so results reach the caller only through BookDataSet
        ''' and ErroMessage. Every exception is rewrapped with the line number, the current RFC and
        ''' the last record tag. This includes length failures from Validatelength and conversion
        ''' failures from CInt, CDate or the date parser.
        ''' </summary>
        Public Function ImportDocument(txtPath As String, ByRef BookDataSet As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset) As String
            ' Counts FE lines, so groups are numbered from 1 in file order in every message.
            Dim GroupCounter As Integer = 0
            ' Holds the tag of the most recent recognised line, which the Catch block reports as
            ' the failing record.
            Dim RegisterString As String = String.Empty
            ' Counts lines from 1 as they are read, matching line numbers in a text editor.
            Dim LineCounter As Integer = 0
            Try

                ' The Using block disposes the reader on every exit, including the early Return
                ' for a missing RFC and any thrown exception.
                Using sr As New StreamReader(txtPath, Encoding.Default)
                ' A new dataset is created for each import, so whatever the caller passed in is
                ' discarded.
                BookDataSet = New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eRecibos", "1>2")
                NameFile = txtPath.Split("\").Last
                ' This row is only a placeholder. Each detail line replaces it with its own NewRow
                ' before filling it.
                Dim FirstRow As DataRow = BookDataSet.HeaderTable.NewRow
                ' Stores group-level values keyed by HeaderTable column name. Hashtable.Add throws
                ' ArgumentException when the key already exists, so an FR line must separate
                ' groups. A second FE, FD, FO or GT line in the same group throws and aborts the
                ' import through the outer Catch.
                Dim GroupTable As New Hashtable
                Dim BitacoraBAL As New CLS_BitacoraBAL
                ' The log id is reserved before any row exists and written into every row's
                ' IdBitacora. After the loop, the same id is used to reload and flag this log
                ' entry.
                Dim BitacoraId As Integer = BitacoraBAL.GetNextIdBitacora

                ' Peek returns -1 at the end of the stream, so the loop reads through the last
                ' line. A blank line splits into a single empty tag, which matches no case and is
                ' skipped.
                While sr.Peek >= 0
                    Dim Split As String() = New String(0 To 0) {}
                    ' The line is cleaned before it is split, so the tag comparison below sees the
                    ' cleaned text rather than the raw file text.
                    Dim Line As String = CLS_RegEx.CleanDiacritics(sr.ReadLine(), "[&^_@|a-zA-Z0-9 ,./-]")

                    LineCounter += 1
                    Split = Line.Split("|")
                    If Not Split Is Nothing AndAlso Split.Length > 0 Then
                        ' Tags are compared case-sensitively, and unrecognised tags are skipped
                        ' without a message. Detail lines must come after the FE, FD, FO and GT
                        ' lines of their group, because FillRow copies whatever the Hashtable
                        ' holds at that moment.
                        Select Case Split(0)
                            Case "FE"
                                GroupCounter += 1
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    ' Reading Split(9) cannot go out of range, because
                                    ' Validatelength has already guaranteed at least 25 parts for
                                    ' FE.
                                    RFC = Split(9).Trim

                                    ' A missing RFC stops the whole import: the method returns
                                    ' before anything is logged, and BookDataSet keeps any rows
                                    ' built from earlier groups.
                                    If String.IsNullOrWhiteSpace(RFC) Then
                                        ErroMessage = "El bloque FE no contiene RFC."
                                        Return Nothing
                                    End If

                                    ' Serie and Sucursal are optional. When either is blank its
                                    ' key is absent, so FillRow reads Nothing for it.
                                    If IsValid(Split(1)) Then GroupTable.Add("Serie", Split(1).Trim)
                                    If IsValid(Split(2)) Then GroupTable.Add("Sucursal", Split(2).Trim)
                                    If IsValid(Split(3)) Then
                                        GroupTable.Add("Moneda", Split(3).Trim)
                                    Else
                                        ' A missing mandatory field only appends to ErroMessage.
                                        ' The group continues without that key, so its detail rows
                                        ' are still created.
                                        ErroMessage = String.Format("{0} (El campo Moneda del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    ' A blank exchange rate becomes the Integer 1; otherwise the
                                    ' trimmed text is stored, e.g. " 17.5 " becomes "17.5".
                                    GroupTable.Add("TipodeCambio", IIf(String.IsNullOrWhiteSpace(Split(4)), 1, Split(4).Trim))
                                    If IsValid(Split(5)) Then
                                        GroupTable.Add("NoControl", Split(5).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo No control del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(6)) Then
                                        GroupTable.Add("MetodoPago", Split(6).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Metodo de pago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(7)) Then
                                        GroupTable.Add("CondicionesDePago", Split(7).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Condiciones de pago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(8)) Then
                                        GroupTable.Add("FormaPago", Split(8).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Forma de Pago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    ' ValidateField returns Nothing when the trimmed RFC is not 13
                                    ' characters long. In that case the group still gets an RFC
                                    ' key, but with a null value, while the RFC field used in
                                    ' messages keeps the original text.
                                    GroupTable.Add("RFC", ValidateField(Split(9).Trim, "RFC"))

                                    If IsValid(Split(10)) Then
                                        GroupTable.Add("RazonSocial", Split(10).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Razon Social del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(11)) Then
                                        GroupTable.Add("Calle", Split(11).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Calle del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    If IsValid(Split(12)) Then GroupTable.Add("NoExterior", Split(12).Trim)
                                    ' A blank interior number is stored as DBNull, whereas
                                    ' Referencia and Localidad use an empty string.
                                    GroupTable.Add("NoInterior", IIf(String.IsNullOrWhiteSpace(Split(13)), DBNull.Value, Split(13).Trim))
                                    GroupTable.Add("Referencia", IIf(String.IsNullOrWhiteSpace(Split(14)), String.Empty, Split(14).Trim))

                                    If IsValid(Split(15)) Then
                                        GroupTable.Add("Colonia", Split(15).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Colonia del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    GroupTable.Add("Localidad", IIf(String.IsNullOrWhiteSpace(Split(16)), String.Empty, Split(16).Trim))
                                    ' Municipio is optional, and a blank value adds no message.
                                    If IsValid(Split(17)) Then
                                        GroupTable.Add("Municipio", Split(17).Trim)
                                    End If
                                    If IsValid(Split(18)) Then
                                        GroupTable.Add("Estado", Split(18).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Estado del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(19)) Then
                                        GroupTable.Add("Pais", Split(19).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Pais del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(20)) Then
                                        GroupTable.Add("CodigoPostal", Split(20).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Codigo postal del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    GroupTable.Add("Email", IIf(String.IsNullOrWhiteSpace(Split(21)), String.Empty, Split(21).Trim))

                                    If IsValid(Split(22)) Then
                                        ' Val reads the leading numeric part and always uses a
                                        ' period as the decimal separator, whatever the culture:
                                        ' "1500.50" gives 1500.5 and "12abc" gives 12. IVAImporte
                                        ' is kept as text here and converted by Val in FillRow
                                        ' instead.
                                        GroupTable.Add("Subtotal", Val(Split(22)))
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Subtotal del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(23)) Then
                                        GroupTable.Add("IVAImporte", Split(23).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo IvaImporte del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(24)) Then
                                        GroupTable.Add("Total", Val(Split(24)))
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Total del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                End If

                            ' FD carries a single mandatory field, the payment concept, which
                            ' every row of the group shares.
                            Case "FD"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    If IsValid(Split(1)) Then
                                        GroupTable.Add("ConceptoPago", Split(1).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo ConceptoPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                End If


                            ' All ten observation fields are optional and default to an empty
                            ' string, so FillRow never reads Nothing for them once an FO line has
                            ' been read.
                            Case "FO"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    GroupTable.Add("EncObservaciones1", IIf(String.IsNullOrWhiteSpace(Split(1)), String.Empty, Split(1).Trim))
                                    GroupTable.Add("EncObservaciones2", IIf(String.IsNullOrWhiteSpace(Split(2)), String.Empty, Split(2).Trim))
                                    GroupTable.Add("EncObservaciones3", IIf(String.IsNullOrWhiteSpace(Split(3)), String.Empty, Split(3).Trim))
                                    GroupTable.Add("EncObservaciones4", IIf(String.IsNullOrWhiteSpace(Split(4)), String.Empty, Split(4).Trim))
                                    GroupTable.Add("EncObservaciones5", IIf(String.IsNullOrWhiteSpace(Split(5)), String.Empty, Split(5).Trim))
                                    GroupTable.Add("EncObservaciones6", IIf(String.IsNullOrWhiteSpace(Split(6)), String.Empty, Split(6).Trim))
                                    GroupTable.Add("EncObservaciones7", IIf(String.IsNullOrWhiteSpace(Split(7)), String.Empty, Split(7).Trim))
                                    GroupTable.Add("EncObservaciones8", IIf(String.IsNullOrWhiteSpace(Split(8)), String.Empty, Split(8).Trim))
                                    GroupTable.Add("EncObservaciones9", IIf(String.IsNullOrWhiteSpace(Split(9)), String.Empty, Split(9).Trim))
                                    GroupTable.Add("EncObservaciones10", IIf(String.IsNullOrWhiteSpace(Split(10)), String.Empty, Split(10).Trim))
                                End If

                            ' A GT line holds the employee data for the group. Its dates are
                            ' parsed here and converted again in FillRow.
                            Case "GT"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    If IsValid(Split(1)) Then
                                        GroupTable.Add("RegistroPatronal", Split(1).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Registro patronal del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(2)) Then
                                        GroupTable.Add("NumEmpleado", Split(2).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo NumEmpleado del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(3)) Then
                                        GroupTable.Add("CURP", Split(3).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Curp del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(4)) Then
                                        ' TipoRegimen must be numeric: ValidateField applies CInt,
                                        ' which throws on non-numeric text and aborts the import.
                                        GroupTable.Add("TipoRegimen", ValidateField(Split(4).Trim, "TipoRegimen"))
                                    Else
                                        ErroMessage = String.Format("{0} (El campo TipoRegimen del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(5)) Then
                                        GroupTable.Add("NumSeguridadSocial", Split(5).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo NumSeguridadSocial del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(6)) Then
                                        ' CLS_DateTime.ParseExact parses the date, which is then
                                        ' stored as text; FillRow turns it back into a Date with
                                        ' GetDate.
                                        GroupTable.Add("FechaPago", CLS_DateTime.ParseExact(Split(6)).ToString)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo FechaPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(7)) Then
                                        GroupTable.Add("FechaInicialPago", CLS_DateTime.ParseExact(Split(7)).ToString)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo FechaInicialPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(8)) Then
                                        GroupTable.Add("FechaFinalPago", CLS_DateTime.ParseExact(Split(8)).ToString)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo Fecha final pago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    If IsValid(Split(9)) Then
                                        ' Days paid are stored as the raw, untrimmed text.
                                        GroupTable.Add("NumDiasPagados", Split(9))
                                    Else
                                        ErroMessage = String.Format("{0} (El campo NumDiasPagados del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    ' Fields from Departamento onward have no emptiness check and
                                    ' are stored trimmed, exactly as given.
                                    GroupTable.Add("Departamento", Split(10).Trim)
                                    ' CLABE and Banco are optional. A blank value comes back from
                                    ' ValidateField as Nothing with no message, while a non-blank
                                    ' value that fails its check also becomes Nothing but adds a
                                    ' message.
                                    GroupTable.Add("CLABE", ValidateField(Split(11).Trim, "CLABE"))
                                    GroupTable.Add("Banco", ValidateField(Split(12).Trim, "Banco"))
                                    If IsValid(Split(13)) Then
                                        ' This key is added only when a start date is present,
                                        ' which lets FillRow detect an absent date by a Nothing
                                        ' lookup.
                                        GroupTable.Add("FechaInicioRelLaboral", CLS_DateTime.ParseExact(Split(13).ToString))
                                    End If
                                    GroupTable.Add("Antiguedad", Split(14).Trim)
                                    GroupTable.Add("Puesto", Split(15).Trim)
                                    GroupTable.Add("TipoContrato", Split(16).Trim)
                                    GroupTable.Add("TipoJornada", Split(17).Trim)
                                    If IsValid(Split(18)) Then
                                        GroupTable.Add("PeriodicidadPago", Split(18).Trim)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo PeriodicidadPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    GroupTable.Add("SalarioBaseCotApor", Split(19).Trim)
                                    ' RiesgoPuesto is passed untrimmed: CInt accepts surrounding
                                    ' spaces, and FillValues trims the value once the catalogue
                                    ' check succeeds.
                                    GroupTable.Add("RiesgoPuesto", ValidateField(Split(20), "RiesgoPuesto"))
                                    GroupTable.Add("SalarioDiarioIntegrado", Split(21).Trim)
                                    ' The key is the RFC, the raw employee number, and the start
                                    ' and end payment dates as yyyyMMdd. A 13-character RFC,
                                    ' employee "42" and two 8-digit dates give a 31-character key.
                                    ' CDate here uses the current culture, so the same date text
                                    ' must parse both with CDate and with CLS_DateTime.ParseExact.
                                    If IsValid(Split(2)) AndAlso IsValid(Split(7)) AndAlso IsValid(Split(8)) Then
                                        GroupTable.Add("ClaveNomina", String.Format("{0}{1}{2}{3}", RFC, Split(2), CDate(Split(7)).ToString("yyyyMMdd"), CDate(Split(8)).ToString("yyyyMMdd")))
                                    End If
                                End If

                            ' Each DP line becomes its own row. The row is stamped with every
                            ' group value and the log id, then given the perception's type, key,
                            ' concept and amounts.
                            Case "DP"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    ' A new row is needed for each line, because a DataRow can be
                                    ' added to a table only once; adding the previous FirstRow
                                    ' again would throw.
                                    FirstRow = BookDataSet.HeaderTable.NewRow
                                    FillRow(FirstRow, GroupTable, BitacoraId)
                                    If IsValid(Split(1)) Then
                                        FirstRow.Item("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion_Deduccion")
                                    Else
                                        ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    ' Clave is always zero-padded to 3 characters and is never
                                    ' rejected.
                                    FirstRow.Item("Clave") = ValidateField(Split(2).Trim, "Clave")
                                    FirstRow.Item("Concepto") = Split(3).Trim
                                    ' Trim only decides whether the amount is blank; Val reads the
                                    ' untrimmed text, which works because Val skips spaces. A
                                    ' blank amount becomes DBNull, not 0.
                                    FirstRow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim), DBNull.Value, Val(Split(4)))
                                    FirstRow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim), DBNull.Value, Val(Split(5)))
                                    FirstRow.Item("TipoMovimiento") = "P"
                                    BookDataSet.HeaderTable.Rows.Add(FirstRow)
                                End If

                            ' A DD line is handled exactly like DP; only TipoMovimiento differs.
                            Case "DD"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    FirstRow = BookDataSet.HeaderTable.NewRow
                                    FillRow(FirstRow, GroupTable, BitacoraId)
                                    If IsValid(Split(1)) Then
                                        FirstRow.Item("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion_Deduccion")
                                    Else
                                        ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If

                                    FirstRow.Item("Clave") = ValidateField(Split(2).Trim, "Clave")
                                    FirstRow.Item("Concepto") = Split(3).Trim
                                    FirstRow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim), DBNull.Value, Val(Split(4)))
                                    FirstRow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim), DBNull.Value, Val(Split(5)))
                                    FirstRow.Item("TipoMovimiento") = "D"
                                    BookDataSet.HeaderTable.Rows.Add(FirstRow)
                                End If

                            ' Incapacity days and type stay as raw text; only the discount is
                            ' converted with Val, and each blank field becomes DBNull.
                            Case "DI"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    FirstRow = BookDataSet.HeaderTable.NewRow
                                    FillRow(FirstRow, GroupTable, BitacoraId)
                                    FirstRow.Item("DiasIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim), DBNull.Value, Split(1))
                                    FirstRow.Item("TipoIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim), DBNull.Value, Split(2))
                                    FirstRow.Item("DescuentoIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim), DBNull.Value, Val(Split(3)))
                                    FirstRow.Item("TipoMovimiento") = "I"
                                    BookDataSet.HeaderTable.Rows.Add(FirstRow)
                                End If

                            Case "DH"
                                RegisterString = Split(0)
                                If Validatelength(Split, GroupCounter, LineCounter) Then
                                    FirstRow = BookDataSet.HeaderTable.NewRow
                                    FillRow(FirstRow, GroupTable, BitacoraId)

                                    ' Only the words DOBLES and TRIPLES, in any letter case and
                                    ' with surrounding spaces, are normalised to "Dobles" and
                                    ' "Triples", e.g. " dobles " becomes "Dobles". Any other value
                                    ' passes through unchanged.
                                    If Not String.IsNullOrWhiteSpace(Split(2).Trim) Then
                                        Select Case Split(2).ToUpper().Trim
                                            Case "DOBLES"
                                                Split(2) = "Dobles"
                                            Case "TRIPLES"
                                                Split(2) = "Triples"
                                        End Select
                                    End If

                                    FirstRow.Item("DiasHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim), DBNull.Value, Split(1))
                                    FirstRow.Item("TipoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim), DBNull.Value, Split(2))
                                    FirstRow.Item("HorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim), DBNull.Value, Split(3))
                                    FirstRow.Item("ImportePagadoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim), DBNull.Value, Val(Split(4)))
                                    FirstRow.Item("TipoMovimiento") = "H"
                                    BookDataSet.HeaderTable.Rows.Add(FirstRow)
                                End If
                            ' A new Hashtable stops the next group's rows from inheriting this
                            ' group's values. It also lets the next FE add its keys again without
                            ' a duplicate-key exception.
                            Case "FR"
                                GroupTable = New Hashtable
                                ClaveNomina = String.Empty
                        End Select

                    Else
                        Throw New Exception(String.Format("Linea Incorrecta, no tiene datos Linea:[{0}]", LineCounter))
                    End If
                End While

                ' Saving happens only when at least one detail row was built, so a file containing
                ' only group lines leaves no log entry.
                If Not BookDataSet Is Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                    ' The file name is the text after the last backslash, so a path that uses
                    ' forward slashes is passed whole.
                    BitacoraBAL.Save(BookDataSet.HeaderTable, txtPath.Split("\").Last)
                    Dim BitacoraInfo = New CLS_BitacoraInfo
                    ' The entry reserved at the start is reloaded so it can be flagged. HasError
                    ' reflects ErroMessage as a whole, so one missing field anywhere in the file
                    ' flags the entire import.
                    BitacoraInfo = BitacoraBAL.GetentityObject(BitacoraId)
                    If Not BitacoraInfo Is Nothing Then
                        If Not String.IsNullOrWhiteSpace(ErroMessage) Then
                            BitacoraInfo.HasError = True
                        Else
                            BitacoraInfo.HasError = False
                        End If
                        BitacoraBAL.Save(BitacoraInfo)
                    End If

                End If
                End Using

            Catch ex As Exception
                ' The wrapped message puts the line number, RFC and record tag first, then the
                ' original message and its stack trace, so the failing input and the failing code
                ' both appear in one string.
                Throw New Exception(String.Format("EL error fue en la linea " & LineCounter & " RFC " & RFC & " el registro {0}{1} ", RegisterString, vbNewLine) & ex.Message & vbNewLine & ex.StackTrace)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Writes the dataset through its own Update method, and only when it has rows.
        ''' ImportDocument never calls this, so the caller can check ErroMessage before deciding
        ''' whether to persist.
        ''' </summary>
        Public Sub Save(ByRef BookDataSet As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)
            If Not BookDataSet Is Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                BookDataSet.Update()
            End If
        End Sub

        ''' <summary>
        ''' Copies every group value into the row by column name; the Hashtable indexer returns
        ''' Nothing for a key that was never added. CNomina receives the log id and is written to
        ''' IdBitacora. Numeric columns go through Val, so text amounts such as "160.00" become
        ''' Doubles.
        ''' </summary>
        Private Sub FillRow(ByRef Row As DataRow, Values As Hashtable, CNomina As Integer)

            Row.Item("Serie") = Values("Serie")
            Row.Item("Sucursal") = Values("Sucursal")
            Row.Item("Moneda") = Values("Moneda")
            Row.Item("TipodeCambio") = Values("TipodeCambio")
            Row.Item("NoControl") = Values("NoControl")
            Row.Item("MetodoPago") = Values("MetodoPago")
            Row.Item("CondicionesDePago") = Values("CondicionesDePago")
            Row.Item("FormaPago") = Values("FormaPago")
            Row.Item("RFC") = Values("RFC")
            Row.Item("RazonSocial") = Values("RazonSocial")
            Row.Item("Calle") = Values("Calle")
            Row.Item("NoExterior") = Values("NoExterior")
            Row.Item("NoInterior") = Values("NoInterior")
            Row.Item("Referencia") = Values("Referencia")
            Row.Item("Colonia") = Values("Colonia")
            Row.Item("Localidad") = Values("Localidad")
            Row.Item("Municipio") = Values("Municipio")
            Row.Item("Estado") = Values("Estado")
            Row.Item("Pais") = Values("Pais")
            Row.Item("CodigoPostal") = Values("CodigoPostal")
            Row.Item("Email") = Values("Email")
            ' Subtotal is already a Double, and Val leaves it unchanged; IVAImporte is still text
            ' at this point and is converted here.
            Row.Item("Subtotal") = Val(Values("Subtotal"))
            Row.Item("IVAImporte") = Val(Values("IVAImporte"))
            Row.Item("IdBitacora") = CNomina
            Row.Item("Total") = Val(Values("Total"))
            Row.Item("ConceptoPago") = Values("ConceptoPago")
            Row.Item("EncObservaciones1") = Values("EncObservaciones1")
            Row.Item("EncObservaciones2") = Values("EncObservaciones2")
            Row.Item("EncObservaciones3") = Values("EncObservaciones3")
            Row.Item("EncObservaciones4") = Values("EncObservaciones4")
            Row.Item("EncObservaciones5") = Values("EncObservaciones5")
            Row.Item("EncObservaciones6") = Values("EncObservaciones6")
            Row.Item("EncObservaciones7") = Values("EncObservaciones7")
            Row.Item("EncObservaciones8") = Values("EncObservaciones8")
            Row.Item("EncObservaciones9") = Values("EncObservaciones9")
            Row.Item("EncObservaciones10") = Values("EncObservaciones10")
            Row.Item("RegistroPatronal") = Values("RegistroPatronal")
            Row.Item("NumEmpleado") = Values("NumEmpleado")
            Row.Item("CURP") = Values("CURP")
            Row.Item("TipoRegimen") = Values("TipoRegimen")
            Row.Item("NumSeguridadSocial") = Values("NumSeguridadSocial")
            ' These dates were stored as text in the Hashtable and are converted back here, which
            ' drops any time part.
            Row.Item("FechaPago") = GetDate(Values("FechaPago"))
            Row.Item("FechaInicialPago") = GetDate(Values("FechaInicialPago"))
            Row.Item("FechaFinalPago") = GetDate(Values("FechaFinalPago"))
            Row.Item("NumDiasPagados") = Values("NumDiasPagados")
            Row.Item("Departamento") = Values("Departamento")
            Row.Item("CLABE") = Values("CLABE")
            Row.Item("Banco") = Values("Banco")
            ' IIf evaluates both arguments, so GetDate runs even when the key is absent. That is
            ' harmless, because GetDate returns the default Date for Nothing.
            Row.Item("FechaInicioRelLaboral") = IIf(Values("FechaInicioRelLaboral") IsNot Nothing, GetDate(Values("FechaInicioRelLaboral")), DBNull.Value)
            Row.Item("Antiguedad") = Values("Antiguedad")
            Row.Item("Puesto") = Values("Puesto")
            Row.Item("TipoContrato") = Values("TipoContrato")
            Row.Item("TipoJornada") = Values("TipoJornada")
            Row.Item("PeriodicidadPago") = Values("PeriodicidadPago")
            Row.Item("ClaveNomina") = Values("ClaveNomina")
            Row.Item("Version") = "2"
            Row.Item("SalarioBaseCotApor") = Val(Values("SalarioBaseCotApor"))
            Row.Item("RiesgoPuesto") = Values("RiesgoPuesto")
            Row.Item("SalarioDiarioIntegrado") = Val(Values("SalarioDiarioIntegrado"))
        End Sub

        ''' <summary>
        ''' Converts date text to a Date at midnight. Formatting the date as "yyyy/MM/dd" and
        ''' rebuilding it from year, month and day discards the time, so text for 14:30 on a given
        ''' day becomes 00:00 of that day. Blank or Nothing input returns Nothing, which for a Date
        ''' means DateTime.MinValue, not a null.
        ''' </summary>
        Private Function GetDate(Fecha As String) As Date
            If Not String.IsNullOrEmpty(Fecha) Then
                ' CDate parses using the current culture, so the day and month order in the text
                ' must follow that culture.
                Dim dt As Date = CDate(Fecha)
                ' "/" in a custom format is the culture's date separator. The invariant culture
                ' is used so that separator is always a slash.
                Dim Substring As String() = dt.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture).Split("/")
                dt = New Date(CInt(Substring(0)), CInt(Substring(1)), CInt(Substring(2)))
                Return dt
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The parameter is untyped, and non-string input is converted to text first. It must not
        ''' be Nothing, because GetType on Nothing throws NullReferenceException; split fields are
        ''' never Nothing. Whitespace-only text counts as empty.
        ''' </summary>
        Private Function IsValid(value) As Boolean
            If Not value.[GetType]() = GetType(String) Then
                value = value.ToString()
            End If
            If Not String.IsNullOrWhiteSpace(value) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Checks or normalises one field by name and returns the value to store. On success it
        ''' returns the value, zero-padded to 3 characters for catalogue fields. On failure it
        ''' appends a message naming the current RFC and falls through to return Nothing. A blank
        ''' optional field or an unlisted FieldName also returns Nothing.
        ''' </summary>
        Private Function ValidateField(Value As String, FieldName As String) As String
            Select Case FieldName
                Case "TipoRegimen"
                    ' CInt throws on blank or non-numeric text, and the exception reaches
                    ' ImportDocument's Catch. The catalogue is checked with the number and the
                    ' text is padded afterwards: "2" passes as 2 and is returned as "002".
                    If CLS_Catalogos.CLS_TipoRegimen.VerifyCode(CInt(Value)) Then
                        Value = FillValues(Value)
                        Return Value
                    Else
                        ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo TipoRegimen del RFC " & RFC & " el valor " & Value) + " no existe en el catalogo de TipoRegimen.)" & vbCrLf & " ", ErroMessage)
                    End If
                Case "Banco"
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        ' Banco is padded before the lookup, so the catalogue is checked with the
                        ' 3-character form, e.g. "12" is looked up as "012".
                        Value = FillValues(Value)
                        If Not CLS_Catalogos.CLS_Bancos.VerifyCode(Value) Then
                            ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo Banco del RFC " & RFC & " el valor " & Value) + " no existe en el catalogo de bancos.)" & vbCrLf & " ", ErroMessage)
                        Else
                            Return Value
                        End If
                    End If
                Case "RiesgoPuesto"
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        If CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(CInt(Value)) Then
                            Value = FillValues(Value)
                            Return Value
                        Else
                            ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo RiesgoPuesto del RFC " & RFC & " el valor " & Value) + " no existe en el catalogo de RiesgoPuesto.)" & vbCrLf & " ", ErroMessage)
                        End If
                    End If
                Case "TipoPercepcion_Deduccion"
                    ' The value is padded before the lookup, so blank input is checked as "000".
                    Value = FillValues(Value)
                    If Not CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Value) Then
                        ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo TipoPercepcion_Deduccion del RFC " & RFC & " el valor " & Value) + " no existe en el catalogo de TipoPercepcion_Deduccion. " & vbCrLf + "", ErroMessage)
                    Else
                        Return Value
                    End If
                Case "CLABE"
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        ' Only the length is checked here: exactly 18 characters.
                        If Value.Length <> 18 Then
                            ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo CLABE del RFC " & RFC & " la longitud del valor " & Value) + " Debe ser de 18 digitos.)" & vbCrLf & " ", ErroMessage)
                        Else
                            Return Value
                        End If
                    End If
                Case "Clave"
                    Value = FillValues(Value)
                    Return Value
                Case "Curp"
                    ' Only the length is checked, and it must be exactly 18 characters. An empty
                    ' value fails with a message.
                    If Value.Length <> 18 Then
                        ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo Curp del RFC " & RFC & " la longitud del valor " & Value) + " Debe ser de 18 digitos.)" & vbCrLf & " ", ErroMessage)
                    Else
                        Return Value
                    End If
                Case "RFC"
                    ' A 12-character RFC fails here with a message, and the stored RFC becomes
                    ' Nothing.
                    If Value.Length <> 13 Then
                        ErroMessage = String.Format(Convert.ToString("{0} (Verificar el campo RFC del RFC " & RFC & " la longitud del valor " & Value) + " Debe ser de 13 digitos.)" & vbCrLf & " ", ErroMessage)
                    Else
                        Return Value
                    End If
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Left-pads the trimmed value with zeros to at least 3 characters; longer values come back
        ''' trimmed but otherwise unchanged. For example, "7" becomes "007", " 45 " becomes "045",
        ''' "1234" stays "1234", and "" becomes "000".
        ''' </summary>
        Private Function FillValues(Value As String) As String
            Dim ValueStr As String = String.Empty
            ValueStr = Value.Trim
            If ValueStr.Length < 3 Then
                While ValueStr.Length < 3
                    ValueStr = String.Format("0{0}", ValueStr)
                End While
            End If
            Return ValueStr
        End Function

        ''' <summary>
        ''' Checks that a split line has at least as many parts as its tag needs, counting the tag
        ''' itself; extra parts are allowed. It returns True or throws an exception whose message
        ''' gives the line and group, and returns False only for an unlisted tag. For example, an FE
        ''' line with 24 pipes splits into 25 parts and passes, after which indexes 1 through 24 are
        ''' safe to read.
        ''' </summary>
        Private Function Validatelength(Split As String(), Grupo As Integer, LineCounter As Integer) As Boolean
            Try
                ' The tag comparison here is case-insensitive, unlike the Select Case in
                ' ImportDocument, but only the exact upper-case tags listed there ever reach it.
                Select Case Split(0).ToString().ToUpper()
                    Case "FE"
                        If Split.Length >= 25 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": la longitud del apartado FE en el grupo " & Grupo & " debe ser de 24 posiciones. favor de verificarlo.")
                        End If
                    Case "FD"
                        If Split.Length >= 2 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado FD en el grupo " & Grupo & " debe ser de 1 posicion. Favor de verificarlo")
                        End If
                    Case "FO"
                        If Split.Length >= 11 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado FO en el grupo " & Grupo & " debe ser de 10 posiciones. Favor de verificarlo")
                        End If
                    Case "GT"
                        If Split.Length >= 22 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado GT en el grupo " & Grupo & " debe ser de 21 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DP"
                        If Split.Length >= 6 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DP en el grupo " & Grupo & " debe ser de 5 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DD"
                        If Split.Length >= 6 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DD en el grupo " & Grupo & " debe ser de 5 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DI"
                        If Split.Length >= 4 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DI en el grupo " & Grupo & " debe ser de 3 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DH"
                        If Split.Length >= 5 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DH en el grupo " & Grupo & " debe ser de 4 posiciones. Favor de verificarlos. ")
                        End If
                End Select
            Catch ex As Exception
                Throw ex
            End Try
            Return False
        End Function
    End Class
End Namespace
