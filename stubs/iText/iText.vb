' Stand-in for iText 7's text extraction (iText.Kernel.Pdf and its Canvas.Parser namespaces), which
' no registry here serves. Only the members that RenleMex's processors call are written; reading
' the PDF and its text is handed on to the PdfPig package.
Imports UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor

Namespace iText.Kernel.Pdf

    ''' <summary>Opens the PDF file at the given path.</summary>
    Public Class PdfReader
        Implements IDisposable

        Friend ReadOnly Documento As UglyToad.PdfPig.PdfDocument

        Public Sub New(ruta As String)
            Documento = UglyToad.PdfPig.PdfDocument.Open(ruta)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Documento.Dispose()
        End Sub
    End Class

    ''' <summary>The document read by a PdfReader; pages are numbered from 1.</summary>
    Public Class PdfDocument
        Implements IDisposable

        Private ReadOnly _reader As PdfReader

        Public Sub New(reader As PdfReader)
            _reader = reader
        End Sub

        Public Function GetNumberOfPages() As Integer
            Return _reader.Documento.NumberOfPages
        End Function

        Public Function GetPage(numero As Integer) As PdfPage
            Return New PdfPage(_reader.Documento.GetPage(numero))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PdfPage
        Friend ReadOnly Pagina As UglyToad.PdfPig.Content.Page

        Friend Sub New(pagina As UglyToad.PdfPig.Content.Page)
            Me.Pagina = pagina
        End Sub
    End Class

End Namespace

Namespace iText.Kernel.Pdf.Canvas.Parser.Listener

    Public Interface ITextExtractionStrategy
    End Interface

    ''' <summary>Keeps the text of every page read with it, as iText's does.</summary>
    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy
        Friend Texto As String = ""
    End Class

End Namespace

Namespace iText.Kernel.Pdf.Canvas.Parser

    Public NotInheritable Class PdfTextExtractor

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The page's text in the order the page draws it, one line of text a line, lines joined
        ''' by "\n", added to what the strategy already holds; the strategy's whole text is returned.
        ''' </summary>
        Public Shared Function GetTextFromPage(page As PdfPage, strategy As Listener.ITextExtractionStrategy) As String
            Dim simple = DirectCast(strategy, Listener.SimpleTextExtractionStrategy)
            simple.Texto &= ContentOrderTextExtractor.GetText(page.Pagina).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            Return simple.Texto
        End Function

    End Class

End Namespace
