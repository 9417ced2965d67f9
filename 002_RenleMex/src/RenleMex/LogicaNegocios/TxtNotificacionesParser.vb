' Turns the text of a SAT mailbox export into NotificacionRecord objects. Lines are read one by
' one: separator lines are skipped, a bare line sets the section applied to later records, and a
' record line of labelled, pipe-separated fields is matched by one regular expression. A line that
' does not match is kept and joined with the following lines until the joined text matches.
' ParseNotificacionesFile reads a whole file and delegates, and ParseSample runs the same parser
' on built-in text.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace LogicaNegocios
	''' <summary>
	''' The parser always gives Seccion and Tipo the same value; FechaNotificacion stays Nothing
	''' when the date text is not a valid day.
	''' </summary>
	Public Class NotificacionRecord
        Public Property Seccion As String
		Public Property Tipo As String
		Public Property Folio As String
		Public Property Autoridad As String
		Public Property ActoAdministrativo As String
		Public Property Rfc As String
		Public Property FechaNotificacion As DateTime?

		Public Overrides Function ToString() As String
            Return $"{Seccion} | {Tipo} | {Folio} | {Autoridad} | {ActoAdministrativo} | {Rfc} | {If(FechaNotificacion.HasValue, FechaNotificacion.Value.ToString("yyyy-MM-dd"), String.Empty)}"
        End Function
	End Class

	''' <summary>
	''' Parser para archivos / cadenas con el siguiente formato (ejemplo):
	''' Notificaciones
	''' ==============
	''' folio: ... | autoridad: ... | acto administrativo: ... | rfc: ... |  fecha notificacion: 13/08/2026
	'''
	''' Pendientes
	''' ==========
	''' folio: ... | autoridad: ... | acto administrativo: ... | rfc: ... |  fecha notificacion: 12/08/2026
	'''
	''' Devuelve una lista de NotificacionRecord.
	''' </summary>
