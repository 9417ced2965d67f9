' Stand-in for the BibliotecaDigital web services and HTTP file API that RenleMex and ObdeTec call;
' the real servers cannot be had here. One HttpListener on http://127.0.0.1:PORT/ serves:
' - SOAP 1.1, document/literal wrapped, namespace http://tempuri.org/, at
'   /BibliotecaDigital/Servicios_Web/<Service>.asmx, only the operations RenleMex calls:
'   RegistroBibliotecaDig (WCF client): DatosEmpresa (the licence check: it ALWAYS refuses, the
'   Licencia table holds 0), ExisteRFCReceptor, AgregarEmpresaReceptora, VerificaRFCEmisor,
'   AgregarFacturaConImpuestos; Metadata: ActualizarEstatusFacturaMetadata; BuzonSAT: AgregarBuzonSAT;
'   BuzonIMSS: AgregarBuzonIMSS; DIOT: AgregarDIOT; OpinionCumplimiento: AgregarOpinionCumplimiento;
'   ConstanciaFiscalSAT: AgregarConstancia; AcusesContabilidadElectronica: AgregarAcuse;
'   DyPAnuales: AgregarAnual; DyPDefOProv: AgregarDefinitivoYProvisional.
' - The HTTP file API of HttpFileApiManager at /ApiArchivos: Directorios/Existe, Archivos/Existe
'   (true/false), Directorios/Crear, Archivos/Crear (ResultadoApi {Exito, Mensaje}); files land
'   under the folder given as second argument.
' Start: BibliotecaDigital.exe [port, default 8085] [files folder, default ./archivos]
' Every change is saved, with its schema, to BibliotecaDigital.xml in the working folder (DataSet
' "BibliotecaDigital"). Each table has Id (Integer) and the parameter names as sent (text as on the
' wire, DBNull when not sent); array items go to TABLE_PARAM tables with Id, IdRegistro (the
' record's Id) and the item's fields, or Valor for strings:
'   EmpresaReceptora (AgregarEmpresaReceptora), EmpresaEmisora (VerificaRFCEmisor, new RFCs only),
'   Factura + Factura_lstConceptos (AgregarFacturaConImpuestos; estatus and fechaCancelacionStr set by
'   ActualizarEstatusFacturaMetadata), BuzonSAT + BuzonSAT_Notificacion, BuzonIMSS +
'   BuzonIMSS_Notificacion, DIOT, OpinionCumplimiento, ConstanciaFiscal, AcuseContabilidad,
'   Anual + Anual_listaConceptos, DefinitivoYProvisional + DefinitivoYProvisional_listaConceptos,
'   ApiDirectorio and ApiArchivo (ApiKey, IdEmpresa, Tipo and the path of each folder or file created).
Module Programa
    Const Tempuri = "http://tempuri.org/"
    Const SoapNs = "http://schemas.xmlsoap.org/soap/envelope/"
    Const XsiNs = "http://www.w3.org/2001/XMLSchema-instance"
    Const Archivo = "BibliotecaDigital.xml"
    ' The proxies type these results Object: the id goes out with xsi:type, as ASMX writes an object.
    Const ResultadoObjeto = "|AgregarAnual|AgregarDefinitivoYProvisional|"

    ' Service Operation [Table Columns]; "p(a;b)" is an array of items with fields a, b, "p()" of strings.
    ReadOnly Definiciones As String() = {
        "RegistroBibliotecaDig DatosEmpresa",
        "RegistroBibliotecaDig ExisteRFCReceptor",
        "RegistroBibliotecaDig AgregarEmpresaReceptora EmpresaReceptora RFC,Nombre,Calle,NoExt,NoInt,Colonia,Localidad,Refer,Mpio,Estado,Pais,CP,idCliente",
        "RegistroBibliotecaDig VerificaRFCEmisor EmpresaEmisora RFC,Nombre,Calle,NoExt,NoInt,Colonia,Localidad,Refer,Mpio,Estado,Pais,CP",
        "RegistroBibliotecaDig AgregarFacturaConImpuestos Factura Folio,IdCliente,FechaHora,SubTotal,Total,NoAprobacion,AnoAprobacion,NoCertificado,RfcEmisor,IdEmpresaReceptora,Xml,Pdf,IdTipoFactura,IdCentroDeCostos,Serie,iva,retencionIVA,retencionISR,moneda,uuid,totalImpuestosRetenidos,totalImpuestosTrasladados,lstConceptos(IdFactura;Cantidad;Unidad;NoIdentidicacion;Descripcion;ValorUnitario;Importe),metodoPago,cuentaPago,regimen,tipoComprobante,estatus,fechaCancelacionStr",
        "Metadata ActualizarEstatusFacturaMetadata",
        "BuzonSAT AgregarBuzonSAT BuzonSAT IdUsuario,Notificacion(RFC;Folio;AutoridadEmisora;ActoAdministrativo;FechaHoraAviso;Tipo;IdEmpresaReceptora;NombreArchivo)",
        "BuzonIMSS AgregarBuzonIMSS BuzonIMSS IdUsuario,Notificacion(RFC;Folio;AutoridadEmisora;ActoAdministrativo;FechaHoraAviso;Tipo;IdEmpresaReceptora;NombreArchivo)",
        "DIOT AgregarDIOT DIOT IdUsuario,RFC,RazonSocial,TipoDeclaracion,Periodicidad,Ejercicio,PeriodoDeclaracion,FechaHoraPresentacion,NumeroOperacion,TipoComplementaria,IdEmpresaReceptora,NombreArchivo",
        "OpinionCumplimiento AgregarOpinionCumplimiento OpinionCumplimiento IdUsuario,RFC,RazonSocial,Sentido,FechaHoraEmision,CumplimientoObligaciones,DeclaracionAnualISR,Folio,IdEmpresaReceptora,NombreArchivo",
        "ConstanciaFiscalSAT AgregarConstancia ConstanciaFiscal LugarFechaEmision,RFC,CURP,Nombres,PrimerApellido,SegundoApellido,RazonSocial,RegimenCapital,NombreComercial,FechaInicioOperaciones,EstatusPadron,FechaUltimoCambioEstado,CodigoPostal,TipoVialidad,NombreVialidad,NumeroExterior,NumeroInterior,NombreColonia,NombreLocalidad,MunicipioDemarcacion,EntidadFederativa,EntreCalle,YCalle,ActividadesEconomicas,RegimenesFiscales,IdEmpresa,IdUsuarioAlta",
        "AcusesContabilidadElectronica AgregarAcuse AcuseContabilidad TipoAcuse,Folio,FechaHoraAceptacion,FechaHoraRecepcion,RFCContribuyente,PeriodoInicioVigencia,Periodo,NombreArchivo,TipoArchivo,IdEmpresa,TipoEnvio,Motivo,Estatus,NoSerieCertificadoSAT,FechaHoraCertificacion,CadenaOriginalCertificacionDigitalSAT,SelloSAT,IdUsuario,NombreArchivoPDF",
        "DyPAnuales AgregarAnual Anual RFC,IdEmpresa,RazonSocial,Ejercicio,TipoComplementaria,Periodo,NumeroOperacion,TipoDeclaracion,FechaHoraPresentacion,VencimientoObligacion,LineaCaptura,ImportePagar,listaConceptos(),nombrearchivo",
        "DyPDefOProv AgregarDefinitivoYProvisional DefinitivoYProvisional RFC,RazonSocial,IdEmpresa,Ejercicio,Periodicidad,TipoComplementaria,Periodo,NumeroOperacion,TipoDeclaracion,FechaHoraPresentacion,VencimientoObligacion,LineaCaptura,ImportePagar,Vigencia,listaConceptos(),nombreArchivo"}

    ReadOnly Operaciones As New Dictionary(Of String, String())
    ReadOnly Datos As New DataSet("BibliotecaDigital")
    Dim Raiz As String

    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, args(0), "8085")
        Raiz = Path.GetFullPath(If(args.Length > 1, args(1), "archivos")).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Raiz)
        If File.Exists(Archivo) Then Datos.ReadXml(Archivo, XmlReadMode.ReadSchema)
        For Each d In Definiciones
            Dim p = d.Split(" "c)
            Operaciones(p(1)) = p
            If p.Length > 2 Then CrearTabla(p(2), p(3).Split(","c))
        Next
        CrearTabla("ApiDirectorio", {"ApiKey", "IdEmpresa", "Tipo", "RutaDirectorio"})
        CrearTabla("ApiArchivo", {"ApiKey", "IdEmpresa", "Tipo", "RutaArchivo", "NombreArchivo"})
        Dim oyente As New HttpListener()
        oyente.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        oyente.Start()
        Console.WriteLine("BibliotecaDigital en http://127.0.0.1:" & puerto & "/, archivos en " & Raiz)
        Do
            Dim ctx = oyente.GetContext()
            Try
                If ctx.Request.Url.AbsolutePath.StartsWith("/ApiArchivos/") Then ApiArchivos(ctx) Else Soap(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            Finally
                ctx.Response.Close()
            End Try
        Loop
    End Sub

    Sub CrearTabla(nombre As String, columnas As String(), Optional hija As Boolean = False)
        Dim t = If(Datos.Tables(nombre), Datos.Tables.Add(nombre))
        If Not t.Columns.Contains("Id") Then t.Columns.Add("Id", GetType(Integer))
        If hija AndAlso Not t.Columns.Contains("IdRegistro") Then t.Columns.Add("IdRegistro", GetType(Integer))
        For Each c In columnas
            If c.Contains("(") Then
                Dim campos = c.Split("("c)(1).TrimEnd(")"c)
                CrearTabla(nombre & "_" & c.Split("("c)(0), If(campos = "", {"Valor"}, campos.Split(";"c)), True)
            ElseIf Not t.Columns.Contains(c) Then
                t.Columns.Add(c)
            End If
        Next
    End Sub

    Sub Guardar()
        Datos.WriteXml(Archivo, XmlWriteMode.WriteSchema)
    End Sub

    Function NuevoId(t As DataTable) As Integer
        Dim maximo = t.Compute("MAX(Id)", "")
        Return If(IsDBNull(maximo), 1, CInt(maximo) + 1)
    End Function

    Function Texto(op As XmlElement, nombre As String) As String
        Return op(nombre, Tempuri)?.InnerText
    End Function

    Sub Soap(ctx As HttpListenerContext)
        Dim servicio = Path.GetFileNameWithoutExtension(ctx.Request.Url.AbsolutePath)
        Dim nombre = ""
        Try
            Dim doc As New XmlDocument()
            doc.Load(ctx.Request.InputStream)
            ' The operation is chosen from the first element in the SOAP body and its namespace,
            ' and the SOAPAction header is never read, whereas ASMX services by default dispatch
            ' on that header.
            Dim op = doc.DocumentElement("Body", SoapNs).ChildNodes.OfType(Of XmlElement)().First()
            nombre = op.LocalName
            Dim def As String() = Nothing
            If op.NamespaceURI <> Tempuri OrElse Not Operaciones.TryGetValue(nombre, def) OrElse def(0) <> servicio Then
                Throw New Exception("El servicio " & servicio & " no tiene la operación {" & op.NamespaceURI & "}" & nombre)
            End If
            Dim resultado = Ejecutar(def, op)
            Console.WriteLine(servicio & "." & nombre & " -> " & If(resultado, "").ToString())
            Responder(ctx, 200, nombre, resultado, Nothing)
        Catch ex As Exception
            Console.WriteLine(servicio & "." & nombre & " falla: " & ex.Message)
            Responder(ctx, 500, nombre, Nothing, ex.Message)
        End Try
    End Sub

    Function Ejecutar(def As String(), op As XmlElement) As Object
        Select Case def(1)
            Case "DatosEmpresa"
                Dim ds As New DataSet("NewDataSet")
                ds.Tables.Add("Licencia").Columns.Add("IdEmpresa", GetType(Integer))
                ds.Tables("Licencia").Rows.Add(0)
                With ds.Tables.Add("TiposFactura").Columns
                    .Add("IdTipoFactura", GetType(Integer))
                    .Add("Nombre")
                End With
                With ds.Tables.Add("CentrosDeCostos").Columns
                    .Add("IdCentroDeCostos", GetType(Integer))
                    .Add("Nombre")
                End With
                ds.AcceptChanges()
                Return ds
            Case "ExisteRFCReceptor"
                Return IdReceptor(Texto(op, "IdCliente"), Texto(op, "RFC"))
            Case "AgregarEmpresaReceptora"
                If IdReceptor(Texto(op, "idCliente"), Texto(op, "RFC")) = 0 Then Agregar(def, op)
                Return Nothing
            Case "VerificaRFCEmisor"
                If Not Datos.Tables("EmpresaEmisora").Rows.Cast(Of DataRow)().Any(Function(r) r("RFC").ToString() = Texto(op, "RFC")) Then Agregar(def, op)
                Return Nothing
            Case "ActualizarEstatusFacturaMetadata"
                Dim cambiadas = 0
                For Each r As DataRow In Datos.Tables("Factura").Rows
                    If r("uuid").ToString() = Texto(op, "uuid") Then
                        r("estatus") = Texto(op, "estatus")
                        r("fechaCancelacionStr") = Texto(op, "fechaCancelacionStr")
                        cambiadas += 1
                    End If
                Next
                If cambiadas > 0 Then Guardar()
                Return cambiadas
            Case "AgregarBuzonSAT", "AgregarBuzonIMSS"
                Dim id = Agregar(def, op)
                Return Datos.Tables(def(2) & "_Notificacion").Select("IdRegistro = " & id).Length
            Case Else
                Return Agregar(def, op)
        End Select
    End Function

    Function IdReceptor(cliente As String, rfc As String) As Integer
        Dim fila = Datos.Tables("EmpresaReceptora").Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) r("idCliente").ToString() = cliente AndAlso r("RFC").ToString() = rfc)
        Return If(fila Is Nothing, 0, CInt(fila("Id")))
    End Function

    Function Agregar(def As String(), op As XmlElement) As Integer
        Dim t = Datos.Tables(def(2))
        Dim fila = t.NewRow()
        fila("Id") = NuevoId(t)
        For Each c In def(3).Split(","c)
            Dim nombre = c.Split("("c)(0)
            Dim e = op(nombre, Tempuri)
            If e Is Nothing Then Continue For
            If Not c.Contains("(") Then
                fila(nombre) = e.InnerText
                Continue For
            End If
            Dim hijos = Datos.Tables(def(2) & "_" & nombre)
            For Each item In e.ChildNodes.OfType(Of XmlElement)()
                Dim h = hijos.NewRow()
                h("Id") = NuevoId(hijos)
                h("IdRegistro") = fila("Id")
                For Each col As DataColumn In hijos.Columns
                    If col.Ordinal < 2 Then Continue For
                    h(col) = If(CObj(If(col.ColumnName = "Valor", item.InnerText, Texto(item, col.ColumnName))), DBNull.Value)
                Next
                hijos.Rows.Add(h)
            Next
        Next
        t.Rows.Add(fila)
        Guardar()
        Return CInt(fila("Id"))
    End Function

    Sub Responder(ctx As HttpListenerContext, estado As Integer, nombre As String, resultado As Object, falla As String)
        Dim ms As New MemoryStream()
        Using w = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", SoapNs)
            w.WriteAttributeString("xmlns", "xsi", Nothing, XsiNs)
            w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            w.WriteStartElement("soap", "Body", SoapNs)
            If falla IsNot Nothing Then
                w.WriteStartElement("soap", "Fault", SoapNs)
                w.WriteElementString("faultcode", "soap:Server")
                w.WriteElementString("faultstring", falla)
                ' An empty detail says the body, not a header, was at fault (SOAP 1.1).
                w.WriteElementString("detail", "")
                w.WriteEndElement()
            Else
                w.WriteStartElement(nombre & "Response", Tempuri)
                If resultado IsNot Nothing Then
                    w.WriteStartElement(nombre & "Result", Tempuri)
                    If TypeOf resultado Is DataSet Then
                        CType(resultado, Serialization.IXmlSerializable).WriteXml(w)
                    Else
                        If ResultadoObjeto.Contains("|" & nombre & "|") Then w.WriteAttributeString("type", XsiNs, "xsd:int")
                        w.WriteString(resultado.ToString())
                    End If
                    w.WriteEndElement()
                End If
                w.WriteEndElement()
            End If
        End Using
        Escribir(ctx, estado, "text/xml; charset=utf-8", ms.ToArray())
    End Sub

    Sub Escribir(ctx As HttpListenerContext, estado As Integer, tipo As String, cuerpo As Byte())
        ctx.Response.StatusCode = estado
        ctx.Response.ContentType = tipo
        ctx.Response.ContentLength64 = cuerpo.Length
        ctx.Response.OutputStream.Write(cuerpo, 0, cuerpo.Length)
    End Sub

    ' A path relative to the files folder; one that leads outside it is refused.
    Function Ruta(relativa As String) As String
        Dim completa = Path.GetFullPath(Path.Combine(Raiz, relativa.Replace("\"c, "/"c).TrimStart("/"c)))
        If Not (completa & Path.DirectorySeparatorChar).StartsWith(Raiz) Then Throw New IOException("La ruta sale de la carpeta de archivos: " & relativa)
        Return completa
    End Function

    Sub ApiArchivos(ctx As HttpListenerContext)
        Dim json As JObject
        Using lector As New StreamReader(ctx.Request.InputStream)
            json = JObject.Parse(lector.ReadToEnd())
        End Using
        Dim accion = ctx.Request.Url.AbsolutePath.Substring("/ApiArchivos/".Length)
        Dim respuesta As String
        Select Case accion
            Case "Directorios/Existe"
                respuesta = Directory.Exists(Ruta(json.Value(Of String)("RutaDirectorio"))).ToString().ToLower()
            Case "Archivos/Existe"
                respuesta = File.Exists(Ruta(json.Value(Of String)("RutaArchivo"))).ToString().ToLower()
            Case "Directorios/Crear"
                respuesta = Crear(json, "ApiDirectorio", Sub() Directory.CreateDirectory(Ruta(json.Value(Of String)("RutaDirectorio"))))
            Case "Archivos/Crear"
                ' RutaArchivo is the target folder; the file is written there as NombreArchivo.
                respuesta = Crear(json, "ApiArchivo", Sub() File.WriteAllBytes(Ruta(json.Value(Of String)("RutaArchivo") & "/" & json.Value(Of String)("NombreArchivo")),
                                                                               Convert.FromBase64String(json.Value(Of String)("ArchivoBase64"))))
            Case Else
                Escribir(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("No existe " & accion))
                Return
        End Select
        Console.WriteLine("ApiArchivos/" & accion & " " & json.Value(Of String)("RutaDirectorio") & json.Value(Of String)("RutaArchivo") & " -> " & respuesta)
        Escribir(ctx, 200, "application/json; charset=utf-8", Encoding.UTF8.GetBytes(respuesta))
    End Sub

    Function Crear(json As JObject, tabla As String, trabajo As Action) As String
        Try
            trabajo()
            Dim t = Datos.Tables(tabla)
            Dim fila = t.NewRow()
            fila("Id") = NuevoId(t)
            For Each col As DataColumn In t.Columns
                If col.Ordinal > 0 AndAlso json(col.ColumnName) IsNot Nothing Then fila(col) = json(col.ColumnName).ToString()
            Next
            t.Rows.Add(fila)
            Guardar()
            Return New JObject(New JProperty("Exito", True), New JProperty("Mensaje", "")).ToString(Newtonsoft.Json.Formatting.None)
        Catch ex As Exception
            Return New JObject(New JProperty("Exito", False), New JProperty("Mensaje", ex.Message)).ToString(Newtonsoft.Json.Formatting.None)
        End Try
    End Function
End Module
