' Builds in-memory descriptions of the columns of eleven tables, one private function per table,
' each returning a DataTable in which every row describes one column by name, SQL type text,
' default text, nullability flag and identity flag. Each function clones the shared dtESTRUCTURA
' template, which supplies the five columns campo, tipo, default, null and IDENTITY but none of
' its rows. It then names the clone after the table it describes and appends one row per column in
' the order written. The template must already hold those five columns before any of these
' functions runs, or the first row assignment throws. Any exception is shown in a message box,
' after which the function returns Nothing, so callers must check the result before reading rows.
Partial Public Class CLS_DbSTRUCTURE

    ''' <summary>
    ''' Returns the description of dbMENSAJES as sixteen rows. The first row is an identity ID that
    ''' is not nullable, and the other fifteen are nullable with the identity flag off.
    ''' </summary>
    Private Function getEstructura_abcp_dbMENSAJES() As DataTable
        Try
            ' Clone copies only the column schema of dtESTRUCTURA, so each call starts with zero
            ' rows and never sees rows added by another call. If dtESTRUCTURA is Nothing, this
            ' line throws and control goes straight to the Catch.
            Dim dt As DataTable = dtESTRUCTURA.Clone
            ' The rows themselves hold only per-column data, so the table name is the only thing
            ' in the result that says which table is described. Callers given several of these
            ' results can tell them apart by this name.
            dt.TableName = "dbMENSAJES"

            Dim row As DataRow

            With dt
                ' Each line builds one whole row: NewRow gives a row with the template's columns,
                ' the five fields are set, and Rows.Add appends it. The order of these lines is
                ' therefore the row order of the result. A field name the template lacks raises an
                ' ArgumentException, and that aborts the whole table, not just this row. The tipo
                ' text is stored verbatim; for example, decimal(18,0) means precision 18 with
                ' scale 0.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "decimal(18,0)" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "MTIPO__77" : row("tipo") = "nvarchar(1)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MSTATUS77" : row("tipo") = "nvarchar(1)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MCVEDES77" : row("tipo") = "decimal(18,0)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MNOMORI77" : row("tipo") = "nvarchar(30)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' The datetime type is recorded only as text, and no date value is created or
                ' checked while the description is built.
                row = .NewRow : row("campo") = "MFHACAP77" : row("tipo") = "datetime" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MHRACAP77" : row("tipo") = "nvarchar(15)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MFHAINI77" : row("tipo") = "datetime" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MFHAFIN77" : row("tipo") = "datetime" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MLINEA177" : row("tipo") = "nvarchar(80)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MLINEA277" : row("tipo") = "nvarchar(80)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MLINEA377" : row("tipo") = "nvarchar(80)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MLINEA477" : row("tipo") = "nvarchar(80)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MLINEA577" : row("tipo") = "nvarchar(80)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "MSENDER77" : row("tipo") = "nvarchar(18)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' This is the sixteenth and last row. If a column is added or removed above, that
                ' count changes, and so does the position of every later row.
                row = .NewRow : row("campo") = "MCONFIRM77" : row("tipo") = "bit" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            ' This line is reached only after every Rows.Add has succeeded, so a non-Nothing
            ' result always holds the complete list and never a partial one.
            Return dt
        Catch ex As Exception
            ' The message puts a table label before the exception text. Because the Catch neither
            ' rethrows nor returns a value, execution falls off the end of the function and VB
            ' returns Nothing.
            MessageBox.Show("getEstructura_dbMENSAJES : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns four rows for dbNOTA_NN: an identity ID, then three nullable nvarchar fields with
    ''' lengths 25, 25 and 80.
    ''' </summary>
    Private Function getEstructura_abcp_dbNOTA_NN() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbNOTA_NN"

            Dim row As DataRow

            With dt
                ' In this function and every other one except the dbCAT_SEC one, the first row is
                ' the only row with null set to False and IDENTITY set to True. Each function sets
                ' the ID type text itself, and here it is numeric(18,0).
                row = .NewRow : row("campo") = "ID" : row("tipo") = "numeric(18,0)" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "FORMA" : row("tipo") = "nvarchar(25)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CONTROL" : row("tipo") = "nvarchar(25)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DESCRIPCION" : row("tipo") = "nvarchar(80)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbNOTA_NN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns four rows for dbPERMISOS. Every field is int except DESPERMIT, which is
    ''' nvarchar(70).
    ''' </summary>
    Private Function getEstructura_abcp_dbPERMISOS() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbPERMISOS"

            Dim row As DataRow

            With dt
                ' Here the identity ID is described as int, not numeric or decimal; the type text
                ' is whatever each function writes.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "int" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "PERMISO" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DESPERMIT" : row("tipo") = "nvarchar(70)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVESIST" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbPERMISOS : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns eleven rows for dbTABCHECA: the identity ID, followed by ten nullable fields that
    ''' are mostly nvarchar, plus one int and one datetime.
    ''' </summary>
    Private Function getEstructura_abcp_dbTABCHECA() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTABCHECA"

            Dim row As DataRow

            With dt
                ' The identity row comes first, with numeric(18,0) as its type text, as in the
                ' dbNOTA_NN and dbBITACORA functions.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "numeric(18,0)" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "PASSBITA" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "NOMBRE" : row("tipo") = "nvarchar(70)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVETRABAJA" : row("tipo") = "nvarchar(8)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' CHECKIN and CHECKOUT both have the type text nvarchar(12), so any value stored
                ' under this description is text and not a date type.
                row = .NewRow : row("campo") = "CHECKIN" : row("tipo") = "nvarchar(12)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CHECKOUT" : row("tipo") = "nvarchar(12)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "TIPOBITA" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' DIABITA is the only datetime row in this table. TIPOBITA, just above it, is the
                ' only int row apart from ID.
                row = .NewRow : row("campo") = "DIABITA" : row("tipo") = "datetime" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DESCBITA" : row("tipo") = "nvarchar(70)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "NETIDBITA" : row("tipo") = "nvarchar(70)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVE_CAMP" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbTABCHECA : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns sixteen rows for dbTABPASS, which ties with dbMENSAJES as the longest list in this
    ''' class part.
    ''' </summary>
    Private Function getEstructura_abcp_dbTABPASS() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTABPASS"

            Dim row As DataRow

            With dt
                ' The identity ID is int here, and every later row in this table is nullable.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "int" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "INICPW" : row("tipo") = "nvarchar(6)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "NOMBREPW" : row("tipo") = "nvarchar(50)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "LOGIN" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "PASET" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "PUESTO" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "NIVEL" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' DIAINI and DIAFIN are described as int, while HORAINI and HORAFIN below are
                ' nvarchar(10). Day fields and hour fields therefore carry different type texts.
                row = .NewRow : row("campo") = "DIAINI" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DIAFIN" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "HORAINI" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "HORAFIN" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DIAS" : row("tipo") = "nvarchar(7)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "EMAIL" : row("tipo") = "nvarchar(30)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CODIGO" : row("tipo") = "nvarchar(20)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "IDJEFE" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' USAR_EMAIL is the sixteenth row and is int. No row in this table has the bit
                ' type text that dbMENSAJES uses.
                row = .NewRow : row("campo") = "USAR_EMAIL" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbTABPASS : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns four rows for dbTABPERMIT: an identity ID and three nullable int fields.
    ''' </summary>
    Private Function getEstructura_abcp_dbTABPERMIT() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTABPERMIT"

            Dim row As DataRow

            With dt
                ' Every row here has the type text int, the ID included, so the description
                ' contains no length-bearing types.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "int" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVEUSER" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVESIST" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "PERMISO" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbTABPERMIT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns ten rows for dbTABPUESS. The fields DIAS, HORAINI, HORAFIN, NIVEL, DIAINI and DIAFIN
    ''' have the same names and type texts as in dbTABPASS. The two lists are written out
    ''' separately, so editing one does not change the other.
    ''' </summary>
    Private Function getEstructura_abcp_dbTABPUESS() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTABPUESS"

            Dim row As DataRow

            With dt
                ' The identity ID is int, and CVEPUESS, just below it, is the only nvarchar(6)
                ' field here.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "int" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVEPUESS" : row("tipo") = "nvarchar(6)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DESPUESS" : row("tipo") = "nvarchar(50)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVEORIGEN" : row("tipo") = "nvarchar(8)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' DIAS has the type text nvarchar(7), the same as its counterpart in dbTABPASS.
                row = .NewRow : row("campo") = "DIAS" : row("tipo") = "nvarchar(7)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "HORAINI" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "HORAFIN" : row("tipo") = "nvarchar(10)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "NIVEL" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DIAINI" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DIAFIN" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            ' The ten rows are returned in the order they were added above.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbCONSIS99 : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns three rows for dbTABSIST. CVESIST is nvarchar(6) here, while the dbPERMISOS,
    ''' dbTABPERMIT and dbROLPERMIT functions describe a field of the same name as int.
    ''' </summary>
    Private Function getEstructura_abcp_dbTABSIST() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTABSIST"

            Dim row As DataRow

            With dt
                ' The ID row keeps the pattern of the other functions: null is False, IDENTITY is
                ' True, and the default text is the same as on every other row in this table.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "int" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVESIST" : row("tipo") = "nvarchar(6)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "DESSIST" : row("tipo") = "nvarchar(50)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbTABSIST : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns four rows for dbROLPERMIT: an identity ID and three nullable int fields.
    ''' </summary>
    Private Function getEstructura_abcp_dbROLPERMIT() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbROLPERMIT"

            Dim row As DataRow

            With dt
                ' The ID type text is decimal(10,0), which means precision 10 with scale 0. That
                ' is narrower than the decimal(18,0) written for dbMENSAJES.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "decimal(10,0)" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVEPUES" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "CVESIST" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "PERMISO" : row("tipo") = "int" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbROLPERMIT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns seven rows for dbBITACORA. The field names after ID are lower case, and they are
    ''' stored exactly as written.
    ''' </summary>
    Private Function getEstructura_abcp_dbBITACORA() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbBITACORA"

            Dim row As DataRow

            With dt
                ' Both ID and userbita carry the type text numeric(18,0), but only ID is flagged
                ' IDENTITY and non-nullable.
                row = .NewRow : row("campo") = "ID" : row("tipo") = "numeric(18,0)" : row("default") = "" : row("null") = False : row("IDENTITY") = True : .Rows.Add(row)
                row = .NewRow : row("campo") = "userbita" : row("tipo") = "numeric(18,0)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "horabita" : row("tipo") = "nvarchar(14)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' This is the only row in this table with non-empty default text. The string
                ' getdate() is stored as-is, as the name of a SQL Server function, and is not
                ' evaluated when the description is built. The type text is smalldatetime, not
                ' datetime.
                row = .NewRow : row("campo") = "fhabita" : row("tipo") = "smalldatetime" : row("default") = "getdate()" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "tipobita" : row("tipo") = "numeric(18,0)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' descbita, at nvarchar(150), has the largest length of any field in this table.
                row = .NewRow : row("campo") = "descbita" : row("tipo") = "nvarchar(150)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "netbita" : row("tipo") = "nvarchar(50)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_dbBITACORA : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns ten rows for dbCAT_SEC, named FIELD01 through FIELD10 and all typed nvarchar(100).
    ''' Unlike every other function here, it has no ID row, and no row is flagged IDENTITY.
    ''' </summary>
    Private Function getEstructura_abcp_dbCAT_SEC() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbCAT_SEC"

            Dim row As DataRow

            With dt
                ' FIELD01 is the only row in this table with null set to False. It is also the
                ' first row, taking the position an identity ID holds in the other descriptions.
                row = .NewRow : row("campo") = "FIELD01" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = False : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD02" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                ' The default is stored as the text 1, in the same string column as the other
                ' defaults. Whatever reads it receives a string, even though the field itself is
                ' nvarchar.
                row = .NewRow : row("campo") = "FIELD03" : row("tipo") = "nvarchar(100)" : row("default") = "1" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD04" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD05" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD06" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD07" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD08" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD09" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
                row = .NewRow : row("campo") = "FIELD10" : row("tipo") = "nvarchar(100)" : row("default") = "" : row("null") = True : row("IDENTITY") = False : .Rows.Add(row)
            End With

            ' This is the same successful return as the other functions: all ten rows have been
            ' added, and the table is named dbCAT_SEC.
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_abcp_dbCAT_SEC : " + ex.Message)
        End Try
    End Function
End Class
