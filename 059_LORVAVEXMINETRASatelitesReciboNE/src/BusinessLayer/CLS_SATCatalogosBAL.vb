' Clases de ReciboNETCore: los catálogos del SAT con los que los importadores de layouts
' (Interfaces) validan cada valor (ExisteEnCatalogo), su libro y la carga de sus datos (GetData, que CLS_CatalogosSAT_BAL
' guarda).
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer.Catalog

Namespace BusinessLayer
    ''' <summary>
    ''' Un catálogo del SAT guardado en su libro (tabla con el nombre del libro, columna Clave, filas vivas num_doc &gt; 0).
    ''' Las claves se leen una vez por instancia y se comparan sin distinguir mayúsculas ni espacios al final, como
    ''' compara SQL Server.
    ''' </summary>
    Public MustInherit Class CLS_SATCatalogoBAL

        Private m_Claves As HashSet(Of String)

        Protected ReadOnly BookName As String

        Protected Sub New(ByVal BookName As String)
            Me.BookName = BookName
        End Sub

        ''' <summary>El libro del catálogo (tabla con su nombre): clave y descripción.</summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Return LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0",
                                                                                                 New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}})
        End Function

        ''' <summary>
        ''' Los renglones del catálogo (columnas Clave y Descripcion): la hoja con el nombre del libro del libro de catálogos
        ''' CatalogosSAT.xlsx junto a los programas si existe (el que se actualiza con las publicaciones del SAT), o el que
        ''' viaja con el módulo.
        ''' </summary>
        Public Function GetData() As DataTable
            Dim Archivo As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CatalogosSAT.xlsx")
            Dim Temporal As Boolean = Not IO.File.Exists(Archivo)
            If Temporal Then
                Archivo = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xlsx")
                IO.File.WriteAllBytes(Archivo, My.Resources.CatalogosSAT)
            End If
            Try
                Dim Hojas As DataSet = LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(Archivo)
                If Not Hojas.Tables.Contains(BookName) Then Throw New Exception(String.Format("El libro de catálogos no trae la hoja {0}.", BookName))
                Return Hojas.Tables(BookName)
            Finally
                If Temporal Then IO.File.Delete(Archivo)
            End Try
        End Function

        Public Function ExisteEnCatalogo(ByVal Clave As Object) As Boolean
            If Clave Is Nothing OrElse IsDBNull(Clave) Then Return False
            If m_Claves Is Nothing Then
                Dim Claves As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each Fila As DataRow In (New CLS_GenericCatalogDAL).GetValuesCatalogSAT(BookName, "Clave").Rows
                    If Not IsDBNull(Fila(0)) Then Claves.Add(CStr(Fila(0)).TrimEnd)
                Next
                m_Claves = Claves
            End If
            Return m_Claves.Contains(CStr(Clave).TrimEnd)
        End Function

    End Class

    ''' <summary>Catálogo del SAT de bancos (libro SATBancos).</summary>
    Public Class CLS_SATBancosBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATBancos")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de estados (libro SATEstados).</summary>
    Public Class CLS_SATEstadosBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATEstados")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de orígenes del recurso (libro SATOrigenRecurso).</summary>
    Public Class CLS_SATOrigenRecursoBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATOrigenRecurso")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de periodicidades de pago (libro SATPeriodicidadPago).</summary>
    Public Class CLS_SATPeriodicidadPagoBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATPeriodicidadPago")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de riesgos de puesto (libro SATRiesgoPuesto).</summary>
    Public Class CLS_SATRiesgoPuestoBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATRiesgoPuesto")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de contrato (libro SATTipoContrato).</summary>
    Public Class CLS_SATTipoContratoBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoContrato")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de deducción (libro SATTipoDeduccion).</summary>
    Public Class CLS_SATTipoDeduccionBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoDeduccion")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de percepción (libro SATTipoPercepcion).</summary>
    Public Class CLS_SATTipoPercepcionBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoPercepcion")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de horas extra (libro SATTipoHoras).</summary>
    Public Class CLS_SATTipoHorasBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoHoras")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de incapacidad (libro SATTipoIncapacidad).</summary>
    Public Class CLS_SATTipoIncapacidadBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoIncapacidad")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de jornada (libro SATTipoJornada).</summary>
    Public Class CLS_SATTipoJornadaBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoJornada")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de otro pago (libro SATTipoOtroPago).</summary>
    Public Class CLS_SATTipoOtroPagoBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoOtroPago")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de nómina (libro SATTipoNomina).</summary>
    Public Class CLS_SATTipoNominaBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoNomina")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de tipos de régimen (libro SATTipoRegimen).</summary>
    Public Class CLS_SATTipoRegimenBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATTipoRegimen")
        End Sub
    End Class

    ''' <summary>Catálogo del SAT de regímenes fiscales (libro SATRegimenFiscal).</summary>
    Public Class CLS_SATRegimenFiscalBAL
        Inherits CLS_SATCatalogoBAL
        Public Sub New()
            MyBase.New("SATRegimenFiscal")
        End Sub
    End Class
End Namespace
