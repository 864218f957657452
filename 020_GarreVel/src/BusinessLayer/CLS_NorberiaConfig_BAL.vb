' Describes and accesses the single import-configuration record. GetBookStructure describes the
' book for the installer from the fixed Campos table, Save hands a filled object to the data
' layer, and GetConfig reads the stored row back into an object. GetConfig turns loosely typed
' column values into typed ones: numbers go through Val, text is concatenated with an empty
' string, and flags go through EsVerdadero.
Imports LORVAVEX.MINETRA
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports Campo = GarreVel.EntityObjects.CLS_NorberiaConfig_INFO.FieldNames.Header

Namespace BusinessLayer
''' <summary>
''' Libro "NorberiaConfig" (configuración de la importación): estructura del libro para el instalador,
''' y lectura/escritura del registro a través de CLS_NorberiaConfig_DAL.
''' </summary>
Public Class CLS_NorberiaConfig_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = CLS_NorberiaConfig_DAL.BookName

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        ' The header table takes the book's own name and the detail table takes that name plus
        ' "Det".
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>Los campos que CLS_NorberiaConfig_DAL.Save escribe, en ese orden.</summary>
    Private Shared ReadOnly Campos(,) As String = {{"OriginData", "TEXTO", "E"}, {"TypeImport", "TEXTO", "E"}, {"IdProject", "NUMERO", "E"},
            {"InputPath", "TEXTO", "E"}, {"MoveFile", "SINO", "E"}, {"OutputPath", "TEXTO", "E"}, {"ComprobantePath", "TEXTO", "E"},
            {"ProcessAutomatic", "SINO", "E"}, {"TypeSummary", "TEXTO", "E"}, {"ProcessYear", "NUMERO", "E"}, {"processMonth", "NUMERO", "E"},
            {"IdProjectEspirit", "NUMERO", "E"}, {"RestarMontosPerc", "SINO", "E"}, {"ClaveSAT", "SINO", "E"}}

    Public Function Save(NorberiaConfigInfo As CLS_NorberiaConfig_INFO) As Integer
        Return New CLS_NorberiaConfig_DAL().Save(NorberiaConfigInfo)
    End Function

    ''' <summary>El registro de configuración; sin registro, un objeto vacío (Id 0).</summary>
    Public Function GetConfig() As CLS_NorberiaConfig_INFO
        Dim Info As New CLS_NorberiaConfig_INFO
        Dim dt As DataTable = New CLS_NorberiaConfig_DAL().GetConfig()
        ' Only the first row is read, and any further rows are ignored.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Dim r As DataRow = dt.Rows(0)
            ' Concatenating with "" turns DBNull into an empty string, which Val reads as 0. Val
            ' also keeps leading digits, so "12abc" gives 12.
            Info.Id = CInt(Val(r(Campo.Id) & ""))
            Info.IdProject = CInt(Val(r(Campo.IdProject) & ""))
            ' Text fields become an empty string rather than Nothing when the column is DBNull.
            Info.Origin = r(Campo.Origin) & ""
            Info.InputPath = r(Campo.InputPath) & ""
            Info.MoveFile = EsVerdadero(r(Campo.MoveFile))
            Info.OutputPath = r(Campo.OuputPath) & ""
            Info.TypeImport = r(Campo.TypeImport) & ""
            Info.ComprobantePath = r(Campo.ComprobantePath) & ""
            Info.ProcessAutomatic = EsVerdadero(r(Campo.ProcessAutomatic))
            Info.TypeSummary = r(Campo.TypeSummary) & ""
            Info.ProcessYear = CInt(Val(r(Campo.ProcessYear) & ""))
            Info.processMonth = CInt(Val(r(Campo.processMonth) & ""))
            ' This identifier stays as text, with no numeric conversion.
            Info.IdProyectoEspirit = r(Campo.IdProjectEspirit) & ""
            Info.RestarMontosPerc = EsVerdadero(r(Campo.RestarMontosPerc))
            Info.ClavesAT = EsVerdadero(r(Campo.ClaveSAT))
        End If
        Return Info
    End Function

    ''' <summary>
    ''' Only a trimmed "1" or "true" in any letter case counts as true. For example, " TRUE " gives
    ''' True, while "0", "yes", Nothing and DBNull give False.
    ''' </summary>
    Private Shared Function EsVerdadero(Valor As Object) As Boolean
        If Valor Is Nothing OrElse IsDBNull(Valor) Then Return False
        Dim s As String = Valor.ToString.Trim
        Return s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase)
    End Function
End Class
End Namespace
