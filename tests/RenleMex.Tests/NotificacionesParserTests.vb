Imports RenleMex.LogicaNegocios

Public Class NotificacionesParserTests

    <Fact>
    Public Sub ParseSample_DaLosDosRegistrosConSuSeccionYFecha()
        Dim registros = TxtNotificacionesParser.ParseSample()

        Assert.Equal(2, registros.Count)
        Assert.Equal("Notificaciones", registros(0).Seccion)
        Assert.Equal("VPE000AA0000001", registros(0).Folio)
        Assert.Equal("XAXX010101000", registros(0).Rfc)
        Assert.Equal(New DateTime(2026, 8, 13), registros(0).FechaNotificacion.Value)
        Assert.Equal("Pendientes", registros(1).Seccion)
        Assert.Equal(New DateTime(2026, 8, 12), registros(1).FechaNotificacion.Value)
    End Sub

End Class
