' Imports a pipe-delimited payroll receipt text file into a new book dataset. Each line's first
' field is a record tag. FE, FD, GT and DE lines add group-level values to a header Hashtable.
' Each DP, DD, DI or DH line becomes one row in HeaderTable that combines those header values with
' its own fields, and FR clears the group state before the next group. Missing or out-of-catalog
' values are appended to ErroMessage and parsing continues, while a wrong field count throws and
' ends the import. The rows and a log entry tied to one IdBitacora are then saved, and a separate
' call to Save pushes the dataset through Update.
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_DateTime
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_RegEx
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer

Namespace Interfaces
Public Class CLS_InterfaceTxt_1

#Region "Properties"

    ''' <summary>
    ''' Validation messages build up here, each one added after the text already present.
    ''' ImportDocument never clears it, so on a reused instance it still holds messages from earlier
    ''' imports, and those older messages also set HasError.
    ''' </summary>
    Public Property ErroMessage() As String = String.Empty

#End Region

#Region "Global Variables"

    ''' <summary>
    ''' Holds the RFC from the most recent FE line. Later GT lines use it to build ClaveNomina, and
    ''' the error messages in ImportDocument and ValidateField quote it.
    ''' </summary>
    Private RFC As String = String.Empty
    ''' <summary>
    ''' Set to the last backslash-separated segment of the path passed to ImportDocument.
    ''' </summary>
    Private NameFile As String = String.Empty
    ''' <summary>
    ''' Cleared to empty each time an FR line is read.
    ''' </summary>
    Private ClaveNomina As String = String.Empty

#End Region

    ''' <summary>
    ''' Parses txtPath and hands its results back through the ByRef BookDataSet, which is replaced
    ''' by a new instance, and through ErroMessage. The function returns Nothing on every path. Any
    ''' exception is rethrown as a new Exception whose text carries the line number, group, RFC and
    ''' last tag.
    ''' </summary>
    Public Function ImportDocument(ByVal txtPath As String, ByRef BookDataSet As eBook.BusinessLayer.CLS_BookDataset) As String

        ' Counts the FE lines read so far, so messages can name the group, starting at 1.
        ' GroupString holds the tag of the last matched line.
        Dim Group As Integer = 0
        Dim GroupString As String = String.Empty
        ' A 1-based count of the physical lines read, including blank lines and lines with unknown
        ' tags, so reported line numbers match the file.
        Dim lineCounter As Integer = 0

        Try

            ' Reads the file using the system default (ANSI) encoding rather than UTF-8.
            Using read As StreamReader = New StreamReader(txtPath, System.Text.Encoding.Default)

            ' Any dataset the caller passed in is discarded, because the ByRef parameter is
            ' reassigned here before any parsing.
            BookDataSet = New eBook.BusinessLayer.CLS_BookDataset("eRecibos", "1>2")

            NameFile = txtPath.Split("\").Last()

            ' This first row is never added to the table. Each row-producing tag replaces it with
            ' a fresh NewRow before filling it.
            Dim Row As DataRow = BookDataSet.HeaderTable.NewRow()
            ' Header keeps FE/FD/GT/DE values for the current group until an FR line. Detail keeps
            ' the DP/DD extras for one row only.
            Dim Header As New Hashtable()
            Dim Detail As New Hashtable()

            Dim bitacoraBAL As New CLS_BitacoraBAL
            ' The log id is reserved before any line is parsed. FillRow stamps it into every row,
            ' and it is used again after the loop to reload the log entity.
            Dim IdBitacora As Integer = bitacoraBAL.GetNextIdBitacora()

            ' Peek returns -1 at end of stream, so the loop reads every remaining line, including
            ' a last line with no line break.
            While read.Peek() >= 0

                Dim line As String = String.Empty
                Dim Split(0) As String
                line = read.ReadLine()
                ' Each raw line goes through CleanDiacritics before it is split, using a character
                ' class that includes the pipe separator among the allowed characters.
                line = CleanDiacritics(line, "[&^_@|a-zA-Z0-9 ,./-]") 'Limpiar Documento
                lineCounter += 1
                ' Empty fields are kept, so "DI|3||" splits into 4 elements. Every length check
                ' counts the tag itself as element 0.
                Split = line.Split("|")

                ' The match is case-sensitive. Blank lines and unknown tags match no Case and are
                ' skipped without any message.
                Select Case Split(0)

                    ' FE starts a new group. Group is incremented before the length check, so a
                    ' malformed FE is still reported under its own group number.
                    Case "FE"

                        Group += 1
                        GroupString = Split(0)

                        ' For each tag handled in this Select, Validatelength either returns True
                        ' or throws. A bad field count therefore ends the whole import through the
                        ' outer Catch.
                        If Validatelength(Split, Group, lineCounter) = True Then

                            ' RFC is checked before any other FE field. A blank RFC replaces
                            ' ErroMessage instead of appending to it and returns at once. Rows
                            ' already added stay in the dataset, but the log save after the loop
                            ' is skipped.
                            RFC = Split(9).Trim()

                            If String.IsNullOrWhiteSpace(RFC) = True Then
                                ErroMessage = "El bloque FE no contiene RFC."
                                Return Nothing
                            End If

                            ' Keys are added with Hashtable.Add, which throws on a duplicate key.
                            ' A second FE without an FR line between them therefore fails the
                            ' import.
                            If IsValid(Split(1)) Then
                                Header.Add("Serie", Split(1).Trim())
                            End If

                            Header.Add("Sucursal", Split(2).Trim())

                            If IsValid(Split(3)) Then
                                Header.Add("Moneda", Split(3).Trim())
                            Else
                                ' Each mandatory-field message uses the same pattern: the previous
                                ' ErroMessage, then the field, RFC and group, then a line break.
                                ' The key is simply not added, and parsing goes on.
                                ErroMessage = String.Format("{0} (El campo Moneda del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            ' A blank exchange rate defaults to 1. IIf evaluates both branches,
                            ' which is harmless here because index 4 always exists after the
                            ' length check.
                            Header.Add("TipodeCambio", IIf(String.IsNullOrWhiteSpace(Split(4)), 1, Split(4).Trim()))

                            If IsValid(Split(5)) Then
                                Header.Add("NoControl", Split(5).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo No control del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(6)) Then
                                Header.Add("MetodoPago", Split(6).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Metodo de pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(7)) Then
                                Header.Add("CondicionesDePago", Split(7).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Condiciones de pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(8)) Then
                                Header.Add("FormaPago", Split(8).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Forma de Pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            ' ValidateField returns Nothing for an RFC that is not exactly 13
                            ' characters. That null is stored and a message is appended, even
                            ' though the blank check above already passed.
                            Header.Add("RFC", ValidateField(Split(9).Trim(), "RFC"))

                            If IsValid(Split(10)) Then
                                Header.Add("RazonSocial", Split(10).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Razon Social del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(11)) Then
                                Header.Add("Calle", Split(11).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Calle del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(12)) Then
                                Header.Add("NoExterior", Split(12).Trim())
                            End If

                            ' A blank NoInterior is stored as DBNull. A blank Referencia,
                            ' Localidad or Email is stored as an empty string.
                            Header.Add("NoInterior", IIf(String.IsNullOrWhiteSpace(Split(13)), DBNull.Value, Split(13).Trim()))
                            Header.Add("Referencia", IIf(String.IsNullOrWhiteSpace(Split(14)), String.Empty, Split(14).Trim()))

                            If IsValid(Split(15)) Then
                                Header.Add("Colonia", Split(15).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Colonia del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            Header.Add("Localidad", IIf(String.IsNullOrWhiteSpace(Split(16)), String.Empty, Split(16).Trim()))

                            If IsValid(Split(17)) Then
                                Header.Add("Municipio", Split(17).Trim())
                            End If

                            If IsValid(Split(18)) Then
                                Header.Add("Estado", Split(18).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Estado del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(19)) Then
                                Header.Add("Pais", Split(19).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Pais del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(20)) Then
                                Header.Add("CodigoPostal", Split(20).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Codigo postal del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            Header.Add("Email", IIf(String.IsNullOrWhiteSpace(Split(21)), String.Empty, Split(21).Trim()))

                            If IsValid(Split(22)) Then
                                ' Val parses leading numeric characters using '.' as the decimal
                                ' separator and stops at the first character it does not
                                ' recognize. "1500.75" gives 1500.75, but "1,500" gives 1.
                                Header.Add("Subtotal", Val(Split(22)))
                            Else
                                ErroMessage = String.Format("{0} (El campo Subtotal del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(23)) Then
                                ' Unlike Subtotal and Total, the VAT amount is stored as trimmed
                                ' text. FillRow later applies Val to it.
                                Header.Add("IVAImporte", Split(23).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo IvaImporte del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(24)) Then
                                Header.Add("Total", Val(Split(24)))
                            Else
                                ErroMessage = String.Format("{0} (El campo Total del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                        End If

                    ' FD must have exactly 2 fields and adds only ConceptoPago. A second FD in the
                    ' same group hits a duplicate key.
                    Case "FD"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            If IsValid(Split(1)) Then
                                Header.Add("ConceptoPago", Split(1).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo ConceptoPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                        End If

                    ' GT must have exactly 22 fields (tag plus 21) and carries the employee and
                    ' pay-period data for the group.
                    Case "GT"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            If IsValid(Split(1)) Then
                                Header.Add("RegistroPatronal", Split(1).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Registro patronal del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(2)) Then
                                Header.Add("NumEmpleado", Split(2).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo NumEmpleado del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(3)) Then
                                Header.Add("CURP", Split(3).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo Curp del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(4)) Then
                                ' TipoRegimen goes through CInt inside ValidateField. A
                                ' non-numeric value throws and aborts the import instead of adding
                                ' a message.
                                Header.Add("TipoRegimen", ValidateField(Split(4).Trim(), "TipoRegimen"))
                            Else
                                ErroMessage = String.Format("{0} (El campo TipoRegimen del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(5)) Then
                                Header.Add("NumSeguridadSocial", Split(5).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo NumSeguridadSocial del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(6)) Then
                                ' ParseExact's result is stored as a string and converted back to
                                ' a date in FillRow through CDate. Both steps rely on the current
                                ' culture's date format.
                                Header.Add("FechaPago", ParseExact(Split(6)).ToString())
                            Else
                                ErroMessage = String.Format("{0} (El campo FechaPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(7)) Then
                                Header.Add("FechaInicialPago", ParseExact(Split(7)).ToString())
                            Else
                                ErroMessage = String.Format("{0} (El campo FechaInicialPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(8)) Then
                                Header.Add("FechaFinalPago", ParseExact(Split(8)).ToString())
                            Else
                                ErroMessage = String.Format("{0} (El campo Fecha final pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            If IsValid(Split(9)) Then
                                ' Stored untrimmed, unlike most neighbouring fields.
                                Header.Add("NumDiasPagados", Split(9))
                            Else
                                ErroMessage = String.Format("{0} (El campo NumDiasPagados del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            ' These fields are copied even when blank, with no mandatory check.
                            Header.Add("Departamento", Split(10).Trim())
                            ' A blank CLABE or Banco yields Nothing without a message. A non-blank
                            ' value that fails the check yields Nothing plus a message.
                            Header.Add("CLABE", ValidateField(Split(11).Trim(), "CLABE"))
                            Header.Add("Banco", ValidateField(Split(12).Trim(), "Banco"))

                            If IsValid(Split(13)) Then
                                ' Stored as the parsed value rather than its string form. The key
                                ' exists only when the field is non-blank, which FillRow checks
                                ' before converting.
                                Header.Add("FechaInicioRelLaboral", ParseExact(Split(13).ToString()))
                            End If

                            Header.Add("Antiguedad", Split(14).Trim())
                            Header.Add("Puesto", Split(15).Trim())
                            Header.Add("TipoContrato", Split(16).Trim())
                            Header.Add("TipoJornada", Split(17).Trim())

                            If IsValid(Split(18)) Then
                                Header.Add("PeriodicidadPago", Split(18).Trim())
                            Else
                                ErroMessage = String.Format("{0} (El campo PeriodicidadPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            Header.Add("SalarioBaseCotApor", Split(19).Trim())
                            ' Passed untrimmed. CInt inside ValidateField tolerates surrounding
                            ' spaces.
                            Header.Add("RiesgoPuesto", ValidateField(Split(20), "RiesgoPuesto"))
                            Header.Add("SalarioDiarioIntegrado", Split(21).Trim())

                            ' ClaveNomina is the RFC, then the untrimmed employee number, then the
                            ' start and end dates, each as 8 digits in yyyyMMdd order. Both dates
                            ' are parsed with CDate under the current culture. The key is skipped
                            ' when any of the three parts is blank.
                            If IsValid(Split(2)) AndAlso IsValid(Split(7)) AndAlso IsValid(Split(8)) Then
                                Header.Add("ClaveNomina", String.Format("{0}{1}{2}{3}", RFC, Split(2), CDate(Split(7)).ToString("yyyyMMdd"), CDate(Split(8)).ToString("yyyyMMdd")))
                            End If

                        End If

                    ' DE lines are optional and have no count check. Padding to 21 elements makes
                    ' indices 1 to 20 readable on short lines, and any fields beyond index 20 are
                    ' ignored.
                    Case "DE"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            Split = PadFields(Split, 21)

                            If IsValid(Split(1)) Then
                                ' Numeric extras become Doubles through Val. Text extras below are
                                ' stored untrimmed.
                                Header.Add("EncExtraNumerico1", Val(Split(1)))
                            End If

                            If IsValid(Split(2)) Then
                                Header.Add("EncExtraNumerico2", Val(Split(2)))
                            End If

                            If IsValid(Split(3)) Then
                                Header.Add("EncExtraNumerico3", Val(Split(3)))
                            End If

                            If IsValid(Split(4)) Then
                                Header.Add("EncExtraNumerico4", Val(Split(4)))
                            End If

                            If IsValid(Split(5)) Then
                                Header.Add("EncExtraNumerico5", Val(Split(5)))
                            End If

                            If IsValid(Split(6)) Then
                                Header.Add("EncExtraNumerico6", Val(Split(6)))
                            End If

                            If IsValid(Split(7)) Then
                                Header.Add("EncExtraNumerico7", Val(Split(7)))
                            End If

                            If IsValid(Split(8)) Then
                                Header.Add("EncExtraNumerico8", Val(Split(8)))
                            End If

                            If IsValid(Split(9)) Then
                                Header.Add("EncExtraNumerico9", Val(Split(9)))
                            End If
                            If IsValid(Split(10)) Then
                                Header.Add("EncExtraNumerico10", Val(Split(10)))
                            End If
                            If IsValid(Split(11)) Then
                                Header.Add("EncObservaciones1", Split(11))
                            End If
                            If IsValid(Split(12)) Then
                                Header.Add("EncObservaciones2", Split(12))
                            End If
                            If IsValid(Split(13)) Then
                                Header.Add("EncObservaciones3", Split(13))
                            End If

                            If IsValid(Split(14)) Then
                                Header.Add("EncObservaciones4", Split(14))
                            End If

                            If IsValid(Split(15)) Then
                                Header.Add("EncObservaciones5", Split(15))
                            End If

                            If IsValid(Split(16)) Then
                                Header.Add("EncObservaciones6", Split(16))
                            End If

                            If IsValid(Split(17)) Then
                                Header.Add("EncObservaciones7", Split(17))
                            End If

                            If IsValid(Split(18)) Then
                                Header.Add("EncObservaciones8", Split(18))
                            End If

                            If IsValid(Split(19)) Then
                                Header.Add("EncObservaciones9", Split(19))
                            End If

                            If IsValid(Split(20)) Then
                                Header.Add("EncObservaciones10", Split(20))
                            End If

                        End If

                    ' DP produces one row per line. At least 6 elements are required so that
                    ' indices 1 to 5 exist. Padding to 26 then makes the optional extras at 6 to
                    ' 25 safe to read.
                    Case "DP"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            ' A fresh row per line, so values from the previous DP/DD/DI/DH row
                            ' cannot carry over.
                            Row = BookDataSet.HeaderTable.NewRow()

                            Split = PadFields(Split, 26)

                            If IsValid(Split(6)) Then
                                ' Extras go into Detail for this row only. They are written to the
                                ' Det columns by the four-argument FillRow below.
                                Detail.Add("DetExtraNumerico1", Val(Split(6)))
                            End If

                            If IsValid(Split(7)) Then
                                Detail.Add("DetExtraNumerico2", Val(Split(7)))
                            End If

                            If IsValid(Split(8)) Then
                                Detail.Add("DetExtraNumerico3", Val(Split(8)))
                            End If

                            If IsValid(Split(9)) Then
                                Detail.Add("DetExtraNumerico4", Val(Split(9)))
                            End If

                            If IsValid(Split(10)) Then
                                Detail.Add("DetExtraNumerico5", Val(Split(10)))
                            End If

                            If IsValid(Split(11)) Then
                                Detail.Add("DetExtraNumerico6", Val(Split(11)))
                            End If

                            If IsValid(Split(12)) Then
                                Detail.Add("DetExtraNumerico7", Val(Split(12)))
                            End If

                            If IsValid(Split(13)) Then
                                Detail.Add("DetExtraNumerico8", Val(Split(13)))
                            End If

                            If IsValid(Split(14)) Then
                                Detail.Add("DetExtraNumerico9", Val(Split(14)))
                            End If

                            If IsValid(Split(15)) Then
                                Detail.Add("DetExtraNumerico10", Val(Split(15)))
                            End If

                            If IsValid(Split(16)) Then
                                Detail.Add("DetObservaciones1", Split(16))
                            End If

                            If IsValid(Split(17)) Then
                                Detail.Add("DetObservaciones2", Split(17))
                            End If

                            If IsValid(Split(18)) Then
                                Detail.Add("DetObservaciones3", Split(18))
                            End If

                            If IsValid(Split(19)) Then
                                Detail.Add("DetObservaciones4", Split(19))
                            End If

                            If IsValid(Split(20)) Then
                                Detail.Add("DetObservaciones5", Split(20))
                            End If

                            If IsValid(Split(21)) Then
                                Detail.Add("DetObservaciones6", Split(21))
                            End If

                            If IsValid(Split(22)) Then
                                Detail.Add("DetObservaciones7", Split(22))
                            End If

                            If IsValid(Split(23)) Then
                                Detail.Add("DetObservaciones8", Split(23))
                            End If

                            If IsValid(Split(24)) Then
                                Detail.Add("DetObservaciones9", Split(24))
                            End If

                            If IsValid(Split(25)) Then
                                Detail.Add("DetObservaciones10", Split(25))
                            End If


                            ' Copies the group header and this line's extras first. The
                            ' movement-specific columns set after this call are not touched by
                            ' FillRow.
                            FillRow(Row, Header, Detail, IdBitacora)

                            If IsValid(Split(1)) Then
                                ' The value is left-padded to 3 characters and then checked
                                ' against the catalog. A failed check stores Nothing and appends a
                                ' message.
                                Row.Item("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim(), "TipoPercepcion_Deduccion")
                            Else
                                ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            ' Clave is never rejected, only zero-padded, so "7" becomes "007".
                            Row.Item("Clave") = ValidateField(Split(2).Trim(), "Clave")
                            Row.Item("Concepto") = Split(3).Trim()
                            ' A blank amount becomes DBNull, and anything else goes through Val.
                            ' IIf still evaluates Val on the blank text, which is harmless.
                            Row.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                            Row.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                            Row.Item("TipoMovimiento") = "P"

                            ' The row is added only after every column is set. An exception above
                            ' leaves it detached.
                            BookDataSet.HeaderTable.Rows.Add(Row)

                            ' Detail is cleared after each row so one line's extras do not leak
                            ' into the next. Header stays until FR.
                            Detail = New Hashtable()

                        End If

                    ' DD follows the same layout and count rule as DP, but marks the row as a
                    ' deduction.
                    Case "DD"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            Row = BookDataSet.HeaderTable.NewRow()

                            Split = PadFields(Split, 26)

                            If IsValid(Split(6)) Then
                                ' Unlike DP, the numeric extras are kept as raw strings here.
                                ' FillRow still applies Val when copying them, so the stored
                                ' columns come out numeric either way.
                                Detail.Add("DetExtraNumerico1", Split(6))
                            End If

                            If IsValid(Split(7)) Then
                                Detail.Add("DetExtraNumerico2", Split(7))
                            End If

                            If IsValid(Split(8)) Then
                                Detail.Add("DetExtraNumerico3", Split(8))
                            End If

                            If IsValid(Split(9)) Then
                                Detail.Add("DetExtraNumerico4", Split(9))
                            End If

                            If IsValid(Split(10)) Then
                                Detail.Add("DetExtraNumerico5", Split(10))
                            End If

                            If IsValid(Split(11)) Then
                                Detail.Add("DetExtraNumerico6", Split(11))
                            End If

                            If IsValid(Split(12)) Then
                                Detail.Add("DetExtraNumerico7", Split(12))
                            End If

                            If IsValid(Split(13)) Then
                                Detail.Add("DetExtraNumerico8", Split(13))
                            End If

                            If IsValid(Split(14)) Then
                                Detail.Add("DetExtraNumerico9", Split(14))
                            End If

                            If IsValid(Split(15)) Then
                                Detail.Add("DetExtraNumerico10", Split(15))
                            End If

                            If IsValid(Split(16)) Then
                                Detail.Add("DetObservaciones1", Split(16))
                            End If

                            If IsValid(Split(17)) Then
                                Detail.Add("DetObservaciones2", Split(17))
                            End If

                            If IsValid(Split(18)) Then
                                Detail.Add("DetObservaciones3", Split(18))
                            End If

                            If IsValid(Split(19)) Then
                                Detail.Add("DetObservaciones4", Split(19))
                            End If

                            If IsValid(Split(20)) Then
                                Detail.Add("DetObservaciones5", Split(20))
                            End If

                            If IsValid(Split(21)) Then
                                Detail.Add("DetObservaciones6", Split(21))
                            End If

                            If IsValid(Split(22)) Then
                                Detail.Add("DetObservaciones7", Split(22))
                            End If

                            If IsValid(Split(23)) Then
                                Detail.Add("DetObservaciones8", Split(23))
                            End If

                            If IsValid(Split(24)) Then
                                Detail.Add("DetObservaciones9", Split(24))
                            End If

                            If IsValid(Split(25)) Then
                                Detail.Add("DetObservaciones10", Split(25))
                            End If

                            FillRow(Row, Header, Detail, IdBitacora)

                            If IsValid(Split(1)) Then
                                Row.Item("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim(), "TipoPercepcion_Deduccion")
                            Else
                                ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, Group)
                            End If

                            Row.Item("Clave") = ValidateField(Split(2).Trim(), "Clave")
                            Row.Item("Concepto") = Split(3).Trim()
                            Row.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                            Row.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                            Row.Item("TipoMovimiento") = "D"

                            BookDataSet.HeaderTable.Rows.Add(Row)

                            Detail = New Hashtable()

                        End If

                    ' DI must have exactly 4 fields. The three-argument FillRow copies only header
                    ' values, so the Det columns are left unset.
                    Case "DI"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            Row = BookDataSet.HeaderTable.NewRow()

                            FillRow(Row, Header, IdBitacora)

                            ' Days and type are stored as untrimmed text, while the discount goes
                            ' through Val. Each becomes DBNull when blank.
                            Row.Item("DiasIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim()), DBNull.Value,
                                         Split(1))
                            Row.Item("TipoIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim()), DBNull.Value,
                                         Split(2))
                            Row.Item("DescuentoIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim()), DBNull.Value,
                                         Val(Split(3)))

                            Row.Item("TipoMovimiento") = "I"

                            BookDataSet.HeaderTable.Rows.Add(Row)

                        End If

                    ' DH must have exactly 5 fields and records overtime for the group.
                    Case "DH"

                        GroupString = Split(0)

                        If Validatelength(Split, Group, lineCounter) = True Then

                            Row = BookDataSet.HeaderTable.NewRow()

                            FillRow(Row, Header, IdBitacora)

                            ' The overtime type is matched case-insensitively after trimming, so
                            ' "dobles " becomes "Dobles". Any other value is stored as written,
                            ' untrimmed.
                            If String.IsNullOrWhiteSpace(Split(2).Trim()) = False Then
                                Dim tipo As String = Split(2).ToUpper().Trim()
                                Select Case tipo
                                    Case "DOBLES"
                                        Split(2) = "Dobles"
                                    Case "TRIPLES"
                                        Split(2) = "Triples"
                                End Select
                            End If

                            Row.Item("DiasHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim()), DBNull.Value,
                                         Split(1))
                            Row.Item("TipoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim()), DBNull.Value,
                                         Split(2))
                            Row.Item("HorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim()), DBNull.Value,
                                         Split(3))
                            Row.Item("ImportePagadoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value,
                                         Val(Split(4)))

                            Row.Item("TipoMovimiento") = "H"

                            BookDataSet.HeaderTable.Rows.Add(Row)

                        End If

                    ' FR ends a group by clearing the accumulated header and detail. It has no
                    ' length check, and any fields after the tag are ignored.
                    Case "FR"

                        Header = New Hashtable()
                        Detail = New Hashtable()
                        ClaveNomina = String.Empty

                End Select

            End While

            ' BookDataSet was assigned at the start of the Using block, so this test only guards
            ' the row count check below.
            If BookDataSet IsNot Nothing Then

                If BookDataSet.HeaderTable.Rows.Count > 0 Then

                    ' The log is written only when at least one row was produced. A file with
                    ' header lines but no DP/DD/DI/DH lines saves nothing.
                    bitacoraBAL.Save(BookDataSet.HeaderTable, txtPath.Split("\").Last())

                    Dim BitacoraEntityInfo As New CLS_BitacoraInfo()
                    ' The log entity is reloaded by the id reserved before parsing, so its
                    ' HasError flag can be set from the collected messages.
                    BitacoraEntityInfo = bitacoraBAL.GetentityObject(IdBitacora)

                    If BitacoraEntityInfo IsNot Nothing Then

                        ' Any text in ErroMessage marks the log entry as having errors, including
                        ' text left from earlier calls on this instance.
                        If String.IsNullOrWhiteSpace(ErroMessage) = False Then
                            BitacoraEntityInfo.HasError = True
                        Else
                            BitacoraEntityInfo.HasError = False
                        End If

                        bitacoraBAL.Save(BitacoraEntityInfo)

                    End If

                End If

            End If

            End Using

        Catch ex As Exception

            ' GroupString and RFC hold values from the last lines that matched a tag, not
            ' necessarily from the failing line. The original exception is not kept as
            ' InnerException, only its message and stack trace are copied into the new text.
            Dim ErrorMessageln As String = String.Format("EL error fue en la linea " & lineCounter & "del grupo: " & Group & " en el RFC " & RFC & " el registro " & "{0}{1} ", GroupString, vbCrLf)
            Throw New Exception(ErrorMessageln & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Persists whatever ImportDocument loaded by calling Update on the dataset. It does nothing
    ''' when there is no dataset or HeaderTable is empty, and it does not check ErroMessage.
    ''' </summary>
    Public Sub Save(ByRef BookDataSet As eBook.BusinessLayer.CLS_BookDataset)

        If BookDataSet IsNot Nothing Then
            If BookDataSet.HeaderTable.Rows.Count > 0 Then
                BookDataSet.Update()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies every group-level value from the header Hashtable onto Row. A key that was never
    ''' added reads as Nothing. CNomina receives IdBitacora from ImportDocument.
    ''' </summary>
    Private Sub FillRow(ByRef Row As DataRow, ByVal HashTable As Hashtable, ByVal CNomina As Integer)

        Row.Item("Serie") = HashTable("Serie")
        Row.Item("Sucursal") = HashTable("Sucursal")
        Row.Item("Moneda") = HashTable("Moneda")
        Row.Item("TipodeCambio") = HashTable("TipodeCambio")
        Row.Item("NoControl") = HashTable("NoControl")
        Row.Item("MetodoPago") = HashTable("MetodoPago")
        Row.Item("CondicionesDePago") = HashTable("CondicionesDePago")
        Row.Item("FormaPago") = HashTable("FormaPago")
        Row.Item("RFC") = HashTable("RFC")
        Row.Item("RazonSocial") = HashTable("RazonSocial")
        Row.Item("Calle") = HashTable("Calle")
        Row.Item("NoExterior") = HashTable("NoExterior")
        Row.Item("NoInterior") = HashTable("NoInterior")
        Row.Item("Referencia") = HashTable("Referencia")
        Row.Item("Colonia") = HashTable("Colonia")
        Row.Item("Localidad") = HashTable("Localidad")
        Row.Item("Municipio") = HashTable("Municipio")
        Row.Item("Estado") = HashTable("Estado")
        Row.Item("Pais") = HashTable("Pais")
        Row.Item("CodigoPostal") = HashTable("CodigoPostal")
        Row.Item("Email") = HashTable("Email")
        ' Val turns the numeric text or Double into a Double, so Subtotal, IVAImporte and Total
        ' are always numeric here whatever type the Hashtable held.
        Row.Item("Subtotal") = Val(HashTable("Subtotal"))
        Row.Item("IVAImporte") = Val(HashTable("IVAImporte"))
        Row.Item("IdBitacora") = CNomina
        Row.Item("Total") = Val(HashTable("Total"))
        Row.Item("ConceptoPago") = HashTable("ConceptoPago")

        Row.Item("RegistroPatronal") = HashTable("RegistroPatronal")
        Row.Item("NumEmpleado") = HashTable("NumEmpleado")
        Row.Item("CURP") = HashTable("CURP")
        Row.Item("TipoRegimen") = HashTable("TipoRegimen")
        Row.Item("NumSeguridadSocial") = HashTable("NumSeguridadSocial")

        ' Dates go through GetDate. A missing key gives an empty or null string, so GetDate
        ' returns the default Date value instead of DBNull.
        Row.Item("FechaPago") = GetDate(CStr(HashTable("FechaPago")))
        Row.Item("FechaInicialPago") = GetDate(CStr(HashTable("FechaInicialPago")))
        Row.Item("FechaFinalPago") = GetDate(CStr(HashTable("FechaFinalPago")))

        Row.Item("NumDiasPagados") = HashTable("NumDiasPagados")
        Row.Item("Departamento") = HashTable("Departamento")
        Row.Item("CLABE") = HashTable("CLABE")
        Row.Item("Banco") = HashTable("Banco")
        ' Only FechaInicioRelLaboral becomes DBNull when absent. IIf evaluates GetDate in both
        ' cases, which is harmless because GetDate accepts a null string.
        Row.Item("FechaInicioRelLaboral") = IIf(HashTable("FechaInicioRelLaboral") IsNot Nothing, GetDate(CStr(HashTable("FechaInicioRelLaboral"))), DBNull.Value)
        Row.Item("Antiguedad") = HashTable("Antiguedad")
        Row.Item("Puesto") = HashTable("Puesto")
        Row.Item("TipoContrato") = HashTable("TipoContrato")
        Row.Item("TipoJornada") = HashTable("TipoJornada")
        Row.Item("PeriodicidadPago") = HashTable("PeriodicidadPago")
        Row.Item("ClaveNomina") = HashTable("ClaveNomina")
        Row.Item("SalarioBaseCotApor") = Val(HashTable("SalarioBaseCotApor"))
        Row.Item("RiesgoPuesto") = HashTable("RiesgoPuesto")
        Row.Item("SalarioDiarioIntegrado") = Val(HashTable("SalarioDiarioIntegrado"))
        ' Every row is stamped with the constant "2".
        Row.Item("Version") = "2"


        ' Header extras that were never supplied are written through Val as numbers, while missing
        ' Observaciones keys are written as Nothing.
        Row.Item("EncExtraNumerico1") = Val(HashTable("EncExtraNumerico1"))
        Row.Item("EncExtraNumerico2") = Val(HashTable("EncExtraNumerico2"))
        Row.Item("EncExtraNumerico3") = Val(HashTable("EncExtraNumerico3"))
        Row.Item("EncExtraNumerico4") = Val(HashTable("EncExtraNumerico4"))
        Row.Item("EncExtraNumerico5") = Val(HashTable("EncExtraNumerico5"))
        Row.Item("EncExtraNumerico6") = Val(HashTable("EncExtraNumerico6"))
        Row.Item("EncExtraNumerico7") = Val(HashTable("EncExtraNumerico7"))
        Row.Item("EncExtraNumerico8") = Val(HashTable("EncExtraNumerico8"))
        Row.Item("EncExtraNumerico9") = Val(HashTable("EncExtraNumerico9"))
        Row.Item("EncExtraNumerico10") = Val(HashTable("EncExtraNumerico10"))
        Row.Item("EncObservaciones1") = HashTable("EncObservaciones1")
        Row.Item("EncObservaciones2") = HashTable("EncObservaciones2")
        Row.Item("EncObservaciones3") = HashTable("EncObservaciones3")
        Row.Item("EncObservaciones4") = HashTable("EncObservaciones4")
        Row.Item("EncObservaciones5") = HashTable("EncObservaciones5")
        Row.Item("EncObservaciones6") = HashTable("EncObservaciones6")
        Row.Item("EncObservaciones7") = HashTable("EncObservaciones7")
        Row.Item("EncObservaciones8") = HashTable("EncObservaciones8")
        Row.Item("EncObservaciones9") = HashTable("EncObservaciones9")
        Row.Item("EncObservaciones10") = HashTable("EncObservaciones10")


    End Sub

    ''' <summary>
    ''' Fills the header columns through the three-argument overload first, then the row's own Det
    ''' extras. It is used only for DP and DD rows.
    ''' </summary>
    Private Sub FillRow(ByRef Row As DataRow, ByVal HT1 As Hashtable, ByVal Hashtable As Hashtable, ByVal Cnomina As Integer)

        FillRow(Row, HT1, Cnomina)

        ' Val is applied here whether Detail holds Doubles (from DP) or raw strings (from DD).
        Row.Item("DetExtraNumerico1") = Val(Hashtable("DetExtraNumerico1"))
        Row.Item("DetExtraNumerico2") = Val(Hashtable("DetExtraNumerico2"))
        Row.Item("DetExtraNumerico3") = Val(Hashtable("DetExtraNumerico3"))
        Row.Item("DetExtraNumerico4") = Val(Hashtable("DetExtraNumerico4"))
        Row.Item("DetExtraNumerico5") = Val(Hashtable("DetExtraNumerico5"))
        Row.Item("DetExtraNumerico6") = Val(Hashtable("DetExtraNumerico6"))
        Row.Item("DetExtraNumerico7") = Val(Hashtable("DetExtraNumerico7"))
        Row.Item("DetExtraNumerico8") = Val(Hashtable("DetExtraNumerico8"))
        Row.Item("DetExtraNumerico9") = Val(Hashtable("DetExtraNumerico9"))
        Row.Item("DetExtraNumerico10") = Val(Hashtable("DetExtraNumerico10"))
        Row.Item("DetObservaciones1") = Hashtable("DetObservaciones1")
        Row.Item("DetObservaciones2") = Hashtable("DetObservaciones2")
        Row.Item("DetObservaciones3") = Hashtable("DetObservaciones3")
        Row.Item("DetObservaciones4") = Hashtable("DetObservaciones4")
        Row.Item("DetObservaciones5") = Hashtable("DetObservaciones5")
        Row.Item("DetObservaciones6") = Hashtable("DetObservaciones6")
        Row.Item("DetObservaciones7") = Hashtable("DetObservaciones7")
        Row.Item("DetObservaciones8") = Hashtable("DetObservaciones8")
        Row.Item("DetObservaciones9") = Hashtable("DetObservaciones9")
        Row.Item("DetObservaciones10") = Hashtable("DetObservaciones10")

    End Sub

    ''' <summary>
    ''' Parses Fecha with CDate under the current culture and rebuilds the date from its year, month
    ''' and day, so any time portion is dropped. Null or empty input returns the default Date value.
    ''' </summary>
    Private Function GetDate(ByVal Fecha As String) As Date

        If String.IsNullOrEmpty(Fecha) = False Then

            Dim Date1 As Date = CDate(Fecha)
            ' The invariant culture keeps the yyyy/MM/dd text, and so the split on "/",
            ' independent of the machine's date separator.
            Dim DateS() As String = Date1.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture).Split("/")
            Date1 = New Date(CInt(DateS(0)), CInt(DateS(1)), CInt(DateS(2)))
            Return Date1

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns True when the value, as text, has at least one non-whitespace character. The value
    ''' must not be Nothing, because GetType would throw before the check.
    ''' </summary>
    Private Function IsValid(ByVal value As Object) As Boolean

        If value.GetType() IsNot GetType(String) Then
            value = value.ToString()
        End If

        If String.IsNullOrWhiteSpace(CStr(value)) = False Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Normalizes and checks one field by name. It returns the accepted value, possibly
    ''' zero-padded, and otherwise appends a message to ErroMessage and returns Nothing. Blank
    ''' CLABE, Banco and RiesgoPuesto values, and unrecognized field names, return Nothing with no
    ''' message.
    ''' </summary>
    Private Function ValidateField(ByVal Value As String, ByVal FieldName As String) As String

        Select Case FieldName

            Case "TipoRegimen"

                ' CInt throws on non-numeric text. That exception is not caught here and ends the
                ' import in ImportDocument's Catch.
                If CatalogosNomina.CLS_Catalogos.CLS_TipoRegimen.VerifyCode(CInt(Value)) Then

                    ' The catalog is checked on the integer, and the value is stored padded, so
                    ' "2" is stored as "002".
                    Value = FillValues(Value)
                    Return Value

                Else
                    ErroMessage = String.Format("{0} (Verificar el campo TipoRegimen del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoRegimen.)" & vbCrLf & " ", ErroMessage)
                End If

            Case "Banco"

                If String.IsNullOrWhiteSpace(Value) = False Then

                    ' Unlike TipoRegimen, the bank code is padded before the catalog lookup, so
                    ' "2" is looked up as "002".
                    Value = FillValues(Value)

                    If CatalogosNomina.CLS_Catalogos.CLS_Bancos.VerifyCode(Value) = False Then
                        ErroMessage = String.Format("{0} (Verificar el campo Banco del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de bancos.)" & vbCrLf & " ", ErroMessage)
                    Else
                        Return Value
                    End If

                End If

            Case "RiesgoPuesto"

                If String.IsNullOrWhiteSpace(Value) = False Then

                    If CatalogosNomina.CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(CInt(Value)) Then

                        Value = FillValues(Value)
                        Return Value

                    Else
                        ErroMessage = String.Format("{0} (Verificar el campo RiesgoPuesto del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de RiesgoPuesto.)" & vbCrLf & " ", ErroMessage)
                    End If

                End If

            Case "TipoPercepcion_Deduccion"

                ' Padding runs even on blank input, so an empty value is looked up as "000".
                Value = FillValues(Value)

                If CatalogosNomina.CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Value) = False Then
                    ErroMessage = String.Format("{0} (Verificar el campo TipoPercepcion_Deduccion del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoPercepcion_Deduccion. " & vbCrLf & "", ErroMessage)
                Else
                    Return Value
                End If

            Case "CLABE"

                If String.IsNullOrWhiteSpace(Value) = False Then

                    ' Only the length is checked, not whether the characters are digits.
                    If Value.Length <> 18 Then
                        ErroMessage = String.Format("{0} (Verificar el campo CLABE del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbCrLf & " ", ErroMessage)
                    Else
                        Return Value
                    End If

                End If

            Case "Clave"

                ' Clave is accepted as-is after padding and never produces a message.
                Value = FillValues(Value)
                Return Value

            Case "Curp"

                ' Length must be exactly 18 characters.
                If Value.Length <> 18 Then
                    ErroMessage = String.Format("{0} (Verificar el campo Curp del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbCrLf & " ", ErroMessage)
                Else
                    Return Value
                End If

            Case "RFC"

                ' Length must be exactly 13 characters. The message quotes the RFC field, which
                ' holds the same value being checked.
                If Value.Length <> 13 Then
                    ErroMessage = String.Format("{0} (Verificar el campo RFC del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 13 digitos.)" & vbCrLf & " ", ErroMessage)
                Else
                    Return Value
                End If

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Trims the value and left-pads it with zeros to at least 3 characters. "7" becomes "007",
    ''' "12" becomes "012", "" becomes "000", and "1234" is unchanged.
    ''' </summary>
    Private Function FillValues(ByVal Value As String) As String

        Dim Returns As String = String.Empty

        Returns = Value.Trim()

        If Returns.Length < 3 Then
            While Returns.Length < 3
                Returns = String.Format("0{0}", Returns)
            End While
        End If

        Return Returns

    End Function

    ''' <summary>
    ''' Returns the elements padded with empty strings up to Size, so absent trailing fields read
    ''' as blank.
    ''' </summary>
    Friend Shared Function PadFields(ByVal Fields() As String, ByVal Size As Integer) As String()

        ' Returns the same array when it is already long enough, so arrays longer than Size are
        ' neither copied nor cut.
        If Fields.Length >= Size Then
            Return Fields
        End If

        ' Appends empty strings for the missing slots. For example, 8 elements padded to 26 gain
        ' 18 blanks.
        Return Fields.Concat(Enumerable.Repeat(String.Empty, Size - Fields.Length)).ToArray()

    End Function

    ''' <summary>
    ''' Checks the field count for the line's tag, including the tag itself. It returns True when
    ''' the count fits and throws with a line and group message when it does not. Tags with no Case
    ''' here fall through to False.
    ''' </summary>
    Private Function Validatelength(ByVal Split() As String, ByVal Grupo As Integer, ByVal LineCounter As Integer) As Boolean

        Try

            Select Case Split(0).ToString().ToUpper()

                Case "FE"

                    If Split.Length = 25 Then
                        Return True
                    Else
                        ' The message counts positions without the tag, so 25 elements are
                        ' described as 24 positions.
                        Throw New Exception("Linea: " & LineCounter.ToString & ": la longitud del apartado " & "FE en el grupo " & Grupo & " debe ser de 24 posiciones. favor de verificarlo.")
                    End If

                Case "FD"

                    If Split.Length = 2 Then
                        Return True
                    Else
                        Throw New Exception("Linea: " & LineCounter.ToString & ": La longitud del apartado " & "FD en el grupo " & Grupo & " debe ser de 1 posicion. Favor de verificarlo")
                    End If

                Case "GT"

                    If Split.Length = 22 Then
                        Return True
                    Else
                        Throw New Exception("Linea: " & LineCounter.ToString & ": La longitud del apartado " & "GT en el grupo " & Grupo & " debe ser de 21 posiciones. Favor de verificarlos. ")
                    End If

                Case "DE"

                    ' DE lines are accepted at any length. ImportDocument pads them to 21 before
                    ' reading.
                    Return True

                Case "DP"

                    ' DP and DD accept any count of 6 or more, because their optional extras are
                    ' padded later.
                    If Split.Length >= 6 Then
                        Return True
                    Else
                        Throw New Exception("Linea: " & LineCounter.ToString & ": " & "La longitud del apartado " & "DP en el grupo " & Grupo & " debe ser de minimo 5 posiciones. Favor de verificarlos. ")
                    End If

                Case "DD"

                    If Split.Length >= 6 Then
                        Return True
                    Else

                        Throw New Exception("Linea: " & LineCounter.ToString & ": " & "La longitud del apartado " & "DD en el grupo " & Grupo & " debe ser de minimo 6 posiciones. Favor de verificarlos. ")
                    End If

                Case "DI"

                    ' DI and DH require an exact count, so an extra trailing pipe makes the line
                    ' fail.
                    If Split.Length = 4 Then
                        Return True
                    Else
                        Throw New Exception("Linea: " & LineCounter.ToString & ": " & "La longitud del apartado " & "DI en el grupo " & Grupo & " debe ser de 3 posiciones. Favor de verificarlos. ")
                    End If

                Case "DH"

                    If Split.Length = 5 Then
                        Return True
                    Else
                        Throw New Exception("Linea: " & LineCounter.ToString & ": " & "La longitud del apartado " & "DH en el grupo " & Grupo & " debe ser de 4 posiciones. Favor de verificarlos. ")
                    End If

            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return False

    End Function

End Class
End Namespace
