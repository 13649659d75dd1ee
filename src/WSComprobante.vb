' Exposes the invoicing back end as ASMX SOAP operations, each of which creates the shared log if
' needed, forwards its arguments to a fresh LPMetodos and returns that object's result unchanged.
' The three registration operations, Registrar, RegistrarResumen and RegistrarComunicacionBaja, do
' more first. They load database settings from ConfiguracionBD.xml in the application base
' directory and stop with a fixed error message if that load fails. When a mapping check passes,
' they re-read the raw request body so the full SOAP envelope can go to the logic layer alongside
' the bound objects. RegistrarResumen also refuses the request when ValidarCorteResumenDiario
' returns True for the summary's RucEmpresa.
Imports Libreria.XML.Facturacion
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Xml
''' <summary>
''' SOAP endpoint for invoicing requests. Every web method makes sure the shared log exists, then hands
''' the work to a new LPMetodos. The tempuri namespace qualifies every message in the WSDL, so
''' changing it breaks existing client proxies.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class WSComprobante
    Inherits System.Web.Services.WebService

   
    ''' <summary>
    ''' Name handed to LogEVDARIA when the shared log is created. No other member in this class
    ''' reads it.
    ''' </summary>
    Dim solucion As String = "eReceptorWebService"

    ''' <summary>
    ''' ASMX builds a new instance of this class for each request, so this guard runs on every call.
    ''' Only a request that finds Log empty creates it, and later requests reuse that same instance.
    ''' InicializarLog repeats the same guard.
    ''' </summary>
    Public Sub New()
        If Log Is Nothing Then Log = New LogEVDARIA(solucion, False)
    End Sub
    ''' <summary>
    ''' Every web method calls this first, before any work that could log. Concurrent requests share
    ''' the log, so it is never closed or replaced here; it moves to each day's file by itself.
    ''' </summary>
    Private Sub InicializarLog()
        If Log Is Nothing Then Log = New LogEVDARIA(solucion, False)
    End Sub

#Region "Servicios de consulta de XML"

    <WebMethod()> _
    Public Function ConsultarXMLComprobante(ByVal objENconsulta As DLL_EntidadNegocio.ConsultarXML.ENSConsultarXMLComprobante) As DLL_EntidadNegocio.ENRConsultarXMLComprobante
        ' Plain pass-through. The bound request object goes straight to LPMetodos and its response
        ' object is serialized back as is, with no configuration load or envelope capture.
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.ConsultarXMLComprobante(objENconsulta)

    End Function

    ''' <summary>
    ''' The query and confirmation operations for single documents and for summaries have no ByRef
    ''' parameters. Any status or error text therefore reaches the client only inside the returned
    ''' response object.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarRespuestaComprobante(ByVal objConsultaComprobante As DLL_EntidadNegocio.ConsultarRespuestaComprobante.ENSConsultarRespuestaComprobante) As DLL_EntidadNegocio.ConsultarRespuestaComprobante.ENRConsultarRespuestaComprobante
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.ConsultarRespuestaComprobante(objConsultaComprobante)

    End Function

    <WebMethod()> _
    Public Function ConfirmarRespuestaComprobante(ByVal objENConfirmarRespuestaComprobante As DLL_EntidadNegocio.ConfirmarRespuestaComprobante.ENSConfirmarRespuestaComprobante) As DLL_EntidadNegocio.ConfirmarRespuestaComprobante.ENRConfirmarRespuestaComprobante
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.ConfirmarRespuestaComprobante(objENConfirmarRespuestaComprobante)

    End Function

    <WebMethod()> _
    Public Function ConsultarRespuestaResumen(ByVal objENConsultarRespuestaResumen As DLL_EntidadNegocio.ConsultarRespuestaResumen.ENSConsultarRespuestaResumen) As DLL_EntidadNegocio.ConsultarRespuestaResumen.ENRConsultarRespuestaResumen
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.ConsultarRespuestaResumen(objENConsultarRespuestaResumen)

    End Function

    <WebMethod()> _
    Public Function ConfirmarRespuestaResumen(ByVal objENConfirmarRespuestaResumen As DLL_EntidadNegocio.ConfirmarRespuestaResumen.ENSConfirmarRespuestaResumen) As DLL_EntidadNegocio.ConfirmarRespuestaResumen.ENRConfirmarRespuestaResumen
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.ConfirmarRespuestaResumen(objENConfirmarRespuestaResumen)

    End Function

    ''' <summary>
    ''' Cadena is ByRef, so ASMX carries it in both the request and the response message. Whatever
    ''' LPMetodos leaves in it goes back to the client along with the Boolean result.
    ''' </summary>
    <WebMethod()> _
    Public Function RegistrarTipoCambio(ByVal oENEnvioTipoCambio As DLL_EntidadNegocio.ENEnvioTipoCambio, ByRef Cadena As String) As Boolean
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.RegistrarTipoCambio(oENEnvioTipoCambio, Cadena)

    End Function

    ''' <summary>
    ''' Cadena is returned as a second output next to the ENRespuestaXML object, the same way
    ''' Obtener_PDF returns it next to the PDF response.
    ''' </summary>
    <WebMethod()> _
    Public Function Obtener_XML(ByVal oENPeticion As DLL_EntidadNegocio.ENPeticion, ByRef Cadena As String) As DLL_EntidadNegocio.ENRespuestaXML
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.Obtener_XML(oENPeticion, Cadena)

    End Function

    <WebMethod()> _
    Public Function Obtener_PDF(ByVal oENPeticion As DLL_EntidadNegocio.ENPeticion, ByRef Cadena As String) As DLL_EntidadNegocio.ENRespuestaPDF
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.Obtener_PDF(oENPeticion, Cadena)

    End Function
#End Region

#Region "Servicios de registro de enviodocumentos"

    ''' <summary>
    ''' CodigoBarras, CodigoHash, ListaError and Cadena are ByRef, so whatever the logic layer
    ''' assigns to them is serialized back to the client. TipoCodigo, IdComprobanteCliente and
    ''' Otorgar are inputs only.
    ''' </summary>
    <WebMethod()> _
    Public Function Registrar(ByVal oGeneral As General, ByVal oTipoComprobante As ModGeneral.TipoDocumento, ByRef Cadena As String, _
                              ByVal TipoCodigo As Integer, ByRef CodigoBarras As Byte(), ByRef CodigoHash As String, ByRef ListaError As List(Of DLL_EntidadNegocio.ENErrorComunicacion), _
                              ByVal IdComprobanteCliente As Integer, ByVal Otorgar As String) As Boolean
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Dim strPeticion As String = ""

        Dim objAcceso As DLL_AccesoDatos.ENxmlFACT
        Dim objLn As New DLL_LogicaNegocio.LNComprobante
        ' The path is resolved from the application base directory, not the process working
        ' directory. The settings file must therefore sit in the deployed site's root.
        Dim rutaXMLBD As String = AppDomain.CurrentDomain.BaseDirectory & "ConfiguracionBD.xml"

        objAcceso = New DLL_AccesoDatos.ENxmlFACT
        objAcceso.RutaXml = rutaXMLBD

        ' A failed load replaces any text CargarClase left in Cadena with a fixed message. The
        ' method then returns False before the envelope is read or LPMetodos.Registrar is called.
        If Not DLL_AccesoDatos.ADComprobante.CargarClase(objAcceso, Cadena) Then
            Cadena = "El archivo de configuración se encuentra con datos erroneos"
            Return False
        End If
        ' If the mapping check for key M_RegistrarSoapXml fails, the envelope is not read and
        ' strPeticion stays empty. Registration still goes ahead with the bound objects.
        If objLn.ValidarRegistroMapeo("M_RegistrarSoapXml", oGeneral, Nothing) Then

            Try
                Dim XMLDocument As XmlDocument = New XmlDocument()
                ' Clearing the resolver stops the parser from fetching external DTDs or entities
                ' referenced inside the client's envelope.
                XMLDocument.XmlResolver = Nothing
                ' ASMX has already read this stream to bind the parameters. Without rewinding,
                ' Load starts at the end and throws, which leaves strPeticion empty.
                Dim xmlreceive As System.IO.Stream = System.Web.HttpContext.Current.Request.InputStream
                xmlreceive.Position = 0
                ' The body is decoded as UTF-8 whatever encoding the request declares. Disposing
                ' the StreamReader also closes the request stream, so this has to be the last read
                ' of it in the request.
                Using xmlReader As New StreamReader(xmlreceive, System.Text.Encoding.UTF8)
                    XMLDocument.Load(xmlReader)
                End Using
                ' InnerXml serializes the loaded document back into one string. That string is the
                ' raw request handed to the logic layer.
                strPeticion = XMLDocument.InnerXml

            Catch ex As Exception
                ' Read and parse errors are swallowed here. A bad capture only empties strPeticion
                ' and never stops the registration call that follows.
                strPeticion = ""
            End Try


        End If

        ' Runs whether or not the raw envelope was captured, so strPeticion may be empty.
        Return oLPMetodos.Registrar(oGeneral, oTipoComprobante, Cadena, TipoCodigo, CodigoBarras, CodigoHash, ListaError, IdComprobanteCliente, Otorgar, strPeticion, "WS")
    End Function

    ''' <summary>
    ''' Follows the same configuration and capture steps as Registrar. It differs in three ways: it
    ''' is gated by ValidarCorteResumenDiario, it uses mapping key M_RegistrarSoapRC, and it passes
    ''' the summary as the second argument instead of a General.
    ''' </summary>
    <WebMethod()> _
    Public Function RegistrarResumen(ByVal oResumen As DLL_EntidadNegocio.ENResumen, ByRef Cadena As String, ByVal IdResumenCliente As Integer) As Boolean
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Dim strPeticion As String = ""

        Dim objAcceso As DLL_AccesoDatos.ENxmlFACT
        Dim objLn As New DLL_LogicaNegocio.LNComprobante
        Dim rutaXMLBD As String = AppDomain.CurrentDomain.BaseDirectory & "ConfiguracionBD.xml"

        objAcceso = New DLL_AccesoDatos.ENxmlFACT
        objAcceso.RutaXml = rutaXMLBD

        If Not DLL_AccesoDatos.ADComprobante.CargarClase(objAcceso, Cadena) Then
            Cadena = "El archivo de configuración se encuentra con datos erroneos"
            Return False
        End If

        ' A missing RucEmpresa becomes String.Empty, so the check never receives Nothing. For
        ' example, a summary with RucEmpresa = Nothing is checked as "".
        Dim sRucEmpresa As String = If(IsNothing(oResumen.RucEmpresa), String.Empty, oResumen.RucEmpresa)
        Dim validacion As Boolean = oLPMetodos.ValidarCorteResumenDiario(sRucEmpresa)

        ' A True result disables the operation. Configuration has already been loaded by then, but
        ' envelope capture and registration are skipped and the method returns False with the
        ' deactivation message in Cadena. Only a False result lets the summary through.
        If Not validacion Then
            If objLn.ValidarRegistroMapeo("M_RegistrarSoapRC", Nothing, oResumen) Then

                Try
                    Dim XMLDocument As XmlDocument = New XmlDocument()
                    ' Same parser setup and stream rewind as in Registrar. ASMX has already
                    ' consumed this stream while binding oResumen.
                    XMLDocument.XmlResolver = Nothing
                    Dim xmlreceive As System.IO.Stream = System.Web.HttpContext.Current.Request.InputStream
                    xmlreceive.Position = 0
                    Using xmlReader As New StreamReader(xmlreceive, System.Text.Encoding.UTF8)
                        XMLDocument.Load(xmlReader)
                    End Using
                    strPeticion = XMLDocument.InnerXml

                Catch ex As Exception
                    strPeticion = ""
                End Try
            End If

            ' "WS" is passed twice, once before and once after the envelope. IdResumenCliente is
            ' ByVal, so it is an input only and is not echoed back.
            Return oLPMetodos.RegistrarResumen(oResumen, Cadena, IdResumenCliente, "WS", strPeticion, "WS")
        End If
        Cadena = "El método 'RegistrarResumen' está desactivado"
        Return False
    End Function

    <WebMethod()> _
    Public Function RecepcionarRespuestaResumen(ByVal oENPeticionRespuestaResumen As DLL_EntidadNegocio.ENPeticionRespuestaResumen, ByRef MsgError As String) As List(Of DLL_EntidadNegocio.ENRespuestaResumen)
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.RecepcionarRespuestaResumen(oENPeticionRespuestaResumen, MsgError)
    End Function

    ''' <summary>
    ''' The parameter name becomes the SOAP element name, so this operation expects "cadena" in
    ''' lower case while the others expect "Cadena". Because XML names are case-sensitive, renaming
    ''' either one changes the contract.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarComprobantesExternos(ByVal oENPeticionRpta As DLL_EntidadNegocio.ENPeticionRpta, ByRef cadena As String) As DLL_EntidadNegocio.ENRespuestaExternos
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.ConsultarComprobantesExternos(oENPeticionRpta, cadena)
    End Function

    <WebMethod()> _
    Public Function RecepcionarRespuestas(ByVal oENPeticionRpta As DLL_EntidadNegocio.ENPeticionRpta, ByRef Cadena As String) As List(Of DLL_EntidadNegocio.ENRespuesta)
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.RecepcionarRespuestas(oENPeticionRpta, Cadena)
    End Function

    ''' <summary>
    ''' Rechazo, FechaOtorgamiento, RptCDR and Rpt_Anulacion are ByRef and are returned in the
    ''' response. strError is ByVal, so anything the logic layer does with it never reaches the
    ''' client.
    ''' </summary>
    <WebMethod()> _
    Public Function Obtener_ResultadosComprobante(ByVal oENComprobante As ENComprobante, ByRef Rechazo As Boolean, ByRef FechaOtorgamiento As Date, ByRef RptCDR As String, ByRef Rpt_Anulacion As Boolean, ByVal strError As String) As Boolean
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return oLPMetodos.Obtener_ResultadosComprobante(oENComprobante, Rechazo, FechaOtorgamiento, RptCDR, Rpt_Anulacion, strError)

    End Function

    <WebMethod()> _
    Public Function RegistrarComunicacionBaja(ByVal oGeneral As General, ByRef Cadena As String, ByRef ListaError As List(Of DLL_EntidadNegocio.ENErrorComunicacion), ByVal IdCliente As Integer) As Boolean
        InicializarLog()
        ' Cadena is read here as an input before it is reused for output. Only the exact value "E"
        ' is kept, and anything else becomes "WS". For example, Cadena = "E" gives tipo = "E",
        ' while Cadena = "" or "X" gives tipo = "WS".
        Dim tipo As String = Cadena
        If String.IsNullOrEmpty(tipo) Or tipo <> "E" Then tipo = "WS" 'por defecto
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Dim objLn As New DLL_LogicaNegocio.LNComprobante
        Dim rutaXMLBD As String = AppDomain.CurrentDomain.BaseDirectory & "ConfiguracionBD.xml"
        Dim strPeticion As String = ""
        Dim objAcceso = New DLL_AccesoDatos.ENxmlFACT
        objAcceso.RutaXml = rutaXMLBD
        ' This step must follow the capture of tipo, because from here on Cadena may be
        ' overwritten, for example with the configuration error message below.
        If Not DLL_AccesoDatos.ADComprobante.CargarClase(objAcceso, Cadena) Then
            Cadena = "El archivo de configuración se encuentra con datos erroneos"
            Return False
        End If
        ' Mapping key M_RegistrarSoapCB gates envelope capture the same way as in Registrar. Both
        ' tipo and the fixed "WS" are passed on, so a caller sending "E" changes only the tipo
        ' argument.
        If objLn.ValidarRegistroMapeo("M_RegistrarSoapCB", oGeneral, Nothing) Then

            Try
                Dim XMLDocument As XmlDocument = New XmlDocument()
                XMLDocument.XmlResolver = Nothing
                Dim xmlreceive As System.IO.Stream = System.Web.HttpContext.Current.Request.InputStream
                xmlreceive.Position = 0
                Using xmlReader As New StreamReader(xmlreceive, System.Text.Encoding.UTF8)
                    XMLDocument.Load(xmlReader)
                End Using
                strPeticion = XMLDocument.InnerXml

            Catch ex As Exception
                strPeticion = ""
            End Try
        End If
        Return oLPMetodos.RegistrarComunicacionBaja(oGeneral, Cadena, ListaError, IdCliente, tipo, strPeticion, "WS")

    End Function

    <WebMethod()> _
    Public Function RegistrarAdjunto(ByVal oENComprobanteAdjuntos As DLL_EntidadNegocio.ENSRegistrarAdjunto) As DLL_EntidadNegocio.ENRRegistrarAdjunto
        InicializarLog()
        ' Everything travels in the request and response objects, with no ByRef parameters. That
        ' holds for all the operations from here through ConsultarInformacionComprobante.
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.RegistrarAdjunto(oENComprobanteAdjuntos)
    End Function

    <WebMethod()> _
    Public Function ConsultarComprobanteAdjunto(ByVal oENPeticionComprobanteAdjunto As DLL_EntidadNegocio.ENPeticionComprobanteAdjunto) As DLL_EntidadNegocio.ENRespuestaComprobanteAdjunto
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultarComprobanteAdjunto(oENPeticionComprobanteAdjunto)
    End Function

    <WebMethod()> _
    Public Function ConsultarEstadoComprobante(ByVal oENPeticionEstadoComprobante As DLL_EntidadNegocio.ENPeticionEstadoComprobante) As DLL_EntidadNegocio.ENRespuestaEstadoComprobante
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultarEstadoComprobante(oENPeticionEstadoComprobante)
    End Function

    <WebMethod()> _
    Public Function ConsultarAdjunto(ByVal oENPeticionAdjunto As DLL_EntidadNegocio.ENPeticionAdjunto) As DLL_EntidadNegocio.ENRespuestaAdjunto
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultarAdjunto(oENPeticionAdjunto)
    End Function

    <WebMethod()> _
    Public Function RegistrarOtorgamiento(ByVal oENPeticionOtorgamiento As DLL_EntidadNegocio.ENPeticionOtorgamiento) As DLL_EntidadNegocio.ENRespuestaOtorgamiento
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        ' Unlike Registrar, this goes straight to LPMetodos with no configuration load, mapping
        ' check or envelope capture.
        Return _oLPMetodos.RegistrarOtorgamiento(oENPeticionOtorgamiento)
    End Function

    <WebMethod()> _
    Public Function ConfirmarEstadoComprobante(ByVal oENPeticionConfirmacion As DLL_EntidadNegocio.ENPeticionConfirmacion) As DLL_EntidadNegocio.ENRespuestaConfirmacion
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConfirmarEstadoComprobante(oENPeticionConfirmacion)
    End Function

    <WebMethod()> _
    Public Function ConsultarInformacionComprobante(ByVal oENPeticion As DLL_EntidadNegocio.ENPeticionInformacionComprobante) As DLL_EntidadNegocio.ENRespuestaInformacionComprobante
        InicializarLog()
        Dim oLPMetodos As New DLL_LogicaProceso.LPMetodos
        ' Pass-through with the same shape as the operations above. The request and response types
        ' are specific to this operation.
        Return oLPMetodos.ConsultarInformacionComprobante(oENPeticion)
    End Function

