' Stand-in de iTextSharp 5 (iTextSharp.text.pdf.PdfReader y iTextSharp.text.pdf.parser): abre el PDF
' con PdfPig y regresa el texto de cada página, una línea por renglón, como SimpleTextExtractionStrategy.
Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor

Namespace Global.iTextSharp.text.pdf

    Public Class PdfReader
        Friend ReadOnly Documento As PdfDocument

        Public Sub New(ByVal filename As String)
            Documento = PdfDocument.Open(filename)
        End Sub

        Public ReadOnly Property NumberOfPages As Integer
            Get
                Return Documento.NumberOfPages
            End Get
        End Property

        Public Sub Close()
            Documento.Dispose()
        End Sub
    End Class

End Namespace

Namespace Global.iTextSharp.text.pdf.parser

    Public Interface ITextExtractionStrategy
    End Interface

    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy
    End Class

    Public NotInheritable Class PdfTextExtractor
        Public Shared Function GetTextFromPage(ByVal reader As Global.iTextSharp.text.pdf.PdfReader, ByVal pageNumber As Integer, ByVal strategy As ITextExtractionStrategy) As String
            ' The strategy argument is ignored; in iTextSharp the strategy passed in decides how
            ' the page text is put together.
            Return ContentOrderTextExtractor.GetText(reader.Documento.GetPage(pageNumber), True)
        End Function
    End Class

End Namespace
