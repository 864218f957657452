''' <summary>
''' Form that imports an invoice interface file into the staging tables and then shows the
''' account-statement report.
''' </summary>
Public Class INTDAT

    ''' <summary>
    ''' Flag shared by Leer and the five insert methods. Leer sets it to False before reading. Each
    ''' insert's Catch sets it to True, and so does Leer's own Catch. Leer's Finally then reads it
    ''' to decide whether to show the success message. It is a field rather than a return value, so
    ''' one failed line anywhere in the file is enough to suppress that message for the whole run.
    ''' LimpiaTablasSQL never changes it.
    ''' </summary>
    Private HuboError As Boolean

    ''' <summary>
    ''' Picks the input file. A chosen path locks the text box and enables the import button. Cancel
    ''' disables the import button but leaves the text box as it was.
    ''' </summary>
    Private Sub btnRuta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRuta.Click
        ' A new dialog is built on every click. No filter or initial folder is set, so the user
        ' can choose any file. Leer later reads whatever is chosen as fixed-width text, with no
        ' check on its format.
        Dim ofd As New OpenFileDialog()
        Dim r As DialogResult

        ' ShowDialog blocks until the dialog is closed. r is OK only when the user confirmed a
        ' file; closing the window or pressing Cancel returns a different result and takes the
        ' Else branch.
        r = ofd.ShowDialog()
        If r = DialogResult.OK Then
            ' FileName is the full path of the chosen file. It reaches Leer unchanged through
            ' Button1_Click, which reads txtRuta.Text.
            txtRuta.Text = ofd.FileName
            ' The box is disabled so the import always runs on a path that came from the dialog,
            ' not on hand-typed text.
            txtRuta.Enabled = False
            ' Among the event handlers shown, this is the only place that enables Button1.
            ' INTDAT_Load and the Cancel branch both disable it, so the import can start only
            ' after a file has been confirmed in the dialog.
            Button1.Enabled = True
        Else
            ' Suppose the user picks a file and then opens the dialog again and cancels. The text
            ' box still shows the earlier path and stays disabled, but the import button turns
            ' off, so that path cannot be imported until a file is chosen again.
            Button1.Enabled = False
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole fixed-width file one line at a time and writes one stored-procedure call per
    ''' line, in file order. Every field is passed as the raw substring with its padding, and
    ''' nothing is trimmed or converted to a number or date here.
    ''' </summary>
    Private Sub Leer(ByVal ruta As String)
        ' StreamReader(path) decodes as UTF-8 unless a byte-order mark says otherwise. The Mid
        ' positions below count decoded characters, not bytes.
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(ruta)
        ' Holds the current line. It becomes Nothing once ReadLine passes the last line, and that
        ' Nothing value is what ends the loop.
        Dim linea As String = ""

        'Columnas del INTDAT
        Dim HD_BK_TYPE As String = ""
        ' Every local in this block is overwritten by Mid each time a line of its own type is
        ' read. Each branch assigns all of its fields before its insert, so a value from an
        ' earlier line of the same type never carries into the next record.
        Dim HD_COMP As String = ""
        Dim HD_SUB As String = ""
        Dim HD_RECMINDT As String = ""

        Dim HD_DOCNO As String = ""
        Dim HD_RECTYPE As String = ""
        Dim HD_FREE1 As String = ""
        Dim HD_COMP_TST As String = ""
        Dim HD_DOCTYPE As String = ""
        Dim HD_CREDNOTE As String = ""
        Dim HD_DOCDT As String = ""
        Dim HD_DOCPROT As String = ""
        Dim HD_DOCPROG As String = ""
        Dim HD_FREE2 As String = ""
        Dim HD_VATEXE As String = ""
        Dim HD_VATEXESP As String = ""
        Dim HD_DOCCUST As String = ""
        Dim HD_CHARTACC As String = ""
        Dim HD_ACCOUNT As String = ""
        Dim HD_DEBCRE As String = ""
        Dim HD_DOCUR As String = ""
        Dim HD_DEDOCUR As String = ""
        Dim HD_AMDOCUR As String = ""
        Dim HD_TXDOCUR As String = ""
        Dim HD_VADOCUR As String = ""
        Dim HD_LOCUR As String = ""
        Dim HD_DELOCUR As String = ""
        Dim HD_AMLOCUR As String = ""
        Dim HD_TXLOCUR As String = ""
        Dim HD_VALOCUR As String = ""
        Dim HD_EXCHRATE As String = ""
        Dim HD_PAYCODE As String = ""
        Dim HD_PAYT As String = ""
        Dim HD_PAYTSP As String = ""
        Dim HD_DUEDTNO As String = ""
        Dim HD_LASTDUEDT As String = ""
        Dim HD_DISDUEDT As String = ""
        Dim HD_PEDISDUE As String = ""
        Dim HD_AMDISDUE As String = ""
        Dim HD_GROUP As String = ""

        ' Tail of the header layout, kept as raw text. It is stored with its padding so the full
        ' record reaches the table even though its content is not split into fields here.
        Dim HD_FREE3 As String = ""
        '---------------------------------------------------------------
        '----------CUANDO REGISTROS VALOR B-----------------------------
        Dim PT_BK_TYPE As String = ""
        Dim PT_COMP As String = ""
        Dim PT_SUB As String = ""
        Dim PT_RECMINDT As String = ""
        Dim PT_DOCNO As String = ""
        Dim PT_RECTYPE As String = ""
        Dim PT_FREE1 As String = ""


        ' Twelve triples follow, one per payment slot. Each holds a due date, an amount in
        ' document currency and an amount in local currency. All twelve are filled from every B
        ' line, even when the line leaves later slots blank.
        Dim PT_01_DUEDT As String = ""
        Dim PT_01_AMDOCUR As String = ""
        Dim PT_01_AMLOCUR As String = ""

        Dim PT_02_DUEDT As String = ""
        Dim PT_02_AMDOCUR As String = ""
        Dim PT_02_AMLOCUR As String = ""

        Dim PT_03_DUEDT As String = ""
        Dim PT_03_AMDOCUR As String = ""
        Dim PT_03_AMLOCUR As String = ""

        Dim PT_04_DUEDT As String = ""
        Dim PT_04_AMDOCUR As String = ""
        Dim PT_04_AMLOCUR As String = ""

        Dim PT_05_DUEDT As String = ""
        Dim PT_05_AMDOCUR As String = ""
        Dim PT_05_AMLOCUR As String = ""

        Dim PT_06_DUEDT As String = ""
        Dim PT_06_AMDOCUR As String = ""
        Dim PT_06_AMLOCUR As String = ""

        Dim PT_07_DUEDT As String = ""
        Dim PT_07_AMDOCUR As String = ""
        Dim PT_07_AMLOCUR As String = ""

        Dim PT_08_DUEDT As String = ""
        Dim PT_08_AMDOCUR As String = ""
        Dim PT_08_AMLOCUR As String = ""

        Dim PT_09_DUEDT As String = ""
        Dim PT_09_AMDOCUR As String = ""
        Dim PT_09_AMLOCUR As String = ""

        Dim PT_10_DUEDT As String = ""
        Dim PT_10_AMDOCUR As String = ""
        Dim PT_10_AMLOCUR As String = ""

        Dim PT_11_DUEDT As String = ""
        Dim PT_11_AMDOCUR As String = ""
        Dim PT_11_AMLOCUR As String = ""

        Dim PT_12_DUEDT As String = ""
        Dim PT_12_AMDOCUR As String = ""
        Dim PT_12_AMLOCUR As String = ""
        Dim PT_FREE2 As String = ""


        ' VAT-line fields. VC_FREE01 here is the 30-39 gap after the shared key, while VC_FREE1
        ' further down is the tail at the end of the line. The two names differ only by the zero.
        Dim VC_BK_TYPE As String = ""
        Dim VC_COMP As String = ""
        Dim VC_SUB As String = ""
        Dim VC_RECMINDT As String = ""
        Dim VC_DOCNO As String = ""
        Dim VC_RECTYPE As String = ""
        Dim VC_FREE01 As String = ""


        ' Only the shared key of an L line is declared here. Its body fields are declared further
        ' down, after the VAT groups, but both sets are filled in the same branch.
        Dim LN_BK_TYPE As String = ""
        Dim LN_COMP As String = ""
        Dim LN_SUB As String = ""
        Dim LN_RECMINDT As String = ""
        Dim LN_DOCNO As String = ""
        Dim LN_RECTYPE As String = ""
        Dim LN_FREE1 As String = ""


        ' Seven VAT groups, each with a code, a local code, a rate and four 15-column amounts. All
        ' seven are sent on every C line, whether or not the line fills them.
        Dim VC_01_VATCODE As String = ""
        Dim VC_01_LOVATCODE As String = ""
        Dim VC_01_VATRATE As String = ""
        Dim VC_01_TXDOCUR As String = ""
        Dim VC_01_VADOCUR As String = ""
        Dim VC_01_TXLOCUR As String = ""
        Dim VC_01_VALOCUR As String = ""

        Dim VC_02_VATCODE As String = ""
        Dim VC_02_LOVATCODE As String = ""
        Dim VC_02_VATRATE As String = ""
        Dim VC_02_TXDOCUR As String = ""
        Dim VC_02_VADOCUR As String = ""
        Dim VC_02_TXLOCUR As String = ""
        Dim VC_02_VALOCUR As String = ""

        Dim VC_03_VATCODE As String = ""
        Dim VC_03_LOVATCODE As String = ""
        Dim VC_03_VATRATE As String = ""
        Dim VC_03_TXDOCUR As String = ""
        Dim VC_03_VADOCUR As String = ""
        Dim VC_03_TXLOCUR As String = ""
        Dim VC_03_VALOCUR As String = ""

        Dim VC_04_VATCODE As String = ""
        Dim VC_04_LOVATCODE As String = ""
        Dim VC_04_VATRATE As String = ""
        Dim VC_04_TXDOCUR As String = ""
        Dim VC_04_VADOCUR As String = ""
        Dim VC_04_TXLOCUR As String = ""
        Dim VC_04_VALOCUR As String = ""

        Dim VC_05_VATCODE As String = ""
        Dim VC_05_LOVATCODE As String = ""
        Dim VC_05_VATRATE As String = ""
        Dim VC_05_TXDOCUR As String = ""
        Dim VC_05_VADOCUR As String = ""
        Dim VC_05_TXLOCUR As String = ""
        Dim VC_05_VALOCUR As String = ""

        Dim VC_06_VATCODE As String = ""
        Dim VC_06_LOVATCODE As String = ""
        Dim VC_06_VATRATE As String = ""
        Dim VC_06_TXDOCUR As String = ""
        Dim VC_06_VADOCUR As String = ""
        Dim VC_06_TXLOCUR As String = ""
        Dim VC_06_VALOCUR As String = ""

        Dim VC_07_VATCODE As String = ""
        Dim VC_07_LOVATCODE As String = ""
        Dim VC_07_VATRATE As String = ""
        Dim VC_07_TXDOCUR As String = ""
        Dim VC_07_VADOCUR As String = ""
        Dim VC_07_TXLOCUR As String = ""
        Dim VC_07_VALOCUR As String = ""
        Dim VC_FREE1

        ' Body of an L line: account and description, debit/credit flag, the two amounts, and
        ' agent code and description. Each is a fixed slice starting at column 40.
        Dim LN_ACCOUNT As String = ""
        Dim LN_ACC_DESCR As String = ""
        Dim LN_DEBCRE As String = ""
        Dim LN_AMDOCUR As String = ""
        Dim LN_AMLOCUR As String = ""
        Dim LN_AGENTE As String = ""
        Dim LN_AGENTE_DESCR As String = ""
        Dim LN_FREE2 As String = ""

        '----------------------------------------------------------------------

        Dim CH_BK_TYPE As String = ""
        ' Fields of any line whose column 29 is none of A, B, C or L. These lines go through
        ' InsertaSQL_CHECKING instead of the linked inserts.
        Dim CH_COMP As String = ""
        Dim CH_SUB As String = ""
        Dim CH_RECMINDT As String = ""
        Dim CH_FREE1 As String = ""
        Dim CH_RECTYPE As String = ""
        Dim CH_FREE2 As String = ""
        Dim CH_TOTREC As String = ""
        Dim CH_FREE3 As String = ""

        ' Header counter passed as ID_LIGA. It starts at 0 and goes up by one for each A line in
        ' file order.
        Dim I As Integer
        I = 0
        ' The reset keeps a failure from an earlier run on this form from suppressing the success
        ' message of this one.
        HuboError = False

        ' The Try spans the table clearing and the whole loop. An exception that the inserts do
        ' not catch themselves, such as a read error from the stream, stops reading at that line.
        ' Rows already inserted stay, and the lines after it are not loaded.
        Try

            ' The staging tables are cleared before the first line is read, so each run replaces
            ' the data of the last one. If clearing fails, a message is shown and reading still
            ' goes on.
            LimpiaTablasSQL()
            ' Do...Loop Until tests after the body, so ReadLine runs at least once. For an empty
            ' file the first call returns Nothing and nothing is inserted. The tables have already
            ' been cleared, and the success message still appears because no error was flagged.
            Do
                ' ReadLine returns Nothing only at end of file. The check below keeps that final
                ' Nothing from being parsed, and the Loop Until condition then ends the loop.
                linea = sr.ReadLine

                ' An empty line is "" rather than Nothing, so it passes this test. Mid of "" at
                ' column 29 gives "", which matches none of A, B, C or L. The line therefore lands
                ' in the checking branch and is inserted as a checking row with every field empty.
                If linea IsNot Nothing Then


                    ' Column 29 alone selects the layout. The nested Ifs test A, then B, then C,
                    ' then L. Anything else, including a space or a line shorter than 29
                    ' characters, falls through to the checking branch.
                    If Mid(linea, 29, 1) = "A" Then

                        'Columnas del INTDAT/tamaño y posición en linea
                        I = I + 1

                        ' Columns 1 to 29 form a shared key in every A, B, C and L line: BK_TYPE
                        ' 1-4, COMP 5-6, SUB 7-8, RECMINDT 9-16, DOCNO 17-28 and RECTYPE 29. Mid
                        ' is 1-based and never throws on a short line. Fields past the end of the
                        ' line come back as "" and a field cut by the end comes back partial, so a
                        ' truncated line is stored, not rejected.
                        HD_BK_TYPE = Mid(linea, 1, 4)
                        HD_COMP = Mid(linea, 5, 2)
                        HD_SUB = Mid(linea, 7, 2)
                        HD_RECMINDT = Mid(linea, 9, 8)
                        HD_DOCNO = Mid(linea, 17, 12)
                        HD_RECTYPE = Mid(linea, 29, 1)
                        HD_FREE1 = Mid(linea, 30, 10)
                        ' From here on, each start column is the previous start plus the previous
                        ' width. For example, FREE1 occupies 30-39, so the company test field
                        ' starts at 40 and the document type at 42.
                        HD_COMP_TST = Mid(linea, 40, 2)
                        HD_DOCTYPE = Mid(linea, 42, 1)
                        HD_CREDNOTE = Mid(linea, 43, 1)
                        HD_DOCDT = Mid(linea, 44, 8)
                        HD_DOCPROT = Mid(linea, 52, 1)
                        HD_DOCPROG = Mid(linea, 53, 7)
                        HD_FREE2 = Mid(linea, 60, 10)
                        HD_VATEXE = Mid(linea, 70, 3)
                        HD_VATEXESP = Mid(linea, 73, 4)
                        HD_DOCCUST = Mid(linea, 77, 6)
                        HD_CHARTACC = Mid(linea, 83, 2)
                        ' Account occupies 85-114 (85 + 30 = 115), so the debit/credit flag sits
                        ' at 115 and the document currency code at 116-118.
                        HD_ACCOUNT = Mid(linea, 85, 30)
                        HD_DEBCRE = Mid(linea, 115, 1)
                        HD_DOCUR = Mid(linea, 116, 3)
                        HD_DEDOCUR = Mid(linea, 119, 2)
                        ' The amounts and the exchange rate are 15 characters each and are passed
                        ' as text exactly as they appear. Any sign, decimals or leading zeros are
                        ' handled on the database side, not here.
                        HD_AMDOCUR = Mid(linea, 121, 15)
                        HD_TXDOCUR = Mid(linea, 136, 15)
                        HD_VADOCUR = Mid(linea, 151, 15)
                        HD_LOCUR = Mid(linea, 166, 3)
                        HD_DELOCUR = Mid(linea, 169, 2)
                        HD_AMLOCUR = Mid(linea, 171, 15)
                        HD_TXLOCUR = Mid(linea, 186, 15)
                        HD_VALOCUR = Mid(linea, 201, 15)
                        HD_EXCHRATE = Mid(linea, 216, 15)
                        HD_PAYCODE = Mid(linea, 231, 3)
                        HD_PAYT = Mid(linea, 234, 4)
                        HD_PAYTSP = Mid(linea, 238, 4)
                        HD_DUEDTNO = Mid(linea, 242, 2)
                        HD_LASTDUEDT = Mid(linea, 244, 8)
                        HD_DISDUEDT = Mid(linea, 252, 8)
                        HD_PEDISDUE = Mid(linea, 260, 5)
                        HD_AMDISDUE = Mid(linea, 265, 15)
                        ' Group occupies 280-282, which leaves 283 as the first column of the free
                        ' tail.
                        HD_GROUP = Mid(linea, 280, 3)

                        ' The header layout is contiguous up to column 550. This last field runs
                        ' 283 + 268 - 1 = 550, the same end column used by the B, C and L layouts.
                        HD_FREE3 = Mid(linea, 283, 268)

                        ' Each insert opens its own connection and handles its own errors. A
                        ' failed record shows a message and reading goes on with the next line.
                        ' There is no shared transaction, so records inserted earlier stay in the
                        ' tables.
                        InsertaSQL(I, HD_BK_TYPE, HD_COMP, HD_SUB, HD_RECMINDT, HD_DOCNO, HD_RECTYPE, HD_FREE1, HD_COMP_TST, HD_DOCTYPE, HD_CREDNOTE, HD_DOCDT, HD_DOCPROT, HD_DOCPROG, HD_FREE2, HD_VATEXE, HD_VATEXESP, HD_DOCCUST, HD_CHARTACC, HD_ACCOUNT, HD_DEBCRE, HD_DOCUR, HD_DEDOCUR, HD_AMDOCUR, HD_TXDOCUR, HD_VADOCUR, HD_LOCUR, HD_DELOCUR, HD_AMLOCUR, HD_TXLOCUR, HD_VALOCUR, HD_EXCHRATE, HD_PAYCODE, HD_PAYT, HD_PAYTSP, HD_DUEDTNO, HD_LASTDUEDT, HD_DISDUEDT, HD_PEDISDUE, HD_AMDISDUE, HD_GROUP, HD_FREE3)

                    Else
                        ' Reached only when column 29 is not A. The B layout reuses the same 1-29
                        ' key and the same 30-39 gap as the header.
                        If Mid(linea, 29, 1) = "B" Then
                            '----------------------------------------------------------------------
                            ' PAYMENT SCADENZE .. All 
                            '-----------------------------------------------------------------------
                            PT_BK_TYPE = Mid(linea, 1, 4)
                            PT_COMP = Mid(linea, 5, 2)
                            PT_SUB = Mid(linea, 7, 2)
                            PT_RECMINDT = Mid(linea, 9, 8)
                            PT_DOCNO = Mid(linea, 17, 12)
                            PT_RECTYPE = Mid(linea, 29, 1)
                            ' Because the key and this gap match the header, the data of B, C and
                            ' L lines always starts at column 40.
                            PT_FREE1 = Mid(linea, 30, 10)


                            ' The twelve payment slots each take 38 columns: an 8-column due date
                            ' plus two 15-column amounts. Slot n starts at 40 + 38 * (n - 1), so
                            ' slot 12 starts at 40 + 38 * 11 = 458. To add or move a slot, shift
                            ' every later start by the same step.
                            PT_01_DUEDT = Mid(linea, 40, 8)
                            ' Slot 1 takes 40-47 for the due date, 48-62 for the document-currency
                            ' amount and 63-77 for the local amount. Slot 2 therefore begins at
                            ' 78, which is 40 + 38.
                            PT_01_AMDOCUR = Mid(linea, 48, 15)
                            PT_01_AMLOCUR = Mid(linea, 63, 15)


                            PT_02_DUEDT = Mid(linea, 78, 8)
                            PT_02_AMDOCUR = Mid(linea, 86, 15)
                            PT_02_AMLOCUR = Mid(linea, 101, 15)

                            PT_03_DUEDT = Mid(linea, 116, 8)
                            PT_03_AMDOCUR = Mid(linea, 124, 15)
                            PT_03_AMLOCUR = Mid(linea, 139, 15)

                            PT_04_DUEDT = Mid(linea, 154, 8)
                            PT_04_AMDOCUR = Mid(linea, 162, 15)
                            PT_04_AMLOCUR = Mid(linea, 177, 15)

                            PT_05_DUEDT = Mid(linea, 192, 8)
                            PT_05_AMDOCUR = Mid(linea, 200, 15)
                            PT_05_AMLOCUR = Mid(linea, 215, 15)

                            PT_06_DUEDT = Mid(linea, 230, 8)
                            PT_06_AMDOCUR = Mid(linea, 238, 15)
                            PT_06_AMLOCUR = Mid(linea, 253, 15)

                            PT_07_DUEDT = Mid(linea, 268, 8)
                            PT_07_AMDOCUR = Mid(linea, 276, 15)
                            PT_07_AMLOCUR = Mid(linea, 291, 15)

                            PT_08_DUEDT = Mid(linea, 306, 8)
                            PT_08_AMDOCUR = Mid(linea, 314, 15)
                            PT_08_AMLOCUR = Mid(linea, 329, 15)

                            PT_09_DUEDT = Mid(linea, 344, 8)
                            PT_09_AMDOCUR = Mid(linea, 352, 15)
                            PT_09_AMLOCUR = Mid(linea, 367, 15)

                            PT_10_DUEDT = Mid(linea, 382, 8)
                            PT_10_AMDOCUR = Mid(linea, 390, 15)
                            PT_10_AMLOCUR = Mid(linea, 405, 15)

                            PT_11_DUEDT = Mid(linea, 420, 8)
                            PT_11_AMDOCUR = Mid(linea, 428, 15)
                            PT_11_AMLOCUR = Mid(linea, 443, 15)

                            ' Slot 12's local amount ends at 481 + 15 - 1 = 495, just before the
                            ' tail.
                            PT_12_DUEDT = Mid(linea, 458, 8)
                            PT_12_AMDOCUR = Mid(linea, 466, 15)
                            PT_12_AMLOCUR = Mid(linea, 481, 15)

                            ' After slot 12 ends at 495, the tail runs 496 + 55 - 1 = 550.
                            PT_FREE2 = Mid(linea, 496, 55)

                            ' The B, C and L inserts pass the current value of I, which links them
                            ' to the nearest header above them in the file.
                            InsertaSQL_B(I, PT_BK_TYPE, PT_COMP, PT_SUB, PT_RECMINDT, PT_DOCNO, PT_RECTYPE, PT_FREE1, PT_01_DUEDT, PT_01_AMDOCUR, PT_01_AMLOCUR, PT_02_DUEDT, PT_02_AMDOCUR, PT_02_AMLOCUR, PT_03_DUEDT, PT_03_AMDOCUR, PT_03_AMLOCUR, PT_04_DUEDT, PT_04_AMDOCUR, PT_04_AMLOCUR, PT_05_DUEDT, PT_05_AMDOCUR, PT_05_AMLOCUR, PT_06_DUEDT, PT_06_AMDOCUR, PT_06_AMLOCUR, PT_07_DUEDT, PT_07_AMDOCUR, PT_07_AMLOCUR, PT_08_DUEDT, PT_08_AMDOCUR, PT_08_AMLOCUR, PT_09_DUEDT, PT_09_AMDOCUR, PT_09_AMLOCUR, PT_10_DUEDT, PT_10_AMDOCUR, PT_10_AMLOCUR, PT_11_DUEDT, PT_11_AMDOCUR, PT_11_AMLOCUR, PT_12_DUEDT, PT_12_AMDOCUR, PT_12_AMLOCUR, PT_FREE2)

                        Else
                            ' Reached only for lines whose column 29 is neither A nor B.
                            If Mid(linea, 29, 1) = "C" Then
                                ' VAT  DETAILS
                                '----------------------------------------------------------------------


                                VC_BK_TYPE = Mid(linea, 1, 4)
                                VC_COMP = Mid(linea, 5, 2)
                                VC_SUB = Mid(linea, 7, 2)
                                VC_RECMINDT = Mid(linea, 9, 8)
                                VC_DOCNO = Mid(linea, 17, 12)
                                VC_RECTYPE = Mid(linea, 29, 1)
                                VC_FREE01 = Mid(linea, 30, 10)


                                ' Group 1 is 2 + 4 + 5 + 15 * 4 = 71 columns wide, so group 2
                                ' starts at 40 + 71 = 111. Each start below is an absolute column,
                                ' so changing one width means recomputing every later start by
                                ' hand.
                                VC_01_VATCODE = Mid(linea, 40, 2)                    '   2   '   
                                VC_01_LOVATCODE = Mid(linea, 42, 4)              '   4   '   
                                VC_01_VATRATE = Mid(linea, 46, 5)                    '   5   '   
                                VC_01_TXDOCUR = Mid(linea, 51, 15)               '  15   '   
                                VC_01_VADOCUR = Mid(linea, 66, 15)               '  15   '   
                                VC_01_TXLOCUR = Mid(linea, 81, 15)               '  15   '   
                                VC_01_VALOCUR = Mid(linea, 96, 15)               '  15   '   

                                ' Group 2 begins at 111, right after group 1's last amount, which
                                ' ends at 96 + 15 - 1 = 110.
                                VC_02_VATCODE = Mid(linea, 111, 2)                   '   2   '  
                                VC_02_LOVATCODE = Mid(linea, 113, 4)             '   4   '  
                                VC_02_VATRATE = Mid(linea, 117, 5)               '   5   '  
                                VC_02_TXDOCUR = Mid(linea, 122, 15)              '  15   '  
                                VC_02_VADOCUR = Mid(linea, 137, 15)              '  15   '  
                                VC_02_TXLOCUR = Mid(linea, 152, 15)              '  15   '  
                                VC_02_VALOCUR = Mid(linea, 167, 15)              '  15   '  

                                VC_03_VATCODE = Mid(linea, 182, 2)               '   2   '  
                                VC_03_LOVATCODE = Mid(linea, 184, 4)         '   4   '  
                                VC_03_VATRATE = Mid(linea, 186, 5)               '   5   '  
                                VC_03_TXDOCUR = Mid(linea, 191, 15)              '  15   '  
                                VC_03_VADOCUR = Mid(linea, 206, 15)              '  15   '  
                                VC_03_TXLOCUR = Mid(linea, 221, 15)              '  15   '  
                                VC_03_VALOCUR = Mid(linea, 236, 15)              '  15   '  

                                VC_04_VATCODE = Mid(linea, 251, 2)               '   2   '  
                                VC_04_LOVATCODE = Mid(linea, 253, 4)         '   4   '  
                                VC_04_VATRATE = Mid(linea, 257, 5)               '   5   '  
                                VC_04_TXDOCUR = Mid(linea, 262, 15)              '  15   '  
                                VC_04_VADOCUR = Mid(linea, 277, 15)              '  15   '  
                                VC_04_TXLOCUR = Mid(linea, 292, 15)              '  15   '  
                                VC_04_VALOCUR = Mid(linea, 307, 15)              '  15   '  

                                VC_05_VATCODE = Mid(linea, 322, 2)               '   2   '  
                                VC_05_LOVATCODE = Mid(linea, 324, 4)         '   4   '  
                                VC_05_VATRATE = Mid(linea, 328, 5)               '   5   '  
                                VC_05_TXDOCUR = Mid(linea, 333, 15)              '  15   '  
                                VC_05_VADOCUR = Mid(linea, 348, 15)              '  15   '  
                                VC_05_TXLOCUR = Mid(linea, 363, 15)              '  15   '  
                                VC_05_VALOCUR = Mid(linea, 378, 15)              '  15   '  

                                VC_06_VATCODE = Mid(linea, 393, 2)               '   2   '  
                                VC_06_LOVATCODE = Mid(linea, 395, 4)         '   4   '  
                                VC_06_VATRATE = Mid(linea, 399, 5)               '   5   '  
                                VC_06_TXDOCUR = Mid(linea, 404, 15)              '  15   '  
                                VC_06_VADOCUR = Mid(linea, 419, 15)              '  15   '  
                                VC_06_TXLOCUR = Mid(linea, 434, 15)              '  15   '  
                                VC_06_VALOCUR = Mid(linea, 449, 15)              '  15   '  

                                VC_07_VATCODE = Mid(linea, 464, 2)               '   2   '  
                                VC_07_LOVATCODE = Mid(linea, 466, 4)         '   4   '  
                                VC_07_VATRATE = Mid(linea, 470, 5)               '   5   '  
                                VC_07_TXDOCUR = Mid(linea, 475, 15)              '  15   '  
                                VC_07_VADOCUR = Mid(linea, 490, 15)              '  15   '  
                                VC_07_TXLOCUR = Mid(linea, 505, 15)              '  15   '  
                                VC_07_VALOCUR = Mid(linea, 520, 15)              '  15   '  
                                ' The VAT tail runs 535 + 16 - 1 = 550.
                                VC_FREE1 = Mid(linea, 535, 16)

                                InsertaSQL_C(I, VC_BK_TYPE, VC_COMP, VC_SUB, VC_RECMINDT, VC_DOCNO, VC_RECTYPE, VC_FREE01, VC_01_VATCODE, VC_01_LOVATCODE, VC_01_VATRATE, VC_01_TXDOCUR, VC_01_VADOCUR, VC_01_TXLOCUR, VC_01_VALOCUR, VC_02_VATCODE, VC_02_LOVATCODE, VC_02_VATRATE, VC_02_TXDOCUR, VC_02_VADOCUR, VC_02_TXLOCUR, VC_02_VALOCUR, VC_03_VATCODE, VC_03_LOVATCODE, VC_03_VATRATE, VC_03_TXDOCUR, VC_03_VADOCUR, VC_03_TXLOCUR, VC_03_VALOCUR, VC_04_VATCODE, VC_04_LOVATCODE, VC_04_VATRATE, VC_04_TXDOCUR, VC_04_VADOCUR, VC_04_TXLOCUR, VC_04_VALOCUR, VC_05_VATCODE, VC_05_LOVATCODE, VC_05_VATRATE, VC_05_TXDOCUR, VC_05_VADOCUR, VC_05_TXLOCUR, VC_05_VALOCUR, VC_06_VATCODE, VC_06_LOVATCODE, VC_06_VATRATE, VC_06_TXDOCUR, VC_06_VADOCUR, VC_06_TXLOCUR, VC_06_VALOCUR, VC_07_VATCODE, VC_07_LOVATCODE, VC_07_VATRATE, VC_07_TXDOCUR, VC_07_VADOCUR, VC_07_TXLOCUR, VC_07_VALOCUR, VC_FREE1)
                            Else
                                ' Last specific type tested. A line failing this test, whatever
                                ' its column 29 holds, is treated as a checking record.
                                If Mid(linea, 29, 1) = "L" Then

                                    'LINE DETAILS-03
                                    '----------------------------------------------------------------------

                                    LN_BK_TYPE = Mid(linea, 1, 4)
                                    LN_COMP = Mid(linea, 5, 2)
                                    LN_SUB = Mid(linea, 7, 2)
                                    LN_RECMINDT = Mid(linea, 9, 8)
                                    LN_DOCNO = Mid(linea, 17, 12)
                                    LN_RECTYPE = Mid(linea, 29, 1)
                                    LN_FREE1 = Mid(linea, 30, 10)

                                    ' Account occupies 40-69 and its description 70-99, so the
                                    ' debit/credit flag is at 100 and the two amounts at 101-115
                                    ' and 116-130.
                                    LN_ACCOUNT = Mid(linea, 40, 30)
                                    LN_ACC_DESCR = Mid(linea, 70, 30)
                                    LN_DEBCRE = Mid(linea, 100, 1)
                                    LN_AMDOCUR = Mid(linea, 101, 15)
                                    LN_AMLOCUR = Mid(linea, 116, 15)
                                    LN_AGENTE = Mid(linea, 131, 3)
                                    ' Agent code occupies 131-133, and the 30-column description
                                    ' runs 134-163.
                                    LN_AGENTE_DESCR = Mid(linea, 134, 30)

                                    ' After the agent description ends at 163, the tail runs 164 +
                                    ' 387 - 1 = 550.
                                    LN_FREE2 = Mid(linea, 164, 387)

                                    InsertaSQL_L(I, LN_BK_TYPE, LN_COMP, LN_SUB, LN_RECMINDT, LN_DOCNO, LN_RECTYPE, LN_FREE1, LN_ACCOUNT, LN_ACC_DESCR, LN_DEBCRE, LN_AMDOCUR, LN_AMLOCUR, LN_AGENTE, LN_AGENTE_DESCR, LN_FREE2)
                                Else

                                    ' CUANDO VA EN BLANCO ES CHECKING 

                                    CH_BK_TYPE = Mid(linea, 1, 4)
                                    ' A checking line has no document number. Columns 17-28 are
                                    ' read as FREE1, and the record-count field sits at 42-49.
                                    CH_COMP = Mid(linea, 5, 2)
                                    ' CH_FREE2 is 12 columns wide (30-41), unlike the 10-column
                                    ' FREE1 gap of the other types, so the record count starts at
                                    ' 42 and ends at 49. The count is stored as text and is not
                                    ' compared here with the number of lines read.
                                    CH_SUB = Mid(linea, 7, 2)
                                    CH_RECMINDT = Mid(linea, 9, 8)
                                    CH_FREE1 = Mid(linea, 17, 12)
                                    CH_RECTYPE = Mid(linea, 29, 1)
                                    CH_FREE2 = Mid(linea, 30, 12)
                                    CH_TOTREC = Mid(linea, 42, 8)
                                    CH_FREE3 = Mid(linea, 50, 502)

                                    ' A checking line is stored without ID_LIGA, so nothing ties
                                    ' it to a header. It is written each time it appears, not only
                                    ' at the end of the file.
                                    InsertaSQL_CHECKING(CH_BK_TYPE, CH_COMP, CH_SUB, CH_RECMINDT, CH_FREE1, CH_RECTYPE, CH_FREE2, CH_TOTREC, CH_FREE3)


                                End If

                            End If
                        End If

                    End If

                End If

            Loop Until linea Is Nothing

        Catch ex As Exception
            sr.Close()
            MessageBox.Show("Leer : " + ex.Message)
            ' The flag is set here, before Finally runs, so the success message is skipped after a
            ' read failure. In that case the only feedback is the message prefixed with "Leer : ".
            HuboError = True

        Finally
            ' Finally runs both after a normal end of file and after the Catch. The success
            ' message therefore appears only when neither the read loop nor any insert flagged an
            ' error during this run.
            If Not HuboError Then MessageBox.Show("Interfase Realizada Satisfactoriamente")
            sr.Close()

        End Try

    End Sub
    ''' <summary>
    ''' Writes one header line through sp_INTDAT_Header_A_. Parameters are bound by name, so each
    ''' name must match a parameter of the stored procedure, and the order of the Add calls does not
    ''' matter.
    ''' </summary>
    Private Sub InsertaSQL(ByVal ID_LIGA As Integer, ByVal HD_BK_TYPE As String, ByVal HD_COMP As String, ByVal HD_SUB As String, ByVal HD_RECMINDT As String, ByVal HD_DOCNO As String, ByVal HD_RECTYPE As String, ByVal HD_FREE1 As String, ByVal HD_COMP_TST As String, ByVal HD_DOCTYPE As String, ByVal HD_CREDNOTE As String, ByVal HD_DOCDT As String, ByVal HD_DOCPROT As String, ByVal HD_DOCPROG As String, ByVal HD_FREE2 As String, ByVal HD_VATEXE As String, ByVal HD_VATEXESP As String, ByVal HD_DOCCUST As String, ByVal HD_CHARTACC As String, ByVal HD_ACCOUNT As String, ByVal HD_DEBCRE As String, ByVal HD_DOCUR As String, ByVal HD_DEDOCUR As String, ByVal HD_AMDOCUR As String, ByVal HD_TXDOCUR As String, ByVal HD_VADOCUR As String, ByVal HD_LOCUR As String, ByVal HD_DELOCUR As String, ByVal HD_AMLOCUR As String, ByVal HD_TXLOCUR As String, ByVal HD_VALOCUR As String, ByVal HD_EXCHRATE As String, ByVal HD_PAYCODE As String, ByVal HD_PAYT As String, ByVal HD_PAYTSP As String, ByVal HD_DUEDTNO As String, ByVal HD_LASTDUEDT As String, ByVal HD_DISDUEDT As String, ByVal HD_PEDISDUE As String, ByVal HD_AMDISDUE As String, ByVal HD_GROUP As String, ByVal HD_FREE3 As String)
        ' Object locals start as Nothing. If the connection constructor or Open throws, comm is
        ' never assigned, and the Nothing checks in Finally skip it.
        Dim comm As SqlClient.SqlCommand
        Dim conn As SqlClient.SqlConnection

        Try
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Every insert opens and closes its own connection, so a file of 500 lines costs 501
            ' open/close pairs, counting the clearing call. If the server cannot be reached, each
            ' line raises its own message box, so the user sees one dialog per line.
            conn.Open()

            comm = New SqlClient.SqlCommand
            With comm
                .Connection = conn
                ' CommandType.StoredProcedure makes CommandText the procedure name. The parameters
                ' are matched by name, not by position.
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INTDAT_Header_A_"
                ' With an Integer value, this overload binds ID_LIGA as an int parameter. The
                ' string fields below bind as text parameters sized to the value passed.
                .Parameters.Add("@ID_LIGA", ID_LIGA)

                ' Values are sent with their padding, so trailing spaces in a fixed-width field
                ' reach the procedure as part of the text.
                .Parameters.Add("@HD_BK_TYPE", HD_BK_TYPE)
                .Parameters.Add("@HD_COMP", HD_COMP)
                .Parameters.Add("@HD_SUB", HD_SUB)
                .Parameters.Add("@HD_RECMINDT", HD_RECMINDT)

                .Parameters.Add("@HD_DOCNO", HD_DOCNO)
                .Parameters.Add("@HD_RECTYPE", HD_RECTYPE)
                .Parameters.Add("@HD_FREE1", HD_FREE1)
                .Parameters.Add("@HD_COMP_TST", HD_COMP_TST)

                .Parameters.Add("@HD_DOCTYPE", HD_DOCTYPE)
                .Parameters.Add("@HD_CREDNOTE", HD_CREDNOTE)
                .Parameters.Add("@HD_DOCDT", HD_DOCDT)

                .Parameters.Add("@HD_DOCPROT", HD_DOCPROT)
                .Parameters.Add("@HD_DOCPROG", HD_DOCPROG)
                .Parameters.Add("@HD_FREE2", HD_FREE2)
                .Parameters.Add("@HD_VATEXE", HD_VATEXE)
                .Parameters.Add("@HD_VATEXESP", HD_VATEXESP)

                .Parameters.Add("@HD_DOCCUST", HD_DOCCUST)
                .Parameters.Add("@HD_CHARTACC", HD_CHARTACC)
                .Parameters.Add("@HD_ACCOUNT", HD_ACCOUNT)
                .Parameters.Add("@HD_DEBCRE", HD_DEBCRE)
                .Parameters.Add("@HD_DOCUR", HD_DOCUR)
                .Parameters.Add("@HD_DEDOCUR", HD_DEDOCUR)


                .Parameters.Add("@HD_AMDOCUR", HD_AMDOCUR)

                .Parameters.Add("@HD_TXDOCUR", HD_TXDOCUR)
                .Parameters.Add("@HD_VADOCUR", HD_VADOCUR)
                .Parameters.Add("@HD_LOCUR", HD_LOCUR)
                .Parameters.Add("@HD_DELOCUR", HD_DELOCUR)
                .Parameters.Add("@HD_AMLOCUR", HD_AMLOCUR)
                .Parameters.Add("@HD_TXLOCUR", HD_TXLOCUR)
                .Parameters.Add("@HD_VALOCUR", HD_VALOCUR)

                .Parameters.Add("@HD_EXCHRATE", HD_EXCHRATE)

                .Parameters.Add("@HD_PAYCODE", HD_PAYCODE)
                .Parameters.Add("@HD_PAYT", HD_PAYT)
                .Parameters.Add("@HD_PAYTSP", HD_PAYTSP)

                .Parameters.Add("@HD_DUEDTNO", HD_DUEDTNO)
                .Parameters.Add("@HD_LASTDUEDT", HD_LASTDUEDT)
                .Parameters.Add("@HD_DISDUEDT", HD_DISDUEDT)

                .Parameters.Add("@HD_PEDISDUE", HD_PEDISDUE)
                .Parameters.Add("@HD_AMDISDUE", HD_AMDISDUE)
                .Parameters.Add("@HD_GROUP", HD_GROUP)

                .Parameters.Add("@HD_FREE3 ", HD_FREE3)

                ' The procedure's return value is read and dropped, and only the insert itself
                ' matters. An error raised by the procedure reaches the Catch below as a
                ' SqlException.
                .ExecuteScalar()

            End With

        Catch ex As Exception
            ' The error is shown and not rethrown, so Leer goes on with the next line.
            MessageBox.Show("InsertaSQL : " + ex.Message)
            ' Setting the flag makes Leer skip its success message at the end, even though the
            ' remaining lines are still read and inserted.
            HuboError = True
        Finally
            ' Close comes before Dispose of the command, and the connection is disposed last.
            ' Under ADO.NET's default pooling, Close hands the connection back to the pool, which
            ' keeps the per-line open/close pattern from making a new physical connection each
            ' time.
            If conn IsNot Nothing Then conn.Close()
            If comm IsNot Nothing Then comm.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Writes one payment-schedule line through sp_INTDAT_InsertaSQL_B_. All twelve slots are
    ''' always sent, including blank ones, as the substrings read from the line.
    ''' </summary>
    Private Sub InsertaSQL_B(ByVal ID_LIGA As Integer, ByVal PT_BK_TYPE As String, ByVal PT_COMP As String, ByVal PT_SUB As String, ByVal PT_RECMINDT As String, ByVal PT_DOCNO As String, ByVal PT_RECTYPE As String, ByVal PT_FREE1 As String, ByVal PT_01_DUEDT As String, ByVal PT_01_AMDOCUR As String, ByVal PT_01_AMLOCUR As String, ByVal PT_02_DUEDT As String, ByVal PT_02_AMDOCUR As String, ByVal PT_02_AMLOCUR As String, ByVal PT_03_DUEDT As String, ByVal PT_03_AMDOCUR As String, ByVal PT_03_AMLOCUR As String, ByVal PT_04_DUEDT As String, ByVal PT_04_AMDOCUR As String, ByVal PT_04_AMLOCUR As String, ByVal PT_05_DUEDT As String, ByVal PT_05_AMDOCUR As String, ByVal PT_05_AMLOCUR As String, ByVal PT_06_DUEDT As String, ByVal PT_06_AMDOCUR As String, ByVal PT_06_AMLOCUR As String, ByVal PT_07_DUEDT As String, ByVal PT_07_AMDOCUR As String, ByVal PT_07_AMLOCUR As String, ByVal PT_08_DUEDT As String, ByVal PT_08_AMDOCUR As String, ByVal PT_08_AMLOCUR As String, ByVal PT_09_DUEDT As String, ByVal PT_09_AMDOCUR As String, ByVal PT_09_AMLOCUR As String, ByVal PT_10_DUEDT As String, ByVal PT_10_AMDOCUR As String, ByVal PT_10_AMLOCUR As String, ByVal PT_11_DUEDT As String, ByVal PT_11_AMDOCUR As String, ByVal PT_11_AMLOCUR As String, ByVal PT_12_DUEDT As String, ByVal PT_12_AMDOCUR As String, ByVal PT_12_AMLOCUR As String, ByVal PT_FREE2 As String)
        Dim comm As SqlClient.SqlCommand
        Dim conn As SqlClient.SqlConnection

        Try
            ' Same pattern as the header insert: a fresh connection from gCONFIG.CONN_STRING_SIST
            ' for this single B record, closed in Finally.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            comm = New SqlClient.SqlCommand
            With comm
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INTDAT_InsertaSQL_B_"
                ' The same ID_LIGA as the header most recently read above this line, which links
                ' the schedule row to that header. It is 0 if no header has appeared yet.
                .Parameters.Add("@ID_LIGA", ID_LIGA)

                .Parameters.Add("@PT_BK_TYPE", PT_BK_TYPE)
                .Parameters.Add("@PT_COMP", PT_COMP)
                .Parameters.Add("@PT_SUB", PT_SUB)
                .Parameters.Add("@PT_RECMINDT", PT_RECMINDT)

                .Parameters.Add("@PT_DOCNO", PT_DOCNO)
                .Parameters.Add("@PT_RECTYPE", PT_RECTYPE)
                .Parameters.Add("@PT_FREE1", PT_FREE1)


                ' Blank slots arrive as space-filled text, or as "" when the line ends before
                ' them. Both are sent, so the procedure receives all 36 slot parameters on every
                ' call.
                .Parameters.Add("@PT_01_DUEDT", PT_01_DUEDT)
                .Parameters.Add("@PT_01_AMDOCUR", PT_01_AMDOCUR)
                .Parameters.Add("@PT_01_AMLOCUR", PT_01_AMLOCUR)

                .Parameters.Add("@PT_02_DUEDT", PT_02_DUEDT)
                .Parameters.Add("@PT_02_AMDOCUR", PT_02_AMDOCUR)
                .Parameters.Add("@PT_02_AMLOCUR", PT_02_AMLOCUR)

                .Parameters.Add("@PT_03_DUEDT", PT_03_DUEDT)
                .Parameters.Add("@PT_03_AMDOCUR", PT_03_AMDOCUR)
                .Parameters.Add("@PT_03_AMLOCUR", PT_03_AMLOCUR)

                .Parameters.Add("@PT_04_DUEDT", PT_04_DUEDT)
                .Parameters.Add("@PT_04_AMDOCUR", PT_04_AMDOCUR)
                .Parameters.Add("@PT_04_AMLOCUR", PT_04_AMLOCUR)

                .Parameters.Add("@PT_05_DUEDT", PT_05_DUEDT)
                .Parameters.Add("@PT_05_AMDOCUR", PT_05_AMDOCUR)
                .Parameters.Add("@PT_05_AMLOCUR", PT_05_AMLOCUR)

                .Parameters.Add("@PT_06_DUEDT", PT_06_DUEDT)
                .Parameters.Add("@PT_06_AMDOCUR", PT_06_AMDOCUR)
                .Parameters.Add("@PT_06_AMLOCUR", PT_06_AMLOCUR)

                .Parameters.Add("@PT_07_DUEDT", PT_07_DUEDT)
                .Parameters.Add("@PT_07_AMDOCUR", PT_07_AMDOCUR)
                .Parameters.Add("@PT_07_AMLOCUR", PT_07_AMLOCUR)

                .Parameters.Add("@PT_08_DUEDT", PT_08_DUEDT)
                .Parameters.Add("@PT_08_AMDOCUR", PT_08_AMDOCUR)
                .Parameters.Add("@PT_08_AMLOCUR", PT_08_AMLOCUR)

                .Parameters.Add("@PT_09_DUEDT", PT_09_DUEDT)
                .Parameters.Add("@PT_09_AMDOCUR", PT_09_AMDOCUR)
                .Parameters.Add("@PT_09_AMLOCUR", PT_09_AMLOCUR)

                .Parameters.Add("@PT_10_DUEDT", PT_10_DUEDT)
                .Parameters.Add("@PT_10_AMDOCUR", PT_10_AMDOCUR)
                .Parameters.Add("@PT_10_AMLOCUR", PT_10_AMLOCUR)

                .Parameters.Add("@PT_11_DUEDT", PT_11_DUEDT)
                .Parameters.Add("@PT_11_AMDOCUR", PT_11_AMDOCUR)
                .Parameters.Add("@PT_11_AMLOCUR", PT_11_AMLOCUR)


                .Parameters.Add("@PT_12_DUEDT", PT_12_DUEDT)
                .Parameters.Add("@PT_12_AMDOCUR", PT_12_AMDOCUR)
                .Parameters.Add("@PT_12_AMLOCUR", PT_12_AMLOCUR)

                .Parameters.Add("@PT_FREE2 ", PT_FREE2)

                ' As with the other inserts, the scalar result is not used. A procedure error
                ' surfaces as an exception caught below.
                .ExecuteScalar()

            End With

        Catch ex As Exception
            MessageBox.Show("InsertaSQL_B : " + ex.Message)
            ' Same effect as in the header insert: the run continues, but the success message is
            ' suppressed.
            HuboError = True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If comm IsNot Nothing Then comm.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Runs sp_INTDAT_LimpiaTablasSQL_ with no parameters. This must happen before any insert in
    ''' the same run, or rows from the last file would mix with the new ones.
    ''' </summary>
    Private Sub LimpiaTablasSQL()
        Dim comm As SqlClient.SqlCommand
        Dim conn As SqlClient.SqlConnection

        Try
            ' Opens its own connection, separate from the inserts. The clearing is therefore
            ' committed independently before any new row is written.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            comm = New SqlClient.SqlCommand
            With comm

                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INTDAT_LimpiaTablasSQL_"

                ' No parameters are added, so the procedure decides by itself what to clear.
                .ExecuteScalar()

            End With

        Catch ex As Exception
            ' Unlike the inserts, this Catch leaves HuboError unchanged. Leer still reads the file
            ' after this message, and its success message can still appear.
            MessageBox.Show("LimpiaTablasSQL : " + ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If comm IsNot Nothing Then comm.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Writes one VAT line through sp_INTDAT_VAT_C_. All seven VAT groups are sent whether or not
    ''' the line fills them.
    ''' </summary>
    Private Sub InsertaSQL_C(ByVal ID_LIGA As Integer, ByVal VC_BK_TYPE As String, ByVal VC_COMP As String, ByVal VC_SUB As String, ByVal VC_RECMINDT As String, ByVal VC_DOCNO As String, ByVal VC_RECTYPE As String, ByVal VC_FREE01 As String, ByVal VC_01_VATCODE As String, ByVal VC_01_LOVATCODE As String, ByVal VC_01_VATRATE As String, ByVal VC_01_TXDOCUR As String, ByVal VC_01_VADOCUR As String, ByVal VC_01_TXLOCUR As String, ByVal VC_01_VALOCUR As String, ByVal VC_02_VATCODE As String, ByVal VC_02_LOVATCODE As String, ByVal VC_02_VATRATE As String, ByVal VC_02_TXDOCUR As String, ByVal VC_02_VADOCUR As String, ByVal VC_02_TXLOCUR As String, ByVal VC_02_VALOCUR As String, ByVal VC_03_VATCODE As String, ByVal VC_03_LOVATCODE As String, ByVal VC_03_VATRATE As String, ByVal VC_03_TXDOCUR As String, ByVal VC_03_VADOCUR As String, ByVal VC_03_TXLOCUR As String, ByVal VC_03_VALOCUR As String, ByVal VC_04_VATCODE As String, ByVal VC_04_LOVATCODE As String, ByVal VC_04_VATRATE As String, ByVal VC_04_TXDOCUR As String, ByVal VC_04_VADOCUR As String, ByVal VC_04_TXLOCUR As String, ByVal VC_04_VALOCUR As String, ByVal VC_05_VATCODE As String, ByVal VC_05_LOVATCODE As String, ByVal VC_05_VATRATE As String, ByVal VC_05_TXDOCUR As String, ByVal VC_05_VADOCUR As String, ByVal VC_05_TXLOCUR As String, ByVal VC_05_VALOCUR As String, ByVal VC_06_VATCODE As String, ByVal VC_06_LOVATCODE As String, ByVal VC_06_VATRATE As String, ByVal VC_06_TXDOCUR As String, ByVal VC_06_VADOCUR As String, ByVal VC_06_TXLOCUR As String, ByVal VC_06_VALOCUR As String, ByVal VC_07_VATCODE As String, ByVal VC_07_LOVATCODE As String, ByVal VC_07_VATRATE As String, ByVal VC_07_TXDOCUR As String, ByVal VC_07_VADOCUR As String, ByVal VC_07_TXLOCUR As String, ByVal VC_07_VALOCUR As String, ByVal VC_FREE1 As String)
        Dim comm As SqlClient.SqlCommand
        Dim conn As SqlClient.SqlConnection

        Try
            ' Fresh connection for this one VAT record, released in Finally whether or not the
            ' insert succeeds.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            comm = New SqlClient.SqlCommand
            With comm
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INTDAT_VAT_C_"
                ' Links the VAT row to the header most recently read above it, or to 0 before the
                ' first header.
                .Parameters.Add("@ID_LIGA", ID_LIGA)

                .Parameters.Add("@VC_BK_TYPE", VC_BK_TYPE)
                .Parameters.Add("@VC_COMP", VC_COMP)
                .Parameters.Add("@VC_SUB", VC_SUB)
                .Parameters.Add("@VC_RECMINDT", VC_RECMINDT)

                .Parameters.Add("@VC_DOCNO", VC_DOCNO)
                .Parameters.Add("@VC_RECTYPE", VC_RECTYPE)
                .Parameters.Add("@VC_FREE01", VC_FREE01)


                .Parameters.Add("@VC_01_VATCODE", VC_01_VATCODE)
                .Parameters.Add("@VC_01_LOVATCODE", VC_01_LOVATCODE)
                .Parameters.Add("@VC_01_VATRATE", VC_01_VATRATE)
                .Parameters.Add("@VC_01_TXDOCUR", VC_01_TXDOCUR)
                .Parameters.Add("@VC_01_VADOCUR", VC_01_VADOCUR)
                .Parameters.Add("@VC_01_TXLOCUR", VC_01_TXLOCUR)
                .Parameters.Add("@VC_01_VALOCUR", VC_01_VALOCUR)

                .Parameters.Add("@VC_02_VATCODE", VC_02_VATCODE)
                .Parameters.Add("@VC_02_LOVATCODE", VC_02_LOVATCODE)
                .Parameters.Add("@VC_02_VATRATE", VC_02_VATRATE)
                .Parameters.Add("@VC_02_TXDOCUR", VC_02_TXDOCUR)
                .Parameters.Add("@VC_02_VADOCUR", VC_02_VADOCUR)
                .Parameters.Add("@VC_02_TXLOCUR", VC_02_TXLOCUR)
                .Parameters.Add("@VC_02_VALOCUR", VC_02_VALOCUR)

                .Parameters.Add("@VC_03_VATCODE", VC_03_VATCODE)
                .Parameters.Add("@VC_03_LOVATCODE", VC_03_LOVATCODE)
                .Parameters.Add("@VC_03_VATRATE", VC_03_VATRATE)
                .Parameters.Add("@VC_03_TXDOCUR", VC_03_TXDOCUR)
                .Parameters.Add("@VC_03_VADOCUR", VC_03_VADOCUR)
                .Parameters.Add("@VC_03_TXLOCUR", VC_03_TXLOCUR)
                .Parameters.Add("@VC_03_VALOCUR", VC_03_VALOCUR)

                .Parameters.Add("@VC_04_VATCODE", VC_04_VATCODE)
                .Parameters.Add("@VC_04_LOVATCODE", VC_04_LOVATCODE)
                .Parameters.Add("@VC_04_VATRATE", VC_04_VATRATE)
                .Parameters.Add("@VC_04_TXDOCUR", VC_04_TXDOCUR)
                .Parameters.Add("@VC_04_VADOCUR", VC_04_VADOCUR)
                .Parameters.Add("@VC_04_TXLOCUR", VC_04_TXLOCUR)
                .Parameters.Add("@VC_04_VALOCUR", VC_04_VALOCUR)


                .Parameters.Add("@VC_05_VATCODE", VC_05_VATCODE)
                .Parameters.Add("@VC_05_LOVATCODE", VC_05_LOVATCODE)
                .Parameters.Add("@VC_05_VATRATE", VC_05_VATRATE)
                .Parameters.Add("@VC_05_TXDOCUR", VC_05_TXDOCUR)
                .Parameters.Add("@VC_05_VADOCUR", VC_05_VADOCUR)
                .Parameters.Add("@VC_05_TXLOCUR", VC_05_TXLOCUR)
                .Parameters.Add("@VC_05_VALOCUR", VC_05_VALOCUR)

                .Parameters.Add("@VC_06_VATCODE", VC_06_VATCODE)
                .Parameters.Add("@VC_06_LOVATCODE", VC_06_LOVATCODE)
                .Parameters.Add("@VC_06_VATRATE", VC_06_VATRATE)
                .Parameters.Add("@VC_06_TXDOCUR", VC_06_TXDOCUR)
                .Parameters.Add("@VC_06_VADOCUR", VC_06_VADOCUR)
                .Parameters.Add("@VC_06_TXLOCUR", VC_06_TXLOCUR)
                .Parameters.Add("@VC_06_VALOCUR", VC_06_VALOCUR)

                .Parameters.Add("@VC_07_VATCODE", VC_07_VATCODE)
                .Parameters.Add("@VC_07_LOVATCODE", VC_07_LOVATCODE)
                .Parameters.Add("@VC_07_VATRATE", VC_07_VATRATE)
                .Parameters.Add("@VC_07_TXDOCUR", VC_07_TXDOCUR)
                .Parameters.Add("@VC_07_VADOCUR", VC_07_VADOCUR)
                .Parameters.Add("@VC_07_TXLOCUR", VC_07_TXLOCUR)
                .Parameters.Add("@VC_07_VALOCUR", VC_07_VALOCUR)
                ' The tail field is sent last. Since parameters are bound by name, its position in
                ' this list has no effect on the call.
                .Parameters.Add("@VC_FREE1", VC_FREE1)
                .ExecuteScalar()
            End With

        Catch ex As Exception
            ' The message carries the method name so the user can tell which record type failed.
            ' Leer then continues with the next line.
            MessageBox.Show("InsertaSQL_C : " + ex.Message)
            HuboError = True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If comm IsNot Nothing Then comm.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Writes one account line through sp_INTDAT_Line_L_, linked to its header by ID_LIGA.
    ''' </summary>
    Private Sub InsertaSQL_L(ByVal ID_LIGA As Integer, ByVal LN_BK_TYPE As String, ByVal LN_COMP As String, ByVal LN_SUB As String, ByVal LN_RECMINDT As String, ByVal LN_DOCNO As String, ByVal LN_RECTYPE As String, ByVal LN_FREE1 As String, ByVal LN_ACCOUNT As String, ByVal LN_ACC_DESCR As String, ByVal LN_DEBCRE As String, ByVal LN_AMDOCUR As String, ByVal LN_AMLOCUR As String, ByVal LN_AGENTE As String, ByVal LN_AGENTE_DESCR As String, ByVal LN_FREE2 As String)
        Dim comm As SqlClient.SqlCommand
        Dim conn As SqlClient.SqlConnection


        Try
            ' Fresh connection for this single L record. Like the other inserts, it is not part of
            ' any transaction with its header.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            comm = New SqlClient.SqlCommand
            With comm
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INTDAT_Line_L_"
                ' ID_LIGA ties this line row to the current header counter in Leer.
                .Parameters.Add("@ID_LIGA", ID_LIGA)
                .Parameters.Add("@LN_BK_TYPE", LN_BK_TYPE)

                .Parameters.Add("@LN_COMP", LN_COMP)
                .Parameters.Add("@LN_SUB", LN_SUB)
                .Parameters.Add("@LN_RECMINDT", LN_RECMINDT)

                .Parameters.Add("@LN_DOCNO", LN_DOCNO)
                .Parameters.Add("@LN_RECTYPE", LN_RECTYPE)
                .Parameters.Add("@LN_FREE1 ", LN_FREE1)

                .Parameters.Add("@LN_ACCOUNT", LN_ACCOUNT)
                .Parameters.Add("@LN_ACC_DESCR", LN_ACC_DESCR)
                .Parameters.Add("@LN_DEBCRE", LN_DEBCRE)

                .Parameters.Add("@LN_AMDOCUR", LN_AMDOCUR)

                .Parameters.Add("@LN_AMLOCUR", LN_AMLOCUR)

                .Parameters.Add("@LN_AGENTE", LN_AGENTE)

                .Parameters.Add("@LN_AGENTE_DESCR", LN_AGENTE_DESCR)
                ' The 387-column free tail is sent as one parameter, exactly as read.
                .Parameters.Add("@LN_FREE2", LN_FREE2)

                .ExecuteScalar()

            End With

        Catch ex As Exception
            ' The error is shown, the flag is set and nothing is rethrown, so the rest of the file
            ' still loads.
            MessageBox.Show("InsertaSQL_L : " + ex.Message)
            HuboError = True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If comm IsNot Nothing Then comm.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Writes one checking line through sp_INTDAT_Checking_. Unlike the other inserts it takes no
    ''' ID_LIGA.
    ''' </summary>
    Private Sub InsertaSQL_CHECKING(ByVal CH_BK_TYPE As String, ByVal CH_COMP As String, ByVal CH_SUB As String, ByVal CH_RECMINDT As String, ByVal CH_FREE1 As String, ByVal CH_RECTYPE As String, ByVal CH_FREE2 As String, ByVal CH_TOTREC As String, ByVal CH_FREE3 As String)
        Dim comm As SqlClient.SqlCommand
        Dim conn As SqlClient.SqlConnection


        Try
            ' Same connection pattern as the other inserts: a new connection per checking line,
            ' closed in Finally.
            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            comm = New SqlClient.SqlCommand
            With comm
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INTDAT_Checking_"
                ' The parameter list starts with BK_TYPE rather than ID_LIGA, so checking rows
                ' carry only the key columns and record count read from the line.
                .Parameters.Add("@CH_BK_TYPE", CH_BK_TYPE)
                .Parameters.Add("@CH_COMP", CH_COMP)
                .Parameters.Add("@CH_SUB", CH_SUB)
                .Parameters.Add("@CH_RECMINDT", CH_RECMINDT)
                .Parameters.Add("@CH_FREE1", CH_FREE1)
                .Parameters.Add("@CH_RECTYPE", CH_RECTYPE)
                .Parameters.Add("@CH_FREE2", CH_FREE2)
                ' The record count goes through as the 8-character text read at columns 42-49,
                ' with no numeric conversion.
                .Parameters.Add("@CH_TOTREC", CH_TOTREC)
                .Parameters.Add("@CH_FREE3", CH_FREE3)
                .ExecuteScalar()

            End With

        Catch ex As Exception
            ' Same handling as the linked inserts: show the error, set HuboError, let Leer go on.
            MessageBox.Show("InsertaSQL_CHECKING : " + ex.Message)
            HuboError = True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If comm IsNot Nothing Then comm.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the file, then opens the report on whatever reached the tables. The report opens even
    ''' when some lines failed to insert.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Leer runs on the UI thread and returns only after the whole file is processed. The form
        ' stays unresponsive during the import except for the message boxes Leer and the inserts
        ' raise.
        Leer(txtRuta.Text)
        ' The form stays disabled while the report viewer is open, so the import cannot be started
        ' again from this form until the viewer is closed.
        Me.Enabled = False
        ' Reporte always runs, whether or not Leer flagged errors.
        Reporte()
        ' Re-enabled only after Reporte returns, which is when the modal viewer has closed or
        ' failed to open.
        Me.Enabled = True
    End Sub

    Private Sub INTDAT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Focus lands on the path box at load. The box can still be typed in at this point; it is
        ' disabled only after a file is picked.
        txtRuta.Focus()
        ' The import stays disabled until a file has been picked with the path button.
        Button1.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens the account-statement report in a modal viewer. Both objects are disposed once the
    ''' viewer is closed.
    ''' </summary>
    Private Sub Reporte()

        ' Viewer form declared by this project. Its logon helper and crvVisor control are used
        ' below.
        Dim objVisor As CR_VISOR
        Dim Resumen As LORVAVEX.EstadoDeCuenta

        Try


            ' A new report object is created on every call, so each run opens a fresh report
            ' rather than reusing one from an earlier import.
            Resumen = New LORVAVEX.EstadoDeCuenta
            objVisor = New CR_VISOR
            ' ReporteLogon is called on the report before it is set as the viewer's source, so the
            ' report has its logon before the viewer first loads it.
            objVisor.ReporteLogon(Resumen)
            objVisor.crvVisor.ReportSource = Resumen
            ' ShowDialog is modal. Control returns here only when the viewer is closed, and only
            ' then does Finally dispose both objects.
            objVisor.ShowDialog()
        Catch ex As Exception
            ' Any failure creating the report, logging on or showing the viewer ends up here. The
            ' message has no method-name prefix, unlike the other handlers.
            MessageBox.Show(" : " + ex.Message)
        Finally
            Resumen.Dispose()
            objVisor.Dispose()
        End Try


    End Sub
End Class