#End Region

#Region "Consulta de Comprobantes"

    <WebMethod()> _
    Public Function ConsultarComprobanteIndividual(ByVal oENconsulta As DLL_EntidadNegocio.ENComprobanteConsulta, ByRef Cadena As String) As DLL_EntidadNegocio.ENRespuesta
        ' Unlike the other operations in this region, this one also returns Cadena as a ByRef
        ' output next to the response object.
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultarComprobanteIndividual(oENconsulta, Cadena)

    End Function

    <WebMethod()> _
    Public Function ConsultarComprobanteResumen(ByVal enConsultarResumen As DLL_EntidadNegocio.ENConsultaComprobante) As DLL_EntidadNegocio.ENRespuestaComprobanteResumen
        ' ConsultarComprobanteResumen, ConsultaDetalleEstadosComprobante and
        ' ConsultaEstadoCorreoComprobante all take ENConsultaComprobante, so a change to that type
        ' alters all three SOAP operations.
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultarComprobanteResumen(enConsultarResumen)
    End Function

    <WebMethod()> _
    Public Function ConsultaDetalleEstadosComprobante(ByVal enConsultaIndividual As DLL_EntidadNegocio.ENConsultaComprobante) As DLL_EntidadNegocio.ENRespuestaDetalleEstadoComprobante
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultaDetalleEstadosComprobante(enConsultaIndividual)
    End Function

    <WebMethod()> _
    Public Function ConfirmaEstadoCorreo(ByVal enConfirmaEstadoCorreo As DLL_EntidadNegocio.ENConfirmaEstadoCorreo) As DLL_EntidadNegocio.ENRespuestaConfirmaEstadoCorreo
        ' ConfirmaEstadoCorreo and ConsultaEstadoCorreo differ by one letter and take different
        ' request types. A client calling the wrong one gets a binding fault rather than a result.
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConfirmaEstadoCorreo(enConfirmaEstadoCorreo)

    End Function

    <WebMethod()> _
    Public Function ConsultaEstadoCorreo(ByVal enConsultaEstadoCorreo As DLL_EntidadNegocio.ENConsultaEstadoCorreo) As DLL_EntidadNegocio.ENRespuestaEstadoCorreo
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos

        Return _oLPMetodos.ConsultaEstadoCorreo(enConsultaEstadoCorreo)

    End Function

    <WebMethod()> _
    Public Function ReenviarCorreo(ByVal enEntradaCorreoReenvio As DLL_EntidadNegocio.ENEntradaReenvio) As DLL_EntidadNegocio.ENSalidaReenvio
        ' Pass-through. The ENEntradaReenvio request and ENSalidaReenvio response are used by no
        ' other operation here.
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ReenviarCorreo(enEntradaCorreoReenvio)
    End Function

    <WebMethod()> _
    Public Function ConsultaEstadoCorreoComprobante(ByVal enEntradaCorreoReenvio As DLL_EntidadNegocio.ENConsultaComprobante) As DLL_EntidadNegocio.ENRespuestaEstadoCorreoComprobante
        ' The parameter is named enEntradaCorreoReenvio but is typed ENConsultaComprobante. Its
        ' name is the SOAP element clients send, so renaming it changes the message.
        InicializarLog()
        Dim _oLPMetodos As New DLL_LogicaProceso.LPMetodos
        Return _oLPMetodos.ConsultaEstadoCorreoComprobante(enEntradaCorreoReenvio)
    End Function

#End Region

End Class
