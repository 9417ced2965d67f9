Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener

Public Class PdfTextoTests

    <Fact>
    Public Sub GetTextFromPage_DaLasLineasEnElOrdenDelDibujo()
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "texto_" & Guid.NewGuid().ToString("N") & ".pdf")
        Entorno.CrearPdf(ruta, "RFC Folio", "XAXX010101000 25NA1234567", "Sentido: Positivo")

        Using reader As New PdfReader(ruta)
            Using pdfDoc As New PdfDocument(reader)
                Assert.Equal(1, pdfDoc.GetNumberOfPages())
                Dim texto As String = PdfTextExtractor.GetTextFromPage(pdfDoc.GetPage(1), New SimpleTextExtractionStrategy())
                Assert.Equal("RFC Folio" & vbLf & "XAXX010101000 25NA1234567" & vbLf & "Sentido: Positivo", texto.TrimEnd(vbLf))
            End Using
        End Using
    End Sub

End Class
