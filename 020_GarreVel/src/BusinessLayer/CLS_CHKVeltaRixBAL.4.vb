' Adds Espirit ribbon menu entries and reloads fixed catalog tables in SQL Server. The ribbon
' routine inserts a menu, a parent entry under it, and child entries under that parent, but only
' when its lookup finds no existing entry; each child's option id comes from the option menu
' table. SaveCatalogoFijo drives the catalog path: it decides whether to refresh, empties the
' table with TruncateLista, builds rows shaped like the destination, hands them to BulkIns, and
' calls Actualiza_FOL_ACT for certain header folios. The catalog methods rethrow errors as new
' exceptions whose message names the method and table.
Imports GarreVel.DataAccessLayer
Imports GarreVel.EntityLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Tools.Core.Telemetria.EntityObjects
Imports LORVAVEX.MINETRA.Tools.Core.Telemetria.BusinessLayer
Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.DataAccess
Imports System.Windows.Forms

Namespace BusinessLayer
    Partial Public Class CLS_CHKVeltaRixBAL
        Inherits CLS_AssemblyStructure

#Region "ADICIONALES"


#Region "Estructura Comerciales"

        ''' <summary>
        ''' Builds a three-level tree: the root gets ParentId 0, the parent gets the root's new id,
        ''' and each child gets the parent's id.
        ''' </summary>
        Private Sub VerifyEspirit_Fiscales_Ribbon()
            Dim ItemPadre As Integer
            Dim ItemBase As Integer = 0
            Dim ListaFiscales As New List(Of String)

            Dim RibbonDAL As New CLS_RibbonConfiguration
            Dim dataRibbonFiscal As CLS_RibbonConfigurationInfo

            Dim dtRibbon As DataTable = RibbonDAL.GetSimpleTable()
            Try
                ' The tree is inserted only when this filter finds no row; once any matching row
                ' exists, nothing is inserted.
                Dim Seek As Array = dtRibbon.Select("Description = 'Utilerias' and ProgramCode = 'Espirit'")
                If Seek.Length <= 0 Then

                    dataRibbonFiscal = New CLS_RibbonConfigurationInfo

                    With dataRibbonFiscal
                        .Descripcion = "Fiscales"
                        .ParentId = 0
                        .Order = 0
                        .ItemType = 0 ' Menu
                        .ProgramCode = "Espirit"
                    End With
                    ' InsertParent returns the new row's id, which becomes the ParentId of the
                    ' next entry.
                    ItemPadre = RibbonDAL.InsertParent(dataRibbonFiscal)

                    dataRibbonFiscal = New CLS_RibbonConfigurationInfo

                    With dataRibbonFiscal
                        .Descripcion = "Interfaces SAT"
                        .ParentId = ItemPadre
                        .Order = 0
                        .ItemType = 1 'Parent
                        .ProgramCode = "Espirit"
                    End With
                    ItemBase = RibbonDAL.InsertParent(dataRibbonFiscal)

                    ListaFiscales.Clear()
                    ListaFiscales.Add("Timbrado Recibos")
                    ListaFiscales.Add("Sincronizar UUID")
                    ListaFiscales.Add("Poliza Electronica")
                    ListaFiscales.Add("Resumen Anual")

                    ' Each child's id and display name come from this option table, not from the
                    ' strings in ListaFiscales, which serve only as lookup keys.
                    Dim dtFiscales As DataTable = RibbonDAL.GetOptionMenu

                    For Each ItemLista As String In ListaFiscales
                        dataRibbonFiscal = New CLS_RibbonConfigurationInfo
                        ' If an option name has no row, GetValue(0) on the empty array throws. The
                        ' catch below then reports it, and any entries already inserted stay in
                        ' place.
                        Dim DRM As DataRow = dtFiscales.Select(String.Format("Opcion = '{0}'", ItemLista)).GetValue(0)
                        ' Column 0 is read as the option id and column 1 as its name, so the code
                        ' depends on the option table's column order.
                        Dim OptionId As Integer = DRM(0)
                        Dim OptionName As String = DRM(1)

                        With dataRibbonFiscal
                            .Descripcion = OptionName
                            .ItemType = 2 'Child
                            .MenuOptionId = OptionId
                            .Order = 0
                            .ParentId = ItemBase
                            .ProgramCode = "Espirit"
                        End With
                        RibbonDAL.InsertChild(dataRibbonFiscal)
                    Next
                End If

            Catch ex As Exception
                ' Errors are shown to the user and not rethrown, so the caller continues as if the
                ' ribbon was set up.
                MessageBox.Show(ex.Message, "VerifyEspirit_Fiscales_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try


        End Sub

#End Region
        ''' <summary>
        ''' Returns 1 on success. Actualizar "SI" forces a reload. "NO" reloads only if the table is
        ''' empty or cannot be read. Any other value skips the reload.
        ''' </summary>
        Public Function SaveCatalogoFijo(BookName As String, Actualizar As String) As Integer
            Try

                Dim Catalogo As DataTable
                Dim Fol As String
                Dim TABLA_SQL As String
                Dim tabla As String

                Catalogo = GetDataFijo(BookName)
                ' The folio is the up to four characters after a "dbENC" prefix. For example,
                ' "dbENC47" gives "47", while any other name gives "0".
                Fol = IIf(Mid(BookName, 1, 5) = "dbENC", Mid(BookName, 6, 4), "0")

                TABLA_SQL = BookName

                tabla = String.Format("select * from {0}", TABLA_SQL)

                If Actualizar = "NO" Then
                    Dim odt As DataTable = SqlHelper.ExecuteDatatable(tabla, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    Actualizar = IIf(Not odt Is Nothing AndAlso odt.Rows.Count > 0, "NO", "SI")
                End If

                If Actualizar = "SI" Then
                    ' The table is emptied before the new rows are copied. If the copy then fails,
                    ' the table stays empty.
                    TruncateLista(TABLA_SQL)
                    Dim da As Data.SqlClient.SqlDataAdapter = New Data.SqlClient.SqlDataAdapter(tabla, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    Using builder As Data.SqlClient.SqlCommandBuilder = New Data.SqlClient.SqlCommandBuilder(da)
                        da.InsertCommand = builder.GetInsertCommand(True).Clone

                        ' Filling right after the truncate yields an empty table with the
                        ' destination's columns in the destination's order.
                        Dim Search As DataTable = New DataTable("Search") : da.Fill(Search)

                        For Each Titulo As DataRow In Catalogo.Rows

                            Dim dr As DataRow = Search.NewRow
                            ' Values are matched by column name, so every catalog column must
                            ' exist in the destination table.
                            For Each columna As DataColumn In Titulo.Table.Columns
                                dr(columna.ColumnName) = Titulo(columna.ColumnName)
                            Next
                            Search.Rows.Add(dr)
                        Next
                        BulkIns(BookName, Search)
                    End Using
                    ' The commas on both sides make the match exact. For example, ",47," matches,
                    ' but a folio "4" becomes ",4," and finds no match.
                    If InStr(",11,14,20,47,49,63,64,65,71,83,96,194,199,200,", "," & Fol.Trim & ",") > 0 Then
                        Actualiza_FOL_ACT(Fol.Trim)
                    End If
                End If

                Return 1

            Catch ex As Exception
                ' The new exception carries only the message text, not the original exception.
                Dim MsjEx As String = String.Format("SaveCatalogoFijo.Save {0}: {1}", BookName, ex.Message)
                Console.WriteLine(MsjEx)
                Throw New Exception(MsjEx)
            End Try
        End Function
        Public Sub Actualiza_FOL_ACT(BookNumber As String)

        End Sub
        ''' <summary>
        ''' SqlBulkCopy is given no column mappings, so it maps by position. This is why
        ''' SaveCatalogoFijo shapes the rows from a select * on the same table.
        ''' </summary>
        Public Sub BulkIns(BookName As String, dt As DataTable)
            Try

                Dim TABLA_SQL As String = BookName
                ' La llave del encabezado (CVE_ENC) que el catálogo no trae es su NUM_DOC.
                If dt.Columns.Contains("CVE_ENC") AndAlso dt.Columns.Contains("NUM_DOC") Then
                    For Each Fila As DataRow In dt.Rows
                        ' Only null keys are filled in. Rows that already have a CVE_ENC keep it.
                        If IsDBNull(Fila("CVE_ENC")) Then Fila("CVE_ENC") = Fila("NUM_DOC")
                    Next
                End If
                Using bc As Data.SqlClient.SqlBulkCopy = New Data.SqlClient.SqlBulkCopy(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    bc.DestinationTableName = TABLA_SQL
                    bc.WriteToServer(dt)
                    bc.Close()
                End Using

            Catch ex As Exception
                Dim MsjEx As String = String.Format("BulkIns {0} : {1}", BookName, ex.Message)
                Console.WriteLine(MsjEx)
                Throw New Exception(MsjEx)
            End Try
        End Sub

        Public Sub TruncateLista(BookName As String)
            Try

                Dim TABLA_SQL As String = BookName
                Using conn As New SqlClient.SqlConnection

                conn.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                conn.Open()
                ' The table name is appended directly to the statement text.
                Using cmd As New SqlClient.SqlCommand("Truncate table " + TABLA_SQL, conn)
                cmd.ExecuteNonQuery()
                End Using
                End Using

            Catch ex As Exception
                Dim MsjEx As String = String.Format("TruncateLista {0} : {1}", BookName, ex.Message)
                Console.WriteLine(MsjEx)
                Throw New Exception(MsjEx)
            End Try
        End Sub
#End Region

    End Class

End Namespace
