Namespace DLL_LogicaProceso

    ''' <summary>
    ''' The jobs of the web methods. Every failure comes back as Codigo/Mensaje (or False and a
    ''' message) and is logged with Log.Error; nothing is thrown at the client.
    ''' </summary>
    Public Class LPMetodos
        Private ReadOnly oAD As New DLL_AccesoDatos.ADComprobante
        Private ReadOnly oLN As New DLL_LogicaNegocio.LNComprobante
        Private Const SqlClave As String = DLL_AccesoDatos.ADComprobante.SqlClave
        Private Const SqlComprobante As String = "SELECT * FROM comprobante c" & SqlClave
        ''' <summary>
        ''' RETURNING c.id yields a row only when the key matched. Without it, Responder could not
        ''' report "1" for an unknown document.
        ''' </summary>
        Private Const SqlConfirmar As String = "UPDATE comprobante c SET respuestaconfirmada = true" & SqlClave & " RETURNING c.id"
        ''' <summary>
        ''' SqlRespondidos is appended after an existing WHERE and is used with both the comprobante
        ''' and the resumen tables. It keeps only final states that are not yet confirmed, oldest
        ''' first.
        ''' </summary>
        Private Const SqlRespondidos As String = " AND estado IN ('ACEPTADO', 'RECHAZADO') AND NOT respuestaconfirmada ORDER BY id"

#Region "Registro"

        Public Function Registrar(ByVal oGeneral As General, ByVal oTipoComprobante As ModGeneral.TipoDocumento, ByRef Cadena As String, ByVal TipoCodigo As Integer, ByRef CodigoBarras As Byte(), ByRef CodigoHash As String, ByRef ListaError As List(Of ENErrorComunicacion), ByVal IdComprobanteCliente As Integer, ByVal Otorgar As String, ByVal Peticion As String, ByVal Origen As String) As Boolean
            ' A new list on each call makes ValidarComprobante judge only this request's faults.
            ListaError = New List(Of ENErrorComunicacion)
            Try
                Dim oComprobante As ENComprobante = oGeneral.oENComprobante
                ' A missing type is taken from the enum's integer, padded to two digits; for
                ' example, 1 becomes "01".
                If String.IsNullOrEmpty(oComprobante.TipoComprobante) Then oComprobante.TipoComprobante = CInt(oTipoComprobante).ToString("00")
                If Not oLN.ValidarComprobante(oComprobante, ListaError) Then
                    Cadena = "El comprobante tiene errores de validación"
                    Return False
                End If
                ' The duplicate check runs before any hash, barcode or insert work.
                If oAD.Consultar(SqlComprobante, Clave(oComprobante)).Rows.Count > 0 Then
                    Cadena = "El comprobante ya se encuentra registrado"
                    Return False
                End If
                Dim strXml As String = Serializar(oGeneral)
                ' The hash is SHA-1 over the UTF-8 bytes of exactly the XML that is stored. Its 20
                ' bytes become a 28-character base64 string, which also ends the barcode text.
                CodigoHash = Convert.ToBase64String(Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(strXml)))
                With oComprobante
                    ' The barcode text is the values joined by "|" in this order, for example
                    ' RUC|01|F001|123|18.00|118.00|date|6|client document|hash. The totals are
                    ' turned into text with the current culture's format.
                    CodigoBarras = GenerarCodigoBarras(String.Join("|", .Ruc, .TipoComprobante, .Serie, .Numero, .TotalIGV, .Total, .FechaEmision.ToString("yyyy-MM-dd"), .TipoDocumentoCliente, .NumeroDocumentoCliente, CodigoHash), TipoCodigo)
                    ' The values follow the column list: Clave supplies @p0 to @p3 and the rest
                    ' run @p4 to @p13.
                    oAD.Consultar("INSERT INTO comprobante (ruc, tipocomprobante, serie, numero, fechaemision, moneda, total, correo, idcomprobantecliente, otorgar, origen, xml, codigohash, peticion) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13)",
                                  Clave(oComprobante, .FechaEmision, .Moneda, .Total, .CorreoCliente, IdComprobanteCliente, Otorgar, Origen, strXml, CodigoHash, Peticion))
                End With
                Cadena = "El comprobante se registró correctamente"
                Return True
            Catch ex As Exception
                Cadena = "Error al registrar el comprobante. Catch: " & ex.Message
                Log.Error(Cadena, IdComprobanteCliente, "", "Registrar", "", ex)
                Return False
            End Try
        End Function

        ''' <summary>True when the company's empresa row has the daily-summary cutoff set.</summary>
        Public Function ValidarCorteResumenDiario(ByVal Ruc As String) As Boolean
            Try
                ' corteresumendiario is used directly as a boolean condition, so only a row where
                ' it is true counts.
                Return oAD.Consultar("SELECT 1 FROM empresa WHERE ruc = @p0 AND corteresumendiario", Ruc).Rows.Count > 0
            Catch ex As Exception
                Log.Error("Error al validar el corte del resumen diario. Catch: " & ex.Message, 0, Ruc, "", "", ex)
                Return False
            End Try
        End Function

        Public Function RegistrarResumen(ByVal oResumen As ENResumen, ByRef Cadena As String, ByVal IdResumenCliente As Integer, ByVal Origen As String, ByVal Peticion As String, ByVal Usuario As String) As Boolean
            Try
                ' ValidarResumen has already written the reason into Cadena.
                If Not oLN.ValidarResumen(oResumen, Cadena) Then Return False
                Dim lstDetalle As List(Of ENResumenDetalle) = oResumen.Detalle
                ' The four arrays are parallel and are unnested by index. Summary lines have no
                ' reason, so the reasons array holds Count empty entries and stays the same length
                ' as the others.
                Cadena = GuardarResumen("RC", oResumen.RucEmpresa, oResumen.FechaEmision, IdResumenCliente, Origen, Usuario, Peticion, Serializar(oResumen),
                                        lstDetalle.Select(Function(d) d.TipoComprobante).ToArray(), lstDetalle.Select(Function(d) d.Serie).ToArray(), lstDetalle.Select(Function(d) d.Numero).ToArray(), New String(lstDetalle.Count - 1) {})
                Return True
            Catch ex As Exception
                Cadena = "Error al registrar el resumen. Catch: " & ex.Message
                Log.Error(Cadena, IdResumenCliente, "", "RegistrarResumen", "", ex)
                Return False
            End Try
        End Function

        Public Function RegistrarComunicacionBaja(ByVal oGeneral As General, ByRef Cadena As String, ByRef ListaError As List(Of ENErrorComunicacion), ByVal IdCliente As Integer, ByVal Origen As String, ByVal Peticion As String, ByVal Usuario As String) As Boolean
            ' oExcepcion stays Nothing when only validation failed, so the single Log.Error below
            ' serves both the validation failure and the exception.
            Dim oExcepcion As Exception = Nothing
            ListaError = New List(Of ENErrorComunicacion)
            Try
                Dim oCabecera As ENNumeradosNoEmitidosCab = oGeneral.oENNumeradosNoEmitidosCab
                If oLN.ValidarComunicacionBaja(oCabecera, ListaError) Then
                    Dim lstItems As List(Of ENNumeradosNoEmitidos) = oCabecera.NumeradosNoEmitidos
                    ' Unlike a summary, which stores only ENResumen, a void notice stores the
                    ' whole serialized request.
                    Cadena = GuardarResumen("RA", oCabecera.Ruc, oCabecera.FechaEmision, IdCliente, Origen, Usuario, Peticion, Serializar(oGeneral),
                                            lstItems.Select(Function(i) i.CodigoTipoDocumento).ToArray(), lstItems.Select(Function(i) i.SerieDocumento).ToArray(), lstItems.Select(Function(i) i.NumeroDocumento).ToArray(), lstItems.Select(Function(i) i.MotivoBaja).ToArray())
                    Return True
                End If
                Cadena = "La comunicación de baja tiene errores de validación"
            Catch ex As Exception
                Cadena = "Error al registrar la comunicación de baja. Catch: " & ex.Message
                oExcepcion = ex
            End Try
            ' Only failures reach this line, and each one is logged with a mail body built from
            ' oGeneral and IdCliente.
            Log.Error(Cadena, IdCliente, "", "RegistrarComunicacionBaja", New ArmadoCorreo().ArmarCorreo_ComunicacionBaja(oGeneral, IdCliente), oExcepcion)
            Return False
        End Function

        Public Function RegistrarTipoCambio(ByVal oENEnvioTipoCambio As ENEnvioTipoCambio, ByRef Cadena As String) As Boolean
            Try
                If oENEnvioTipoCambio.Valor <= 0 Then
                    Cadena = "El valor del tipo de cambio debe ser mayor a cero"
                    Return False
                End If
                ' This is an upsert: sending the same fecha and moneda again replaces valor.
                ' PostgreSQL's ON CONFLICT needs a unique index on (fecha, moneda).
                oAD.Consultar("INSERT INTO tipocambio (fecha, moneda, valor) VALUES (@p0, @p1, @p2) ON CONFLICT (fecha, moneda) DO UPDATE SET valor = EXCLUDED.valor",
                              oENEnvioTipoCambio.Fecha, oENEnvioTipoCambio.Moneda, oENEnvioTipoCambio.Valor)
                Cadena = "El tipo de cambio se registró correctamente"
                Return True
            Catch ex As Exception
                Cadena = "Error al registrar el tipo de cambio. Catch: " & ex.Message
                Log.Error(Cadena, 0, "", "RegistrarTipoCambio", "", ex)
                Return False
            End Try
        End Function

        Public Function RegistrarOtorgamiento(ByVal o As ENPeticionOtorgamiento) As ENRespuestaOtorgamiento
            Return Responder(Of ENRespuestaOtorgamiento)(o, "UPDATE comprobante c SET fechaotorgamiento = @p4" & SqlClave & " RETURNING c.id", Valores:=Function() Clave(o, o.FechaOtorgamiento))
        End Function

        Public Function RegistrarAdjunto(ByVal o As ENSRegistrarAdjunto) As ENRRegistrarAdjunto
            ' The INSERT takes its row from comprobante, so an unknown key inserts nothing,
            ' returns no row and gives Codigo "1".
            Return Responder(Of ENRRegistrarAdjunto)(o, "INSERT INTO adjunto (idcomprobante, nombrearchivo, archivo) SELECT c.id, @p4, @p5 FROM comprobante c" & SqlClave & " RETURNING id AS idadjunto", Valores:=Function() Clave(o, o.NombreArchivo, o.Archivo))
        End Function

#End Region

#Region "Consultas de comprobantes"

        Public Function ConsultarComprobanteAdjunto(ByVal o As ENPeticionComprobanteAdjunto) As ENRespuestaComprobanteAdjunto
            ' The LEFT JOIN keeps one row with a NULL id for a document without attachments.
            ' Mapear skips that NULL, so IdAdjunto stays 0 and the filter drops the entry, leaving
            ' an empty list with Codigo "0". Codigo "1" comes only when the document itself is
            ' missing.
            Return Responder(Of ENRespuestaComprobanteAdjunto)(o, "SELECT a.id AS idadjunto, a.nombrearchivo FROM comprobante c LEFT JOIN adjunto a ON a.idcomprobante = c.id" & SqlClave & " ORDER BY a.id", Sub(r, dt) r.Adjuntos = Listar(Of ENRespuestaAdjunto)(dt).Where(Function(a) a.IdAdjunto <> 0).ToList())
        End Function

        Public Function ConsultarAdjunto(ByVal o As ENPeticionAdjunto) As ENRespuestaAdjunto
            ' Only the id is bound, as @p0, since the request has no document key.
            Return Responder(Of ENRespuestaAdjunto)(o, "SELECT id AS idadjunto, nombrearchivo, archivo FROM adjunto WHERE id = @p0", Valores:=Function() New Object() {o.IdAdjunto})
        End Function

        Public Function ConsultarXMLComprobante(ByVal o As ConsultarXML.ENSConsultarXMLComprobante) As ENRConsultarXMLComprobante
            Return Responder(Of ENRConsultarXMLComprobante)(o, SqlComprobante)
        End Function

        Public Function Obtener_XML(ByVal o As ENPeticion, ByRef Cadena As String) As ENRespuestaXML
            Obtener_XML = Responder(Of ENRespuestaXML)(o, SqlComprobante)
            ' Cadena repeats Mensaje, whether the call succeeded or failed.
            Cadena = Obtener_XML.Mensaje
        End Function

        Public Function Obtener_PDF(ByVal o As ENPeticion, ByRef Cadena As String) As ENRespuestaPDF
            ' The Llenar delegate runs only when at least one row came back, so Rows(0) exists
            ' here.
            Obtener_PDF = Responder(Of ENRespuestaPDF)(o, SqlComprobante, Sub(r, dt) r.PDF = GenerarPDF(dt.Rows(0)))
            Cadena = Obtener_PDF.Mensaje
        End Function

        Public Function ConsultarEstadoComprobante(ByVal o As ENPeticionEstadoComprobante) As ENRespuestaEstadoComprobante
            Return Responder(Of ENRespuestaEstadoComprobante)(o, SqlComprobante)
        End Function

        Public Function ConsultarInformacionComprobante(ByVal o As ENPeticionInformacionComprobante) As ENRespuestaInformacionComprobante
            Return Responder(Of ENRespuestaInformacionComprobante)(o, SqlComprobante)
        End Function

        Public Function ConsultarComprobanteIndividual(ByVal o As ENComprobanteConsulta, ByRef Cadena As String) As ENRespuesta
            ConsultarComprobanteIndividual = Responder(Of ENRespuesta)(o, SqlComprobante)
            Cadena = ConsultarComprobanteIndividual.Mensaje
        End Function

        Public Function ConsultarRespuestaComprobante(ByVal o As ConsultarRespuestaComprobante.ENSConsultarRespuestaComprobante) As ConsultarRespuestaComprobante.ENRConsultarRespuestaComprobante
            Return Responder(Of ConsultarRespuestaComprobante.ENRConsultarRespuestaComprobante)(o, SqlComprobante)
        End Function

        Public Function ConsultaDetalleEstadosComprobante(ByVal o As ENConsultaComprobante) As ENRespuestaDetalleEstadoComprobante
            ' This is an inner join, so a document with no state history returns no rows and
            ' Codigo "1".
            Return Responder(Of ENRespuestaDetalleEstadoComprobante)(o, "SELECT h.estado, h.fecha FROM comprobante c JOIN comprobanteestado h ON h.idcomprobante = c.id" & SqlClave & " ORDER BY h.id", Sub(r, dt) r.Estados = Listar(Of ENEstadoComprobante)(dt))
        End Function

        Public Function ConsultarComprobanteResumen(ByVal o As ENConsultaComprobante) As ENRespuestaComprobanteResumen
            ' @p1 is compared with d.tipo. The newest RC summary listing the document wins because
            ' of ORDER BY r.id DESC LIMIT 1.
            Return Responder(Of ENRespuestaComprobanteResumen)(o, "SELECT r.identificador, r.estado, r.ticket FROM resumen r JOIN resumendetalle d ON d.idresumen = r.id WHERE r.tipo = 'RC' AND r.ruc = @p0 AND d.tipo = @p1 AND d.serie = @p2 AND d.numero = @p3 ORDER BY r.id DESC LIMIT 1")
        End Function

        Public Function ConsultarComprobantesExternos(ByVal o As ENPeticionRpta, ByRef Cadena As String) As ENRespuestaExternos
            ' blnVacio is True inside ListarComprobantes, so finding no external documents still
            ' gives Codigo "0".
            ConsultarComprobantesExternos = ListarComprobantes("ConsultarComprobantesExternos", o, " AND origen <> 'WS' ORDER BY id")
            Cadena = ConsultarComprobantesExternos.Mensaje
        End Function

        Public Function Obtener_ResultadosComprobante(ByVal oENComprobante As ENComprobante, ByRef Rechazo As Boolean, ByRef FechaOtorgamiento As Date, ByRef RptCDR As String, ByRef Rpt_Anulacion As Boolean, ByVal strError As String) As Boolean
            Dim oFila As DataRow = Nothing
            ' Responder is used here only to capture the row. anulado is true when an accepted RA
            ' notice of the same RUC lists this type, series and number.
            Responder(Of ENRespuestaBase)(oENComprobante, "SELECT c.estado, c.fechaotorgamiento, c.cdr, EXISTS (SELECT 1 FROM resumen r JOIN resumendetalle d ON d.idresumen = r.id WHERE r.tipo = 'RA' AND r.estado = 'ACEPTADO' AND r.ruc = c.ruc AND d.tipo = c.tipocomprobante AND d.serie = c.serie AND d.numero = c.numero) AS anulado FROM comprobante c" & SqlClave, Sub(r, dt) oFila = dt.Rows(0))
            ' oFila stays Nothing when no row came back or Responder caught an error, which it has
            ' already logged.
            If oFila Is Nothing Then Return False
            Rechazo = oFila("estado") = "RECHAZADO"
            ' The ByRef values are left unchanged when the columns are NULL.
            If Not IsDBNull(oFila("fechaotorgamiento")) Then FechaOtorgamiento = oFila("fechaotorgamiento")
            If Not IsDBNull(oFila("cdr")) Then RptCDR = New ClsUtil().DescomprimirXML(oFila("cdr"))
            Rpt_Anulacion = oFila("anulado")
            Return True
        End Function

#End Region

#Region "Respuestas y confirmaciones"

        Public Function RecepcionarRespuestas(ByVal o As ENPeticionRpta, ByRef Cadena As String) As List(Of ENRespuesta)
            ' The same documents are returned on every call until each one is confirmed through
            ' SqlConfirmar.
            Dim oRespuesta As ENRespuestaExternos = ListarComprobantes("RecepcionarRespuestas", o, SqlRespondidos)
            Cadena = oRespuesta.Mensaje
            Return oRespuesta.Comprobantes
        End Function

        Public Function ConfirmarRespuestaComprobante(ByVal o As ConfirmarRespuestaComprobante.ENSConfirmarRespuestaComprobante) As ConfirmarRespuestaComprobante.ENRConfirmarRespuestaComprobante
            ' ConfirmarRespuestaComprobante and ConfirmarEstadoComprobante run the same statement
            ' and differ only in their request and response types.
            Return Responder(Of ConfirmarRespuestaComprobante.ENRConfirmarRespuestaComprobante)(o, SqlConfirmar)
        End Function

        Public Function ConfirmarEstadoComprobante(ByVal o As ENPeticionConfirmacion) As ENRespuestaConfirmacion
            Return Responder(Of ENRespuestaConfirmacion)(o, SqlConfirmar)
        End Function

        Public Function ConsultarRespuestaResumen(ByVal o As ConsultarRespuestaResumen.ENSConsultarRespuestaResumen) As ConsultarRespuestaResumen.ENRConsultarRespuestaResumen
            Return Responder(Of ConsultarRespuestaResumen.ENRConsultarRespuestaResumen)(o, "SELECT * FROM resumen WHERE ruc = @p0 AND identificador = @p1", Valores:=Function() {o.Ruc, o.Identificador})
        End Function

        Public Function RecepcionarRespuestaResumen(ByVal o As ENPeticionRespuestaResumen, ByRef MsgError As String) As List(Of ENRespuestaResumen)
            Dim lstResumenes As New List(Of ENRespuestaResumen)
            ' blnVacio is True, so a RUC with nothing pending returns an empty list.
            Dim oRespuesta As ENRespuestaBase = Responder(Of ENRespuestaBase)(o, "SELECT * FROM resumen WHERE ruc = @p0" & SqlRespondidos, Sub(r, dt) lstResumenes = Listar(Of ENRespuestaResumen)(dt), True, Function() {o.Ruc})
            ' MsgError is written only on failure and is otherwise left as the caller passed it.
            If oRespuesta.Codigo <> "0" Then MsgError = oRespuesta.Mensaje
            Return lstResumenes
        End Function

        Public Function ConfirmarRespuestaResumen(ByVal o As ConfirmarRespuestaResumen.ENSConfirmarRespuestaResumen) As ConfirmarRespuestaResumen.ENRConfirmarRespuestaResumen
            Return Responder(Of ConfirmarRespuestaResumen.ENRConfirmarRespuestaResumen)(o, "UPDATE resumen SET respuestaconfirmada = true WHERE ruc = @p0 AND identificador = @p1 RETURNING id", Valores:=Function() {o.Ruc, o.Identificador})
        End Function

#End Region

#Region "Correo"

        Public Function ConsultaEstadoCorreoComprobante(ByVal o As ENConsultaComprobante) As ENRespuestaEstadoCorreoComprobante
            Return Responder(Of ENRespuestaEstadoCorreoComprobante)(o, SqlComprobante)
        End Function

        Public Function ConsultaEstadoCorreo(ByVal o As ENConsultaEstadoCorreo) As ENRespuestaEstadoCorreo
            ' This returns documents whose mail state is set but not yet confirmed.
            ' ConfirmaEstadoCorreo removes a document from this list.
            Return Responder(Of ENRespuestaEstadoCorreo)(o, "SELECT * FROM comprobante WHERE ruc = @p0 AND estadocorreo IS NOT NULL AND NOT correoconfirmado ORDER BY id", Sub(r, dt) r.Comprobantes = Listar(Of ENEstadoCorreo)(dt), True, Function() {o.Ruc})
        End Function

        Public Function ConfirmaEstadoCorreo(ByVal o As ENConfirmaEstadoCorreo) As ENRespuestaConfirmaEstadoCorreo
            Return Responder(Of ENRespuestaConfirmaEstadoCorreo)(o, "UPDATE comprobante c SET correoconfirmado = true" & SqlClave & " RETURNING c.id")
        End Function

        Public Function ReenviarCorreo(ByVal o As ENEntradaReenvio) As ENSalidaReenvio
            ' The ::text cast gives @p4 a type even when the value is DBNull. The mail state is
            ' reset to PENDIENTE whether or not the address changes.
            Return Responder(Of ENSalidaReenvio)(o, "UPDATE comprobante c SET correo = COALESCE(NULLIF(@p4::text, ''), c.correo), estadocorreo = 'PENDIENTE'" & SqlClave & " RETURNING c.id", Valores:=Function() Clave(o, o.Correo))
        End Function

#End Region

#Region "Ayudantes"

        ''' <summary>
        ''' Runs the statement of one job with the values of the request and fills the response: by
        ''' default the fields named like the first row's columns. Codigo "0" when it went well, "1"
        ''' when no row answered (unless blnVacio allows it), "2" without RUC, "99" on an error.
        ''' </summary>
        Private Function Responder(Of T As {ENRespuestaBase, New})(ByVal oPeticion As Object, ByVal strSql As String, Optional ByVal Llenar As Action(Of T, DataTable) = Nothing, Optional ByVal blnVacio As Boolean = False,
                                                                 Optional ByVal Valores As Func(Of Object()) = Nothing, <Runtime.CompilerServices.CallerMemberName> Optional ByVal strMetodo As String = Nothing) As T
            ' The response starts as a success and is overwritten only on the failure paths below.
            Dim oRespuesta As New T With {.Codigo = "0", .Mensaje = "Operación realizada correctamente"}
            Try
                ' Valores is a deferred Func, so it runs inside the Try and any exception it
                ' throws becomes Codigo "99". Without Valores, the key comes from Clave.
                Dim arrValores As Object() = If(Valores Is Nothing, Clave(oPeticion), Valores())
                ' The first value is taken as the RUC. Convert.ToString returns an empty string
                ' for Nothing and DBNull, so both give Codigo "2" before any query runs.
                If String.IsNullOrEmpty(Convert.ToString(arrValores(0))) Then
                    oRespuesta.Codigo = "2"
                    oRespuesta.Mensaje = "Debe indicar el RUC"
                    Return oRespuesta
                End If
                Dim dtResultado As DataTable = oAD.Consultar(strSql, arrValores)
                ' With blnVacio set, an empty result goes on to Llenar, which then fills an empty
                ' list.
                If dtResultado.Rows.Count = 0 AndAlso Not blnVacio Then
                    oRespuesta.Codigo = "1"
                    oRespuesta.Mensaje = "No se encontró el comprobante o registro solicitado"
                ElseIf Llenar IsNot Nothing Then
                    Llenar(oRespuesta, dtResultado)
                Else
                    ' Only the first row is mapped; any further rows are ignored.
                    Mapear(oRespuesta, dtResultado.Rows(0))
                End If
            Catch ex As Exception
                oRespuesta.Codigo = "99"
                ' strMetodo is the public caller's name through CallerMemberName.
                ' ListarComprobantes passes it explicitly, because otherwise its own name would
                ' appear here.
                oRespuesta.Mensaje = "Error en " & strMetodo & ". Catch: " & ex.Message
                Log.Error(oRespuesta.Mensaje, 0, "", strMetodo, If(TypeOf oPeticion Is ENPeticion, New ArmadoCorreo().ArmarCorreo_Peticion(oPeticion), ""), ex)
            End Try
            Return oRespuesta
        End Function

        Private Function ListarComprobantes(ByVal strMetodo As String, ByVal o As ENPeticionRpta, ByVal strCondicion As String) As ENRespuestaExternos
            ' The statement keys only on the RUC (@p0), and strCondicion adds the filter and the
            ' order.
            Return Responder(Of ENRespuestaExternos)(o, "SELECT * FROM comprobante WHERE ruc = @p0" & strCondicion, Sub(r, dt) r.Comprobantes = Listar(Of ENRespuesta)(dt), True, Function() {o.Ruc}, strMetodo:=strMetodo)
        End Function

        ''' <summary>Copies each column into the field of the same name; cdr (a base64 ZIP) as the XML that it holds.</summary>
        Private Shared Function Mapear(Of T)(ByVal oDestino As T, ByVal oFila As DataRow) As T
            For Each oColumna As DataColumn In oFila.Table.Columns
                ' The lookup is case-insensitive and covers public instance fields only, so a
                ' column reaches only a field and never a property.
                Dim oCampo As Reflection.FieldInfo = oDestino.GetType().GetField(oColumna.ColumnName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                ' Columns with no matching field, and NULL values, are skipped, so those fields
                ' keep their defaults.
                If oCampo Is Nothing OrElse IsDBNull(oFila(oColumna)) Then Continue For
                ' The column name is compared with "cdr" case-sensitively. SetValue throws when
                ' the column's type does not fit the field, and Responder turns that into Codigo
                ' "99".
                oCampo.SetValue(oDestino, If(oColumna.ColumnName = "cdr", New ClsUtil().DescomprimirXML(oFila(oColumna)), oFila(oColumna)))
            Next
            Return oDestino
        End Function

        Private Shared Function Listar(Of T As New)(ByVal dtFilas As DataTable) As List(Of T)
            ' Listar creates one new T per row and keeps the rows in the order the query returned
            ' them.
            Return dtFilas.Rows.Cast(Of DataRow)().Select(Function(f) Mapear(New T, f)).ToList()
        End Function

        ''' <summary>The document's key (@p0 to @p3) followed by the other values.</summary>
        Private Shared Function Clave(ByVal oDocumento As Object, ByVal ParamArray Otros() As Object) As Object()
            ' oDocumento is an Object, so the four members are found at run time. For example,
            ' Clave(o, fecha) gives {Ruc, TipoComprobante, Serie, Numero, fecha}.
            Return New Object() {oDocumento.Ruc, oDocumento.TipoComprobante, oDocumento.Serie, oDocumento.Numero}.Concat(Otros).ToArray()
        End Function

        ''' <summary>Stores a summary (RC) or void notice (RA) with its lines; returns its identificador TIPO-yyyyMMdd-n.</summary>
        Private Function GuardarResumen(ByVal strTipo As String, ByVal strRuc As String, ByVal oFechaEmision As Object, ByVal IdCliente As Integer, ByVal Origen As String, ByVal Usuario As String, ByVal Peticion As String, ByVal strXml As String,
                                        ByVal arrTipos As String(), ByVal arrSeries As String(), ByVal arrNumeros As String(), ByVal arrMotivos As String()) As String
            ' One statement inserts the header and its lines together. The identificador is the
            ' prefix plus one more than the number of rows with that RUC and prefix; with two RA
            ' entries already made today, the new one ends in "-3". The prefix uses today's date,
            ' not the emission date. The unnest calls turn the parallel arrays into one line per
            ' index.
            Return oAD.Consultar("WITH r AS (INSERT INTO resumen (identificador, tipo, ruc, fechaemision, idcliente, origen, usuario, peticion, xml) " &
                                 "SELECT @p1 || (count(*) + 1), @p0, @p2, CAST(@p3 AS date), @p4, @p5, @p6, @p7, @p8 FROM resumen WHERE ruc = @p2 AND identificador LIKE @p1 || '%' RETURNING id, identificador), " &
                                 "d AS (INSERT INTO resumendetalle (idresumen, tipo, serie, numero, motivo) SELECT r.id, unnest(@p9), unnest(@p10), unnest(@p11), unnest(@p12) FROM r) SELECT identificador FROM r",
                                 strTipo, strTipo & "-" & Date.Today.ToString("yyyyMMdd") & "-", strRuc, oFechaEmision, IdCliente, Origen, Usuario, Peticion, strXml, arrTipos, arrSeries, arrNumeros, arrMotivos).Rows(0)(0)
        End Function

        Private Shared Function Serializar(ByVal oObjeto As Object) As String
            Using swXml As New IO.StringWriter
                ' The serializer is built for the runtime type, so a derived object is written
                ' with all of its fields.
                Call New Xml.Serialization.XmlSerializer(oObjeto.GetType()).Serialize(swXml, oObjeto)
                Return swXml.ToString()
            End Using
        End Function

        ''' <summary>PNG of the SUNAT text: PDF417 when TipoCodigo is 0, QR when it is 1.</summary>
        Private Shared Function GenerarCodigoBarras(ByVal strTexto As String, ByVal TipoCodigo As Integer) As Byte()
            ' Any TipoCodigo other than 1 gives PDF417, not only 0.
            Dim oEscritor As New ZXing.BarcodeWriter With {.Format = If(TipoCodigo = 1, ZXing.BarcodeFormat.QR_CODE, ZXing.BarcodeFormat.PDF_417)}
            ' The bytes are copied out with ToArray before the bitmap and the stream are disposed.
            Using oImagen As Drawing.Bitmap = oEscritor.Write(strTexto), msImagen As New IO.MemoryStream
                oImagen.Save(msImagen, Drawing.Imaging.ImageFormat.Png)
                Return msImagen.ToArray()
            End Using
        End Function

        Private Shared Function GenerarPDF(ByVal oFila As DataRow) As Byte()
            Using msPdf As New IO.MemoryStream
                Dim oDocumento As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
                ' The writer must be attached before Open so that the content goes into msPdf.
                iTextSharp.text.pdf.PdfWriter.GetInstance(oDocumento, msPdf)
                oDocumento.Open()
                oDocumento.Add(New iTextSharp.text.Paragraph(String.Format("RUC: {0}" & vbLf & "Comprobante: {1} {2}-{3}" & vbLf & "Fecha de emisión: {4:dd/MM/yyyy}" & vbLf & "Moneda: {5}" & vbLf & "Total: {6:0.00}" & vbLf & "Estado: {7}" & vbLf & "Código hash: {8}",
                                                                           oFila("ruc"), oFila("tipocomprobante"), oFila("serie"), oFila("numero"), oFila("fechaemision"), oFila("moneda"), oFila("total"), oFila("estado"), oFila("codigohash"))))
                ' Close finishes the PDF before the bytes are read. MemoryStream.ToArray still
                ' works even if the writer has closed the stream.
                oDocumento.Close()
                Return msPdf.ToArray()
            End Using
        End Function

#End Region

    End Class

End Namespace
