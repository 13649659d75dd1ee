''' <summary>The jobs of WSComprobante, called as the ASMX host calls them, on the database of ConfiguracionBD.xml.</summary>
<TestFixture>
Public Class PruebasServicio
    Private ReadOnly ws As New WSComprobante
    ' A company of its own for each run, so its lists and summary numbers start empty.
    Private Shared ReadOnly strRuc As String = "20" & (Date.Now.Ticks \ 10000 Mod 1000000000).ToString("000000000")
    ''' <summary>
    ''' Shared counter that Registrar raises before each document, so numbers start at 1 and never
    ''' repeat within a run; the exchange-rate test also uses it as a day offset.
    ''' </summary>
    Private Shared intNumero As Integer
    ''' <summary>
    ''' The yyyyMMdd text that summary identifiers (RC-, RA-) and the service's log file name carry.
    ''' </summary>
    Private ReadOnly strHoy As String = Date.Today.ToString("yyyyMMdd")

    Private Shared Function Sql(ByVal strSql As String, ByVal ParamArray Valores() As Object) As DataTable
        Return New DLL_AccesoDatos.ADComprobante().Consultar(strSql, Valores)
    End Function

    ''' <summary>Registers a new document of the company and returns its key.</summary>
    Private Function Registrar(ByVal strTipo As String, Optional ByVal TipoCodigo As Integer = 0, Optional ByRef CodigoBarras As Byte() = Nothing, Optional ByRef CodigoHash As String = Nothing) As ENPeticion
        ' Numero is a String, so the Integer converts on assignment, for example 3 becomes "3".
        intNumero += 1
        Dim oComprobante As New ENComprobante With {.Ruc = strRuc, .TipoComprobante = strTipo, .Serie = If(strTipo = "03", "B001", "F001"), .Numero = intNumero,
            .FechaEmision = Date.Today, .TotalIGV = 18, .Total = 118, .TipoDocumentoCliente = "6", .NumeroDocumentoCliente = "20987654321", .CorreoCliente = "a@correo.pe"}
        ' Factura is passed for every type, boletas included; the barcode and hash come back
        ' through the ByRef arguments, and a False return fails the calling test at once.
        Assert.IsTrue(ws.Registrar(New General With {.oENComprobante = oComprobante}, ModGeneral.TipoDocumento.Factura, "", TipoCodigo, CodigoBarras, CodigoHash, Nothing, 1, "S"))
        ' The key is copied into an ENPeticion, the request shape most queries below take.
        Return Como(Of ENPeticion)(oComprobante)
    End Function

    ' The same key in the request class of another job.
    Private Shared Function Como(Of T As New)(ByVal o As Object) As T
        ' Declared As Object, so the four assignments bind at run time; a target or source type
        ' without one of these members throws MissingMemberException.
        Dim oPeticion As Object = New T
        oPeticion.Ruc = o.Ruc : oPeticion.TipoComprobante = o.TipoComprobante : oPeticion.Serie = o.Serie : oPeticion.Numero = o.Numero
        Return oPeticion
    End Function

    ' What the platform's sending service writes when SUNAT answers.
    Private Shared Sub Responder(ByVal o As ENPeticion, ByVal strEstado As String)
        ' The key values go first, as @p0 to @p3, for the clause SqlClave appends; the new state
        ' is @p4 and the zipped CDR @p5. Setting estadocorreo to ENVIADO is also what puts the
        ' document into the mail listing in the mail test.
        Sql("UPDATE comprobante c SET estado = @p4, mensajerespuesta = 'ok', cdr = @p5, estadocorreo = 'ENVIADO'" & DLL_AccesoDatos.ADComprobante.SqlClave,
            o.Ruc, o.TipoComprobante, o.Serie, o.Numero, strEstado, PruebasUtilitarios.Cdr("<CDR/>"))
    End Sub

    <Test>
    Public Sub Registrar_GuardaHashYCodigosDeBarras()
        ' Both passes share these ByRef outputs, and each Registrar call overwrites them.
        Dim CodigoBarras As Byte() = Nothing, CodigoHash As String = Nothing
        ' Per the assertion below, TipoCodigo 0 gives a PDF417 barcode and 1 gives a QR code.
        For Each TipoCodigo As Integer In {0, 1}
            Dim oDoc As ENPeticion = Registrar("01", TipoCodigo, CodigoBarras, CodigoHash)
            Dim strXml As String = ws.ConsultarXMLComprobante(Como(Of ConsultarXML.ENSConsultarXMLComprobante)(oDoc)).XML
            ' The hash is the base64 SHA-1 of the UTF-8 bytes of the XML the service returns, so
            ' any change in how that XML is stored, even whitespace, breaks equality.
            Assert.AreEqual(Convert.ToBase64String(Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(strXml))), CodigoHash)
            Dim oLeido = New ZXing.BarcodeReader().Decode(New Drawing.Bitmap(New MemoryStream(CodigoBarras)))
            Assert.AreEqual(If(TipoCodigo = 1, ZXing.BarcodeFormat.QR_CODE, ZXing.BarcodeFormat.PDF_417), oLeido.BarcodeFormat)
            ' The barcode text is RUC, type, series, number, IGV, total, ISO date, client document
            ' type, client document number and hash joined by "|". The amounts must print without
            ' decimals: the request carries 18 and 118, and Join writes them as "18" and "118".
            Assert.AreEqual(String.Join("|", strRuc, "01", "F001", oDoc.Numero, 18, 118, Date.Today.ToString("yyyy-MM-dd"), "6", "20987654321", CodigoHash), oLeido.Text)
        Next
    End Sub

    <Test>
    Public Sub Registrar_ReglasDuplicadoYConfiguracion()
        Dim Cadena As String = "", ListaError As List(Of ENErrorComunicacion) = Nothing
        Dim oGeneral As New General With {.oENComprobante = New ENComprobante With {.Ruc = "2012345678X", .Serie = "F01"}}
        ' A RUC with a letter, a three-character series and every other field empty produce
        ' exactly these five codes, in this order.
        Assert.IsFalse(ws.Registrar(oGeneral, ModGeneral.TipoDocumento.Factura, Cadena, 0, Nothing, Nothing, ListaError, 0, ""))
        CollectionAssert.AreEqual({"1001", "1002", "1003", "1004", "1005"}, ListaError.Select(Function(e) e.Codigo))

        ' The number comes from a document just registered, so this second registration must fail
        ' on the duplicate check, with its reason in Cadena.
        oGeneral.oENComprobante = New ENComprobante With {.Ruc = strRuc, .TipoComprobante = "01", .Serie = "F001", .Numero = Registrar("01").Numero, .FechaEmision = Date.Today, .Total = 1}
        Assert.IsFalse(ws.Registrar(oGeneral, ModGeneral.TipoDocumento.Factura, Cadena, 0, Nothing, Nothing, ListaError, 0, ""))
        Assert.AreEqual("El comprobante ya se encuentra registrado", Cadena)

        Dim strConfiguracion As String = AppDomain.CurrentDomain.BaseDirectory & "ConfiguracionBD.xml"
        ' With the configuration moved away, the same request must fail on loading it. Finally
        ' moves the file back so later tests still reach the database; the move throws if an old
        ' .bak is left over.
        File.Move(strConfiguracion, strConfiguracion & ".bak")
        Try
            Assert.IsFalse(ws.Registrar(oGeneral, ModGeneral.TipoDocumento.Factura, Cadena, 0, Nothing, Nothing, ListaError, 0, ""))
            Assert.AreEqual("El archivo de configuración se encuentra con datos erroneos", Cadena)
        Finally
            File.Move(strConfiguracion & ".bak", strConfiguracion)
        End Try
    End Sub

    <Test>
    Public Sub Mapeo_SoloLaEmpresaConElCodigo()
        Dim oGeneral As New General With {.oENComprobante = New ENComprobante With {.Ruc = strRuc}}
        Dim oLN As New DLL_LogicaNegocio.LNComprobante
        ' The run's RUC is new, so no mapeo row exists yet and the check fails.
        Assert.IsFalse(oLN.ValidarRegistroMapeo("M_RegistrarSoapXml", oGeneral, Nothing))
        Sql("INSERT INTO mapeo (codigo, ruc) VALUES ('M_RegistrarSoapXml', @p0)", strRuc)
        Assert.IsTrue(oLN.ValidarRegistroMapeo("M_RegistrarSoapXml", oGeneral, Nothing))
        ' The row matches on both code and RUC, so another code for the same company still fails;
        ' summary codes take the RUC from the ENResumen.
        Assert.IsFalse(oLN.ValidarRegistroMapeo("M_RegistrarSoapRC", Nothing, New ENResumen With {.RucEmpresa = strRuc}))
    End Sub

    <Test>
    Public Sub TipoCambio_GuardaReemplazaYRechazaCero()
        ' The currency is set to the RUC and the date is offset by intNumero days, so this run's
        ' row is new; the Single read below proves the second save replaced it.
        Dim Cadena As String = "", oCambio As New ENEnvioTipoCambio With {.Fecha = Date.Today.AddDays(-intNumero), .Moneda = strRuc, .Valor = 3.7D}
        Assert.IsTrue(ws.RegistrarTipoCambio(oCambio, Cadena))
        oCambio.Valor = 3.8D
        Assert.IsTrue(ws.RegistrarTipoCambio(oCambio, Cadena))
        Assert.AreEqual(3.8D, Sql("SELECT valor FROM tipocambio WHERE moneda = @p0", strRuc).Rows.Cast(Of DataRow).Single()(0))
        oCambio.Valor = 0
        ' A zero rate is refused, with its reason in Cadena.
        Assert.IsFalse(ws.RegistrarTipoCambio(oCambio, Cadena))
        Assert.AreEqual("El valor del tipo de cambio debe ser mayor a cero", Cadena)
    End Sub

    <Test>
    Public Sub Adjuntos_YOtorgamiento()
        Dim oAdjunto As ENSRegistrarAdjunto = Como(Of ENSRegistrarAdjunto)(Registrar("01"))
        oAdjunto.NombreArchivo = "guia.pdf" : oAdjunto.Archivo = {1, 2, 3}
        ' The attachment is stored under the document's key, and the service hands back its id.
        Dim IdAdjunto As Integer = ws.RegistrarAdjunto(oAdjunto).IdAdjunto
        ' The document must list exactly one attachment, the one just added.
        Assert.AreEqual({IdAdjunto}, ws.ConsultarComprobanteAdjunto(Como(Of ENPeticionComprobanteAdjunto)(oAdjunto)).Adjuntos.Select(Function(a) a.IdAdjunto))
        Dim oLeido As ENRespuestaAdjunto = ws.ConsultarAdjunto(New ENPeticionAdjunto With {.IdAdjunto = IdAdjunto})
        Assert.AreEqual({"guia.pdf", Convert.ToBase64String({1, 2, 3})}, {oLeido.NombreArchivo, Convert.ToBase64String(oLeido.Archivo)})

        Dim oOtorgamiento As ENPeticionOtorgamiento = Como(Of ENPeticionOtorgamiento)(oAdjunto)
        oOtorgamiento.FechaOtorgamiento = New Date(2026, 12, 1, 9, 30, 0)
        ' Codigo "0" is the success answer of RegistrarOtorgamiento.
        Assert.AreEqual("0", ws.RegistrarOtorgamiento(oOtorgamiento).Codigo)
        Dim FechaOtorgamiento As Date
        ' Literals passed to ByRef parameters go as temporaries, so those outputs are dropped;
        ' only FechaOtorgamiento is read back.
        Assert.IsTrue(ws.Obtener_ResultadosComprobante(Como(Of ENComprobante)(oAdjunto), False, FechaOtorgamiento, Nothing, False, ""))
        Assert.AreEqual(oOtorgamiento.FechaOtorgamiento, FechaOtorgamiento)
    End Sub

    <Test>
    Public Sub Consultas_XmlPdfEstadosYRespuesta()
        Dim Cadena As String = "", CodigoHash As String = Nothing
        ' The hash is kept to compare with what ConsultarInformacionComprobante returns.
        Dim oDoc As ENPeticion = Registrar("01", 0, Nothing, CodigoHash)
        StringAssert.Contains("<Numero>" & oDoc.Numero & "</Numero>", ws.Obtener_XML(oDoc, Cadena).XML)
        ' A stored PDF starts with the four bytes "%PDF".
        Assert.AreEqual("%PDF", Text.Encoding.ASCII.GetString(ws.Obtener_PDF(oDoc, Cadena).PDF, 0, 4))
        ' A document with no answer yet is in state REGISTRADO.
        Assert.AreEqual("REGISTRADO", ws.ConsultarEstadoComprobante(Como(Of ENPeticionEstadoComprobante)(oDoc)).Estado)

        Responder(oDoc, "RECHAZADO")
        Dim oInformacion As ENRespuestaInformacionComprobante = ws.ConsultarInformacionComprobante(Como(Of ENPeticionInformacionComprobante)(oDoc))
        ' Total is formatted with "0" so 118.00 compares as "118"; the arrays are compared element
        ' by element.
        Assert.AreEqual({"RECHAZADO", "118", Date.Today, CodigoHash}, {oInformacion.Estado, oInformacion.Total.ToString("0"), oInformacion.FechaEmision, oInformacion.CodigoHash})
        Dim oRespuesta = ws.ConsultarRespuestaComprobante(Como(Of ConsultarRespuestaComprobante.ENSConsultarRespuestaComprobante)(oDoc))
        Assert.AreEqual({"RECHAZADO", "ok", "<CDR/>"}, {oRespuesta.Estado, oRespuesta.MensajeRespuesta, oRespuesta.CDR})
        Assert.AreEqual("<CDR/>", ws.ConsultarComprobanteIndividual(Como(Of ENComprobanteConsulta)(oDoc), Cadena).CDR)
        ' The state history must hold both states in order: the registration first, then the
        ' simulated answer.
        Assert.AreEqual({"REGISTRADO", "RECHAZADO"}, ws.ConsultaDetalleEstadosComprobante(Como(Of ENConsultaComprobante)(oDoc)).Estados.Select(Function(e) e.Estado))
        Dim Rechazo As Boolean, RptCDR As String = Nothing
        ' RECHAZADO sets Rechazo, and RptCDR receives the CDR unzipped from the base64 ZIP written
        ' by Responder.
        Assert.IsTrue(ws.Obtener_ResultadosComprobante(Como(Of ENComprobante)(oDoc), Rechazo, Nothing, RptCDR, False, ""))
        Assert.AreEqual({True, "<CDR/>"}, {Rechazo, RptCDR})
    End Sub

    <Test>
    Public Sub Consultas_SinComprobanteOSinRuc()
        ' Number "0" is never issued, because intNumero starts at 1.
        Dim oDesconocido As New ENComprobante With {.Ruc = strRuc, .TipoComprobante = "01", .Serie = "F001", .Numero = "0"}
        ' Codigo "1" is the not-found answer.
        Assert.AreEqual("1", ws.ConsultarEstadoComprobante(Como(Of ENPeticionEstadoComprobante)(oDesconocido)).Codigo)
        Assert.IsFalse(ws.Obtener_ResultadosComprobante(oDesconocido, False, Nothing, Nothing, False, ""))
        Dim Cadena As String = ""
        ' An empty request gets Codigo "2" and the message below before any lookup.
        Assert.AreEqual("2", ws.ConsultarComprobanteIndividual(New ENComprobanteConsulta, Cadena).Codigo)
        Assert.AreEqual("Debe indicar el RUC", Cadena)
    End Sub

    <Test>
    Public Sub Respuestas_SeConfirmanYSalenDeLaLista()
        ' Only the first two receive an answer; the third shows that unanswered documents stay out
        ' of the list.
        Dim oPrimero As ENPeticion = Registrar("01"), oSegundo As ENPeticion = Registrar("01"), oSinRespuesta As ENPeticion = Registrar("01")
        Responder(oPrimero, "ACEPTADO")
        Responder(oSegundo, "ACEPTADO")
        ' The lambda queries again on each call, so each assertion sees the list as it stands
        ' then.
        Dim Pendientes = Function() ws.RecepcionarRespuestas(New ENPeticionRpta With {.Ruc = strRuc}, "").Select(Function(r) r.Numero).ToList()
        CollectionAssert.IsSubsetOf({oPrimero.Numero, oSegundo.Numero}, Pendientes())
        CollectionAssert.DoesNotContain(Pendientes(), oSinRespuesta.Numero)
        ' Either confirmation method removes a document from the pending list.
        ws.ConfirmarRespuestaComprobante(Como(Of ConfirmarRespuestaComprobante.ENSConfirmarRespuestaComprobante)(oPrimero))
        ws.ConfirmarEstadoComprobante(Como(Of ENPeticionConfirmacion)(oSegundo))
        CollectionAssert.IsEmpty(Pendientes().Intersect({oPrimero.Numero, oSegundo.Numero}))

        Dim oExterno As New ENComprobante With {.Ruc = strRuc, .TipoComprobante = "01", .Serie = "E001", .Numero = "1", .FechaEmision = Date.Today, .Total = 5}
        ' The logic layer is called directly with origin "ERP"; documents registered through the
        ' service (series F001) must not show up as external.
        Assert.IsTrue(New DLL_LogicaProceso.LPMetodos().Registrar(New General With {.oENComprobante = oExterno}, 0, "", 0, Nothing, Nothing, Nothing, 0, "", "", "ERP"))
        Assert.AreEqual({"E001"}, ws.ConsultarComprobantesExternos(New ENPeticionRpta With {.Ruc = strRuc}, "").Comprobantes.Select(Function(c) c.Serie))
    End Sub

    <Test>
    Public Sub Resumen_NumeraConsultaYConfirma()
        Dim oBoleta As ENPeticion = Registrar("03"), Cadena As String = ""
        Dim oResumen As New ENResumen With {.RucEmpresa = strRuc, .Detalle = {New ENResumenDetalle With {.TipoComprobante = "03", .Serie = "B001", .Numero = oBoleta.Numero}}.ToList()}
        ' And, not AndAlso, so both sides always run; the suffix follows registration order within
        ' the day, 1 then 2, because the run's RUC starts with none.
        Assert.IsTrue(ws.RegistrarResumen(oResumen, Cadena, 1) And Cadena = "RC-" & strHoy & "-1")
        Assert.IsTrue(ws.RegistrarResumen(oResumen, Cadena, 2) And Cadena = "RC-" & strHoy & "-2")
        ' The boleta is in both summaries, and the query returns the later one, ending in -2.
        Assert.AreEqual(Cadena, ws.ConsultarComprobanteResumen(Como(Of ENConsultaComprobante)(oBoleta)).Identificador)

        ' Simulates the accepted answer for the summary: state, ticket, message and zipped CDR.
        Sql("UPDATE resumen SET estado = 'ACEPTADO', ticket = '777', mensajerespuesta = 'ok', cdr = @p2 WHERE ruc = @p0 AND identificador = @p1", strRuc, Cadena, PruebasUtilitarios.Cdr("<CDR/>"))
        Dim oRespuesta = ws.ConsultarRespuestaResumen(New ConsultarRespuestaResumen.ENSConsultarRespuestaResumen With {.Ruc = strRuc, .Identificador = Cadena})
        Assert.AreEqual({"ACEPTADO", "777", "ok", "<CDR/>"}, {oRespuesta.Estado, oRespuesta.Ticket, oRespuesta.MensajeRespuesta, oRespuesta.CDR})
        Dim MsgError As String = Nothing
        Dim Pendientes = Function() ws.RecepcionarRespuestaResumen(New ENPeticionRespuestaResumen With {.Ruc = strRuc}, MsgError).Select(Function(r) r.Identificador).ToList()
        ' An answered summary stays pending until it is confirmed.
        CollectionAssert.Contains(Pendientes(), Cadena)
        ws.ConfirmarRespuestaResumen(New ConfirmarRespuestaResumen.ENSConfirmarRespuestaResumen With {.Ruc = strRuc, .Identificador = Cadena})
        CollectionAssert.DoesNotContain(Pendientes(), Cadena)
        ' An empty RUC is refused with its reason in MsgError.
        ws.RecepcionarRespuestaResumen(New ENPeticionRespuestaResumen, MsgError)
        Assert.AreEqual("Debe indicar el RUC", MsgError)
    End Sub

    <Test>
    Public Sub Resumen_CorteYDetalleVacio()
        Dim Cadena As String = "", oResumen As New ENResumen With {.RucEmpresa = strRuc}
        ' A summary without detail is refused before anything else.
        Assert.IsFalse(ws.RegistrarResumen(oResumen, Cadena, 1))
        Assert.AreEqual("El resumen no tiene detalle", Cadena)
        ' A company row marked for the daily cut turns the method off. The row is deleted before
        ' the assertion, so a failing message still leaves no row behind.
        Sql("INSERT INTO empresa (ruc, corteresumendiario) VALUES (@p0, true)", strRuc)
        oResumen.Detalle.Add(New ENResumenDetalle With {.TipoComprobante = "03", .Serie = "B001", .Numero = "1"})
        Assert.IsFalse(ws.RegistrarResumen(oResumen, Cadena, 1))
        Sql("DELETE FROM empresa WHERE ruc = @p0", strRuc)
        Assert.AreEqual("El método 'RegistrarResumen' está desactivado", Cadena)
    End Sub

    <Test>
    Public Sub ComunicacionBaja_ValidaGuardaYAnula()
        Dim oFactura As ENComprobante = Como(Of ENComprobante)(Registrar("01"))
        Dim oCabecera As New ENNumeradosNoEmitidosCab With {.Ruc = strRuc, .FechaEmision = "2026-12-16"}
        oCabecera.NumeradosNoEmitidos.Add(New ENNumeradosNoEmitidos With {.Item = 1, .CodigoTipoDocumento = "01", .SerieDocumento = "F001", .NumeroDocumento = "0"})
        Dim oGeneral As New General With {.oENNumeradosNoEmitidosCab = oCabecera}, ListaError As List(Of ENErrorComunicacion) = Nothing
        ' Number "0" and a missing reason produce codes 2003 and 2004, and the failure is written
        ' to the shared log.
        Assert.IsFalse(ws.RegistrarComunicacionBaja(oGeneral, "E", ListaError, 4))
        CollectionAssert.AreEqual({"2003", "2004"}, ListaError.Select(Function(e) e.Codigo))
        ' File.ReadAllText opens the file sharing only reads, which would conflict with the writer
        ' still open, so the log is closed first; the next line logged reopens it.
        Log.Cerrar()
        StringAssert.Contains("Registrar Comunicación de Baja", File.ReadAllText(AppDomain.CurrentDomain.BaseDirectory & "Logs/eReceptorWebService_" & strHoy & ".log"))

        oCabecera.NumeradosNoEmitidos(0).NumeroDocumento = oFactura.Numero
        oCabecera.NumeradosNoEmitidos(0).MotivoBaja = "Error en el monto"
        Assert.IsTrue(ws.RegistrarComunicacionBaja(oGeneral, "E", ListaError, 4))
        ' The identifiers count up per day, and an origin of "x" is stored as "WS" while "E" is
        ' kept.
        Assert.IsTrue(ws.RegistrarComunicacionBaja(oGeneral, "x", ListaError, 5))
        ' SelectMany flattens each row into identifier then origin, ordered by id.
        Assert.AreEqual({"RA-" & strHoy & "-1", "E", "RA-" & strHoy & "-2", "WS"}, Sql("SELECT identificador, origen FROM resumen WHERE ruc = @p0 AND tipo = 'RA' ORDER BY id", strRuc).Rows.Cast(Of DataRow).SelectMany(Function(f) f.ItemArray))

        Dim Rpt_Anulacion As Boolean
        ' While the void notice is not accepted, the document is not reported as voided.
        ws.Obtener_ResultadosComprobante(oFactura, False, Nothing, Nothing, Rpt_Anulacion, "")
        Assert.IsFalse(Rpt_Anulacion)
        Sql("UPDATE resumen SET estado = 'ACEPTADO' WHERE ruc = @p0 AND tipo = 'RA'", strRuc)
        ws.Obtener_ResultadosComprobante(oFactura, False, Nothing, Nothing, Rpt_Anulacion, "")
        Assert.IsTrue(Rpt_Anulacion)
    End Sub

    <Test>
    Public Sub Correo_ConsultaConfirmaYReenvia()
        Dim oDoc As ENPeticion = Registrar("01")
        ' Both lambdas query again on each call, so each assertion sees the current state.
        Dim EnLista = Function() ws.ConsultaEstadoCorreo(New ENConsultaEstadoCorreo With {.Ruc = strRuc}).Comprobantes.Any(Function(c) c.Numero = oDoc.Numero)
        Dim Estado = Function() ws.ConsultaEstadoCorreoComprobante(Como(Of ENConsultaComprobante)(oDoc))
        Assert.IsFalse(EnLista())
        ' The document enters the mail listing only after its mail state is set to ENVIADO.
        Responder(oDoc, "ACEPTADO")
        Assert.AreEqual({"a@correo.pe", "ENVIADO"}, {Estado().Correo, Estado().EstadoCorreo})
        Assert.IsTrue(EnLista())
        ws.ConfirmaEstadoCorreo(Como(Of ENConfirmaEstadoCorreo)(oDoc))
        Assert.IsFalse(EnLista())

        Dim oReenvio As ENEntradaReenvio = Como(Of ENEntradaReenvio)(oDoc)
        ' Without Correo, the resend keeps the registered address and sets the state back to
        ' PENDIENTE; a new address replaces the stored one.
        ws.ReenviarCorreo(oReenvio)
        Assert.AreEqual({"a@correo.pe", "PENDIENTE"}, {Estado().Correo, Estado().EstadoCorreo})
        oReenvio.Correo = "b@correo.pe"
        ws.ReenviarCorreo(oReenvio)
        Assert.AreEqual("b@correo.pe", Estado().Correo)
    End Sub
End Class
