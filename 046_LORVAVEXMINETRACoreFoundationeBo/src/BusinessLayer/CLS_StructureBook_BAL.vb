Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace BusinessLayer

    ''' <summary>
    ''' Lote de documentos de un book que se llena en memoria y se guarda de una vez con InsertBook
    ''' (importaciones de miles de renglones). Data tiene las columnas de la tabla del book para la
    ''' sección (1 = encabezado, 2 = detalle). Fol_Act es el folio (NUM_DOC) que toma el siguiente
    ''' renglón de encabezado que se agregue con AddRow; los renglones hijos lo leen antes del
    ''' AddRow de su padre para apuntarle.
    ''' </summary>
    Public Class CLS_StructureBook_BAL

        Private ReadOnly m_DAL As New CLS_StructureBook_DAL
        Private m_BookId As Integer

        Public Property BookName As String = ""
        Public Property Section As Integer = CLS_StructureBook_DAL.SECCION_ENCABEZADO
        Public Property Data As DataTable
        Public Property Fol_Act As Integer

        Public Sub New()
        End Sub

        ''' <summary>Lote vacío para la sección del book; su primer folio es el actual del book (FOL_ACT).</summary>
        Public Sub New(ByVal BookName As String, ByVal Section As Integer)
            Me.BookName = BookName
            Me.Section = Section
            Data = m_DAL.GetStructure(BookName, Section)
            Fol_Act = m_DAL.GetFolio(BookName, m_BookId)
        End Sub

        ''' <summary>
        ''' Agrega el renglón (hecho con Data.NewRow) al lote con su book (CVE_BLOQ) y fecha de alta;
        ''' un renglón de encabezado sin NUM_DOC toma Fol_Act, y Fol_Act pasa al siguiente.
        ''' </summary>
        Public Sub AddRow(ByVal Row As DataRow)
            If Data.Columns.Contains("CVE_BLOQ") AndAlso IsDBNull(Row("CVE_BLOQ")) Then Row("CVE_BLOQ") = m_BookId
            If Data.Columns.Contains("FHA_ALTA") AndAlso IsDBNull(Row("FHA_ALTA")) Then Row("FHA_ALTA") = Now
            If Section = CLS_StructureBook_DAL.SECCION_ENCABEZADO Then
                If Data.Columns.Contains("NUM_DOC") AndAlso IsDBNull(Row("NUM_DOC")) Then Row("NUM_DOC") = Fol_Act
                Fol_Act += 1
            End If
            Data.Rows.Add(Row)
        End Sub

        ''' <summary>Guarda cada lote en la tabla de su book y deja el folio del book en el siguiente al último usado.</summary>
        Public Sub InsertBook(ByVal Books As List(Of CLS_StructureBook_BAL))
            If Books Is Nothing Then Return
            For Each Libro As CLS_StructureBook_BAL In Books
                If Libro Is Nothing OrElse Libro.Data Is Nothing Then Continue For
                m_DAL.BulkIns(Libro.Data.TableName, Libro.Data)
                If Libro.Section = CLS_StructureBook_DAL.SECCION_ENCABEZADO Then m_DAL.UpdateFolAct(Libro.Data.TableName, Libro.Data.Rows.Count)
            Next
        End Sub

    End Class

End Namespace
