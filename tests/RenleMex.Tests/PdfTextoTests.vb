Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports UglyToad.PdfPig.Writer
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Core

Public Class PdfTextoTests

    ''' <summary>Writes a one-page PDF holding the given lines, top to bottom.</summary>
    Public Shared Sub CrearPdf(ruta As String, ParamArray lineas() As String)
        Dim builder As New PdfDocumentBuilder()
        Dim fuente = builder.AddStandard14Font(Standard14Font.Helvetica)
        Dim pagina = builder.AddPage(UglyToad.PdfPig.Content.PageSize.Letter)
        For i As Integer = 0 To lineas.Length - 1
            pagina.AddText(lineas(i), 10, New PdfPoint(40, 740 - i * 14), fuente)
        Next
        File.WriteAllBytes(ruta, builder.Build())
    End Sub

    <Fact>
    Public Sub GetTextFromPage_DaLasLineasEnElOrdenDelDibujo()
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "texto_" & Guid.NewGuid().ToString("N") & ".pdf")
        CrearPdf(ruta, "RFC Folio", "XAXX010101000 25NA1234567", "Sentido: Positivo")

        Using reader As New PdfReader(ruta)
            Using pdfDoc As New PdfDocument(reader)
                Assert.Equal(1, pdfDoc.GetNumberOfPages())
                Dim texto As String = PdfTextExtractor.GetTextFromPage(pdfDoc.GetPage(1), New SimpleTextExtractionStrategy())
                Assert.Equal("RFC Folio" & vbLf & "XAXX010101000 25NA1234567" & vbLf & "Sentido: Positivo", texto.TrimEnd(vbLf))
            End Using
        End Using
    End Sub

End Class
