Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    ''' <summary>
    ''' Lectura y escritura de documentos en un book. Un book (dbCONF_BLOQ / dbMAESTRA) guarda cada
    ''' documento como una fila de su tabla de encabezado (dbENCnn: CVE_ENC, CVE_BLOQ, NUM_DOC,
    ''' FHA_ALTA, FHA_CAMBIO + los campos de su plantilla) y sus renglones en la tabla de detalle
    ''' (dbDETnn: idDet, CVE_BLOQ, CVE_ENC, NUM_DOC, FHA_ALTA, FHA_CAMBIO + campos). NUM_DOC es el
    ''' folio del documento dentro del book (dbCONF_BLOQ.FOL_ACT guarda el siguiente); un NUM_DOC
    ''' negativo es un documento borrado.
    ''' </summary>
    Public Module Functions

        ''' <summary>Tabla de encabezado del book (por nombre del book o por su propia tabla).</summary>
        Public Function GetHeaderTableName(ByVal BookName As String, Optional ByVal ConnectionString As String = "") As String
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
        End Function

        ''' <summary>Tabla de detalle del book.</summary>
        Public Function GetDetailTableName(ByVal BookName As String, Optional ByVal ConnectionString As String = "") As String
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
        End Function

        ''' <summary>
        ''' Agrega un documento al book: toma el siguiente folio (NUM_DOC), escribe el encabezado
        ''' y un renglón de detalle por cada lista de DetailValues. Regresa el NUM_DOC nuevo.
        ''' </summary>
        Public Function InsertinBook(ByVal BookName As String, ByVal HeaderValues As List(Of CLS_FieldValues),
                                     Optional ByVal DetailValues As List(Of List(Of CLS_FieldValues)) = Nothing, Optional ByVal ConnectionString As String = "") As Integer
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Dim dr As DataRow = Maestra.GetBookRow(BookName)
            If dr Is Nothing Then Throw New Exception(String.Format("InsertinBook: no existe el book '{0}'.", BookName))
            Dim BookId As Integer = CInt(dr("CVE_BLOQ"))
            Dim Enc As String = CStr(dr("TAB_ENC")).Trim
            Dim Det As String = CStr(dr("TAB_DET")).Trim

            Dim NumDoc As Integer = SiguienteFolio(BookId, Enc, ConnectionString)
            Dim Ahora As Date = Now

            ' Encabezado. CVE_ENC es el consecutivo de la tabla.
            Dim Columnas As New List(Of String) From {"CVE_ENC", "CVE_BLOQ", "NUM_DOC", "FHA_ALTA", "FHA_CAMBIO"}
            Dim Valores As New List(Of String) From {"COALESCE(MAX(CVE_ENC), 0) + 1", "@CVE_BLOQ", "@NUM_DOC", "@FHA", "@FHA"}
            Dim Parametros As New List(Of Object) From {"@CVE_BLOQ", BookId, "@NUM_DOC", NumDoc, "@FHA", Ahora}
            AgregaCampos(HeaderValues, Columnas, Valores, Parametros)
            CLS_Conexion.Ejecutar(String.Format("INSERT INTO {0} ({1}) SELECT {2} FROM {0}", Enc, String.Join(", ", Columnas), String.Join(", ", Valores)),
                                  ConnectionString, Parametros)

            If DetailValues IsNot Nothing AndAlso DetailValues.Count > 0 Then
                Dim CveEnc As Object = CLS_Conexion.Escalar(String.Format("SELECT MAX(CVE_ENC) FROM {0} WHERE NUM_DOC = @NUM_DOC", Enc), ConnectionString, "@NUM_DOC", NumDoc)
                InsertaDetalle(Det, BookId, CInt(CveEnc), NumDoc, DetailValues, Ahora, ConnectionString)
            End If
            Return NumDoc
        End Function

        ''' <summary>
        ''' Cambia el documento NUM_DOC = Id: escribe los campos del encabezado y, cuando
        ''' DetailValues no es Nothing, reemplaza sus renglones de detalle. Regresa cuántas filas
        ''' de encabezado cambiaron (0 si el documento no existe).
        ''' </summary>
        Public Function UpdateinBook(ByVal BookName As String, ByVal HeaderValues As List(Of CLS_FieldValues),
                                     Optional ByVal DetailValues As List(Of List(Of CLS_FieldValues)) = Nothing, Optional ByVal Id As Long = 0,
                                     Optional ByVal ConnectionString As String = "") As Integer
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Dim dr As DataRow = Maestra.GetBookRow(BookName)
            If dr Is Nothing Then Throw New Exception(String.Format("UpdateinBook: no existe el book '{0}'.", BookName))
            Dim BookId As Integer = CInt(dr("CVE_BLOQ"))
            Dim Enc As String = CStr(dr("TAB_ENC")).Trim
            Dim Det As String = CStr(dr("TAB_DET")).Trim
            Dim Ahora As Date = Now

            Dim Columnas As New List(Of String)
            Dim Valores As New List(Of String)
            Dim Parametros As New List(Of Object) From {"@NUM_DOC", Id, "@FHA", Ahora}
            AgregaCampos(HeaderValues, Columnas, Valores, Parametros)
            Dim Asignaciones As New List(Of String) From {"FHA_CAMBIO = @FHA"}
            For i As Integer = 0 To Columnas.Count - 1
                Asignaciones.Add(Columnas(i) & " = " & Valores(i))
            Next
            Dim Filas As Integer = CLS_Conexion.Ejecutar(String.Format("UPDATE {0} SET {1} WHERE NUM_DOC = @NUM_DOC", Enc, String.Join(", ", Asignaciones)),
                                                         ConnectionString, Parametros)

            If Filas > 0 AndAlso DetailValues IsNot Nothing Then
                Dim CveEnc As Object = CLS_Conexion.Escalar(String.Format("SELECT MAX(CVE_ENC) FROM {0} WHERE NUM_DOC = @NUM_DOC", Enc), ConnectionString, "@NUM_DOC", Id)
                CLS_Conexion.Ejecutar(String.Format("DELETE FROM {0} WHERE NUM_DOC = @NUM_DOC", Det), ConnectionString, "@NUM_DOC", Id)
                InsertaDetalle(Det, BookId, CInt(CveEnc), CInt(Id), DetailValues, Ahora, ConnectionString)
            End If
            Return Filas
        End Function

        ''' <summary>Siguiente folio del book: el mayor de FOL_ACT y uno más que los NUM_DOC ya usados; FOL_ACT pasa al que le sigue.</summary>
        Private Function SiguienteFolio(ByVal BookId As Integer, ByVal Enc As String, ByVal ConnectionString As String) As Integer
            Dim FolAct As Object = CLS_Conexion.Escalar("SELECT FOL_ACT FROM dbCONF_BLOQ WHERE CVE_BLOQ = @CVE_BLOQ", ConnectionString, "@CVE_BLOQ", BookId)
            Dim MaxDoc As Object = CLS_Conexion.Escalar(String.Format("SELECT MAX(ABS(NUM_DOC)) FROM {0}", Enc), ConnectionString)
            Dim Folio As Integer = Math.Max(If(IsDBNull(FolAct) OrElse FolAct Is Nothing, 0, CInt(FolAct)),
                                            If(IsDBNull(MaxDoc) OrElse MaxDoc Is Nothing, 0, CInt(MaxDoc)) + 1)
            CLS_Conexion.Ejecutar("UPDATE dbCONF_BLOQ SET FOL_ACT = @FOLIO WHERE CVE_BLOQ = @CVE_BLOQ", ConnectionString, "@FOLIO", Folio + 1, "@CVE_BLOQ", BookId)
            Return Folio
        End Function

        Private Sub InsertaDetalle(ByVal Det As String, ByVal BookId As Integer, ByVal CveEnc As Integer, ByVal NumDoc As Integer,
                                   ByVal DetailValues As List(Of List(Of CLS_FieldValues)), ByVal Ahora As Date, ByVal ConnectionString As String)
            For Each Renglon As List(Of CLS_FieldValues) In DetailValues
                If Renglon Is Nothing Then Continue For
                Dim Columnas As New List(Of String) From {"idDet", "CVE_BLOQ", "CVE_ENC", "NUM_DOC", "FHA_ALTA", "FHA_CAMBIO"}
                Dim Valores As New List(Of String) From {"COALESCE(MAX(idDet), 0) + 1", "@CVE_BLOQ", "@CVE_ENC", "@NUM_DOC", "@FHA", "@FHA"}
                Dim Parametros As New List(Of Object) From {"@CVE_BLOQ", BookId, "@CVE_ENC", CveEnc, "@NUM_DOC", NumDoc, "@FHA", Ahora}
                AgregaCampos(Renglon, Columnas, Valores, Parametros)
                CLS_Conexion.Ejecutar(String.Format("INSERT INTO {0} ({1}) SELECT {2} FROM {0}", Det, String.Join(", ", Columnas), String.Join(", ", Valores)),
                                      ConnectionString, Parametros)
            Next
        End Sub

        ''' <summary>Agrega cada campo como columna = @Pn con su valor convertido según su tipo.</summary>
        Private Sub AgregaCampos(ByVal Campos As List(Of CLS_FieldValues), ByVal Columnas As List(Of String),
                                 ByVal Valores As List(Of String), ByVal Parametros As List(Of Object))
            If Campos Is Nothing Then Return
            For Each Campo As CLS_FieldValues In Campos
                If Campo Is Nothing OrElse String.IsNullOrEmpty(Campo.FieldName) Then Continue For
                Dim Nombre As String = "@P" & Columnas.Count
                Columnas.Add(Campo.FieldName.Trim)
                Valores.Add(Nombre)
                Parametros.Add(Nombre)
                Parametros.Add(ConvierteValor(Campo.Value, Campo.FieldType))
            Next
        End Sub

        ''' <summary>
        ''' Valor que se guarda según el tipo del campo: texto tal cual, números como Decimal
        ''' (vacío = 0), fechas como Date (vacía o mínima = NULL), lógicos como 1/0.
        ''' </summary>
        Friend Function ConvierteValor(ByVal Valor As Object, ByVal Tipo As ModEnums.FieldType) As Object
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return DBNull.Value
            If TypeOf Valor Is Byte() Then Return Valor
            Select Case Tipo
                Case FieldType.Numeric, FieldType.Integer, FieldType.Decimal, FieldType.Currency, FieldType.Key, FieldType.Id, FieldType.Catalog
                    If TypeOf Valor Is Boolean Then Return If(CBool(Valor), 1D, 0D)
                    If TypeOf Valor Is String AndAlso CStr(Valor).Trim = "" Then Return 0D
                    If IsNumeric(Valor) Then Return CDec(Valor)
                    Return Valor
                Case FieldType.Boolean
                    If TypeOf Valor Is String AndAlso CStr(Valor).Trim = "" Then Return 0
                    Return If(CBool(Valor), 1, 0)
                Case FieldType.Date, FieldType.DateTime
                    If TypeOf Valor Is String AndAlso CStr(Valor).Trim = "" Then Return DBNull.Value
                    If TypeOf Valor Is Date Then
                        If CDate(Valor) = Date.MinValue Then Return DBNull.Value
                        Return Valor
                    End If
                    If IsDate(Valor) Then Return CDate(Valor)
                    Return Valor
                Case Else
                    If TypeOf Valor Is Date Then Return Valor
                    Return CStr(Valor)
            End Select
        End Function

    End Module

End Namespace
