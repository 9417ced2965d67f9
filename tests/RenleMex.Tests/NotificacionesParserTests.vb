Imports RenleMex.LogicaNegocios

Public Class NotificacionesParserTests

    <Fact>
    Public Sub ParseSample_DaLosDosRegistrosConSuSeccionYFecha()
        ' Takes no input and yields two records: the first in section "Notificaciones" dated 13
        ' August 2026, the second in "Pendientes" dated 12 August.
        Dim registros = TxtNotificacionesParser.ParseSample()

        Assert.Equal(2, registros.Count)
        Assert.Equal("Notificaciones", registros(0).Seccion)
        Assert.Equal("VPE000AA0000001", registros(0).Folio)
        Assert.Equal("XAXX010101000", registros(0).Rfc)
        Assert.Equal(New DateTime(2026, 8, 13), registros(0).FechaNotificacion.Value)
        Assert.Equal("Pendientes", registros(1).Seccion)
        Assert.Equal(New DateTime(2026, 8, 12), registros(1).FechaNotificacion.Value)
    End Sub

    <Fact>
    Public Sub ParseNotificacionesText_UneElRegistroPartidoYLeeFechasDeUnDigito()
        ' One record is split over three lines: "INVITACION" continues the administrative act, and
        ' the last line starts with "|". The parser joins them into one record and reads
        ' "5/8/2026" day first, as 5 August.
        Dim registros = TxtNotificacionesParser.ParseNotificacionesText(String.Join(vbLf, {"Pendientes", "folio: F3 | autoridad: SAT | acto administrativo: OFICIO", "INVITACION", "| rfc: BBB010101BBB | fecha notificacion: 5/8/2026"}))

        Dim r = Assert.Single(registros)
        Assert.Equal("Pendientes", r.Seccion)
        Assert.EndsWith("INVITACION", r.ActoAdministrativo)
        Assert.Equal(New DateTime(2026, 8, 5), r.FechaNotificacion.Value)
    End Sub

End Class
