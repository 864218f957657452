' Wraps a data-layer object for the fixed dbCATEGORIASNOMINA table and adds two jobs of its own.
' UpDateConceptosSAT reads a catalog from embedded resources, empties the table and inserts each
' catalog row on its own connection. GetBookStructure describes the table as a book, using the
' shared Campos array. Every failure is rethrown with the class and method name in front and the
' original exception kept as InnerException.
Imports GarreVel.DataLayer

Namespace Global.LORVAVEX.Zalbeno.BusinessLayer

    ''' <summary>
    ''' Crea la tabla fija con CLS_dbCATEGORIASNOMINADAL (los instaladores CLS_CHKEspiritBAL y CLS_CHKVeltaRixBAL la llaman),
    ''' como los demás CLS_db*BAL.
    ''' </summary>
    Public Class CLS_dbCATEGORIASNOMINABAL
        ''' <summary>
        ''' Used only by the constructor and CreaEstructura; UpDateConceptosSAT opens its own
        ''' SqlConnection instead.
        ''' </summary>
        Private m_EntityObjectDAL As CLS_dbCATEGORIASNOMINADAL

        Public Sub New()
            m_EntityObjectDAL = New CLS_dbCATEGORIASNOMINADAL()
        End Sub

        Public Function CreaEstructura() As Boolean
            Try
                Return m_EntityObjectDAL.CreaEstructura()
            Catch __exception As Exception
                Dim RaiseMessage As String = String.Format("CLS_dbCATEGORIASNOMINABAL.CreaEstructura: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Function

        ''' <summary>
        ''' Pone en la tabla fija dbCATEGORIASNOMINA (periodicidades de pago del SAT: CLAVE, DESCRIPCION, DIAS) los renglones
        ''' del catálogo dbCATEGORIASNOMINA_REG de los recursos; el instalador de GarreVel no la llena con SaveCatalogoFijo.
        ''' Un catálogo sin renglones deja la tabla como estaba.
        ''' </summary>
        Public Sub UpDateConceptosSAT()
            Try
                Dim Catalogo As DataTable = GarreVel.BusinessLayer.ModLibros.LeeCatalogo("dbCATEGORIASNOMINA.xlsx", GarreVel.My.Resources.dbCATEGORIASNOMINA_REG)
                ' A missing catalog (Nothing) is treated the same as an empty one.
                If Catalogo Is Nothing OrElse Catalogo.Rows.Count = 0 Then Return
                Dim Conexion As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                Dim Columnas As New List(Of String)
                Dim Parametros As New List(Of String)
                For Each Columna As DataColumn In Catalogo.Columns
                    ' The parameter name is taken before the column is added, so the first column
                    ' gets @P0. For columns CLAVE, DESCRIPCION, DIAS this builds "VALUES (@P0,
                    ' @P1, @P2)".
                    Parametros.Add("@P" & Columnas.Count)
                    Columnas.Add(Columna.ColumnName)
                Next
                Dim Sql As String = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", CLS_dbCATEGORIASNOMINADAL.HeaderTableName,
                                                  String.Join(", ", Columnas), String.Join(", ", Parametros))
                Using Cn As New System.Data.SqlClient.SqlConnection(Conexion)
                    Cn.Open()
                    ' No transaction spans the delete and the inserts, so a failing insert leaves
                    ' only the rows inserted before it.
                    Using Borra As New System.Data.SqlClient.SqlCommand(String.Format("DELETE FROM {0}", CLS_dbCATEGORIASNOMINADAL.HeaderTableName), Cn)
                        Borra.ExecuteNonQuery()
                    End Using
                    For Each Renglon As DataRow In Catalogo.Rows
                        Using Cmd As New System.Data.SqlClient.SqlCommand(Sql, Cn)
                            For i As Integer = 0 To Columnas.Count - 1
                                ' Renglon(i) is read by position; it matches Columnas(i) because
                                ' both lists come from the same Catalogo.Columns order.
                                Cmd.Parameters.AddWithValue(Parametros(i), Renglon(i))
                            Next
                            Cmd.ExecuteNonQuery()
                        End Using
                    Next
                End Using
            Catch __exception As Exception
                Dim RaiseMessage As String = String.Format("CLS_dbCATEGORIASNOMINABAL.UpDateConceptosSAT: {0}", __exception.Message)
                Throw New Exception(RaiseMessage, __exception)
            End Try
        End Sub

        ''' <summary>Libro "PERIODICIDADPAGO" sobre la tabla fija dbCATEGORIASNOMINA (campos de CLS_dbCATEGORIASNOMINA_INFO.FieldNames).</summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Return GarreVel.BusinessLayer.ModLibros.Estructura(AssemblyName, CLS_dbCATEGORIASNOMINADAL.BookName, CLS_dbCATEGORIASNOMINADAL.HeaderTableName,
                                                      CLS_dbCATEGORIASNOMINADAL.DetailTableName, "1.0.0.1", Campos)
        End Function

        ''' <summary>
        ''' Each row holds three strings: the field name, "TEXTO", and "E". The whole array is
        ''' passed to ModLibros.Estructura.
        ''' </summary>
        Private Shared ReadOnly Campos(,) As String = {
            {"CLAVE", "TEXTO", "E"},
            {"DESCRIPCION", "TEXTO", "E"},
            {"DIAS", "TEXTO", "E"}}

    End Class

End Namespace