Public Module TxtNotificacionesParser
	''' <summary>
	''' Never returns Nothing, and null or whitespace input gives an empty list. Lines of two or
	''' more "=" or "-" are skipped. A line with neither ":" nor "|" becomes the current section,
	''' unless a record split across lines is being joined. Every other line is parsed as a record.
	''' </summary>
	Public Function ParseNotificacionesText(text As String) As List(Of NotificacionRecord)
		Dim results As New List(Of NotificacionRecord)()
		If String.IsNullOrWhiteSpace(text) Then
			Return results
		End If

		' Fields must come in this order: folio, autoridad, acto administrativo, an optional rfc,
		' then a date labelled "fecha", "fecha notificacion" or "fecha aviso". Values run up to
		' the next "|", so they cannot contain one, and the match may start anywhere in the text.
		' Because \s and [^|] also match line breaks, a joined multi-line candidate can match too.
		Dim pattern As String = "folio:\s*(?<folio>[^|]+)\s*\|\s*autoridad:\s*(?<autoridad>[^|]+)\s*\|\s*acto administrativo:\s*(?<acto>[^|]+)\s*(?:\|\s*rfc:\s*(?<rfc>[^|]+))?\s*\|\s*(?:fecha(?:\s+notificacion|\s+aviso)?\s*):\s*(?<fecha>\d{1,2}/\d{1,2}/\d{4})"

		Dim singleLineRegex As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)

		Dim currentSection As String = String.Empty
		Dim accumulator As New StringBuilder()

		' Empty entries are removed, but a line of only spaces survives the split and trims to "".
		' With no join pending it then resets the section, so later records get "Unknown".
		Dim lines As String() = text.Split(New String() {Environment.NewLine, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)

		For i As Integer = 0 To lines.Length - 1
			Dim rawLine As String = lines(i).Trim()
			If Regex.IsMatch(rawLine, "^[=\-]{2,}$") Then
				Continue For
			End If

			' While a join is pending, even a heading-like line is appended to it rather than
			' changing the section.
			If Not rawLine.Contains(":") AndAlso Not rawLine.Contains("|") AndAlso accumulator.Length = 0 Then
				currentSection = rawLine
			Else
				Dim m As Match = singleLineRegex.Match(rawLine)
				If m.Success Then
                    ' When the optional rfc part is absent the group has an empty Value, so Rfc
                    ' becomes "".
                    Dim rec As New NotificacionRecord With {
                        .Seccion = If(String.IsNullOrEmpty(currentSection), "Unknown", currentSection),
                        .Tipo = If(String.IsNullOrEmpty(currentSection), "Unknown", currentSection),
                        .Folio = m.Groups("folio").Value.Trim(),
                        .Autoridad = m.Groups("autoridad").Value.Trim(),
                        .ActoAdministrativo = m.Groups("acto").Value.Trim(),
                        .Rfc = If(m.Groups("rfc") IsNot Nothing, m.Groups("rfc").Value.Trim(), String.Empty)
                    }

                    ' A date the pattern accepts but the calendar rejects, such as day 31 of month
                    ' 2, leaves FechaNotificacion as Nothing; the record is still added.
                    Dim fechaStr As String = m.Groups("fecha").Value.Trim()
					Dim fechaValue As DateTime
                    ' "d/M/yyyy" reads one- and two-digit days and months, as the regex allows.
                    If DateTime.TryParseExact(fechaStr, "d/M/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, fechaValue) Then
                        rec.FechaNotificacion = fechaValue
                    End If

                    results.Add(rec)
                Else
                    ' The join is cleared only after it matches, so a line that never completes
                    ' one keeps it non-empty. Later headings are then appended to it, while lines
                    ' that match on their own are still added by the branch above.
                    accumulator.AppendLine(rawLine)
                    Dim candidate As String = accumulator.ToString()
                    Dim mAcumulado As Match = singleLineRegex.Match(candidate)
                    If mAcumulado.Success Then
                        Dim recAcumulado As New NotificacionRecord With {
                            .Seccion = If(String.IsNullOrEmpty(currentSection), "Unknown", currentSection),
                            .Tipo = If(String.IsNullOrEmpty(currentSection), "Unknown", currentSection),
                            .Folio = mAcumulado.Groups("folio").Value.Trim(),
                            .Autoridad = mAcumulado.Groups("autoridad").Value.Trim(),
                            .ActoAdministrativo = mAcumulado.Groups("acto").Value.Trim(),
                            .Rfc = If(mAcumulado.Groups("rfc") IsNot Nothing, mAcumulado.Groups("rfc").Value.Trim(), String.Empty)
                        }

                        Dim fechaAcumulada As String = mAcumulado.Groups("fecha").Value.Trim()
                        Dim fechaValorAcumulado As DateTime
                        If DateTime.TryParseExact(fechaAcumulada, "d/M/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, fechaValorAcumulado) Then
                            recAcumulado.FechaNotificacion = fechaValorAcumulado
                        End If

                        results.Add(recAcumulado)
                        ' Only the first match in the joined text becomes a record; clearing
                        ' starts the next join fresh.
                        accumulator.Clear()
                    End If
                End If
			End If
		Next

		Return results
	End Function

	''' <summary>
	''' A missing path throws FileNotFoundException; the whole file is read into memory before
	''' parsing.
	''' </summary>
	Public Function ParseNotificacionesFile(filePath As String) As List(Of NotificacionRecord)
		If Not File.Exists(filePath) Then
			Throw New FileNotFoundException("File not found", filePath)
		End If
		Dim content As String = File.ReadAllText(filePath)
		Return ParseNotificacionesText(content)
	End Function

	''' <summary>
	''' Yields two records, one in section "Notificaciones" and one in "Pendientes", each with an
	''' rfc and a parsed date; the split drops the blank line between them.
	''' </summary>
	Public Function ParseSample() As List(Of NotificacionRecord)
		Dim sample As String = "Notificaciones" & Environment.NewLine &
			"==============" & Environment.NewLine &
			"folio: VPE000AA0000001 | autoridad: SERVICIO DE ADMINISTRACIÓN TRIBUTARIA | acto administrativo: OFICIO INVITACION VIGILANCIA PROFUNDA EXPRES CENTRAL  | rfc: XAXX010101000 |  fecha notificacion: 13/08/2026" & Environment.NewLine &
			Environment.NewLine &
			"Pendientes" & Environment.NewLine &
			"==========" & Environment.NewLine &
			"folio: VPE000AA0000002 | autoridad: SERVICIO DE ADMINISTRACIÓN TRIBUTARIA | acto administrativo: OFICIO INVITACION VIGILANCIA PROFUNDA EXPRES CENTRAL  | rfc: XAXX010101000 |  fecha notificacion: 12/08/2026"
		Return ParseNotificacionesText(sample)
	End Function
	End Module
End Namespace
