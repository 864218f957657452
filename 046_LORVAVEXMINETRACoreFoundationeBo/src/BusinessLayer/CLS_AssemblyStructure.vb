Namespace BusinessLayer

    ''' <summary>
    ''' Base del verificador de estructuras de cada módulo (CHK): el módulo dice qué books usa
    ''' (GetDefaultBookStruct) y ExecuteAssemblyBookStructure los crea o completa en la base.
    ''' </summary>
    Public MustInherit Class CLS_AssemblyStructure

        Private ReadOnly m_ProgressTable As DataTable = NuevaTablaAvance()

        ''' <summary>
        ''' Avance de la verificación en por ciento (0 a 100): se avisa al empezar y después de
        ''' cada book verificado (el CHK automático lo manda por su canal al programa que lo lanzó).
        ''' </summary>
        Public Event ProgressPercent(ByVal percent As Short)

        ''' <summary>
        ''' Avance de la verificación, un renglón por book (Book, Descripcion, Estado); la forma de
        ''' avance (WinForms.xFrmProgress) la muestra mientras corre ExecuteAssemblyBookStructure.
        ''' </summary>
        Public ReadOnly Property ProgressTable As DataTable
            Get
                Return m_ProgressTable
            End Get
        End Property

        Private Shared Function NuevaTablaAvance() As DataTable
            Dim dt As New DataTable("Progress")
            dt.Columns.Add("Book", GetType(String))
            dt.Columns.Add("Descripcion", GetType(String))
            dt.Columns.Add("Estado", GetType(String))
            Return dt
        End Function

        ''' <summary>Crea o completa cada book que declara el módulo. Regresa cuántos books quedaron.</summary>
        Public Overridable Function ExecuteAssemblyBookStructure() As Integer
            Dim Libros As List(Of CLS_BookStructure) = GetDefaultBookStruct()
            Dim Cuantos As Integer = 0
            If Libros Is Nothing Then Return 0
            ' Primero los books que nombran sus tablas (dbENC46, ReciboNomina, ...): las de los demás se nombran por su id
            ' (dbENCnn) y así no toman el nombre que otro book declara.
            Libros = Libros.Where(Function(l) l IsNot Nothing AndAlso Not String.IsNullOrEmpty(l.BookInfo.HeaderTableName)).
                            Concat(Libros.Where(Function(l) l Is Nothing OrElse String.IsNullOrEmpty(l.BookInfo.HeaderTableName))).ToList()
            Dim Total As Integer = Libros.Count
            Dim Vistos As Integer = 0
            RaiseEvent ProgressPercent(0)
            For Each Libro As CLS_BookStructure In Libros
                Vistos += 1
                If Libro Is Nothing Then Continue For
                Dim Avance As DataRow = m_ProgressTable.Rows.Add(Libro.BookInfo.Name, Libro.Description, "Verificando")
                Libro.Execute()
                Avance("Estado") = "Listo"
                Cuantos += 1
                RaiseEvent ProgressPercent(CShort(Vistos * 100 \ Total))
            Next
            If Total = 0 Then RaiseEvent ProgressPercent(100)
            Return Cuantos
        End Function

        Public Overridable Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            Return New List(Of CLS_BookStructure)
        End Function

        Public Overridable Function GetAssemblyName() As String
            Return ""
        End Function

        Public Overridable Function GetAssemblyDescription() As String
            Return ""
        End Function

        Public Overridable Function GetAssemblyIcon() As System.Drawing.Image
            Return Nothing
        End Function

        Public Overridable Function GetAssemblyUrl() As String
            Return ""
        End Function

    End Class

End Namespace
