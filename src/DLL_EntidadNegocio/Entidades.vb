Namespace DLL_EntidadNegocio

#Region "Peticiones"

    ''' <summary>Names one document: issuer, type, series and number.</summary>
    Public Class ENPeticion
        Public Ruc, TipoComprobante, Serie, Numero As String
    End Class

    ''' <summary>
    ''' These empty subclasses only give each web method its own request type. Each one is keyed by
    ''' the four inherited fields, and Responder passes them to Clave as they are.
    ''' </summary>
    Public Class ENPeticionEstadoComprobante : Inherits ENPeticion : End Class
    Public Class ENPeticionConfirmacion : Inherits ENPeticion : End Class
    Public Class ENPeticionInformacionComprobante : Inherits ENPeticion : End Class
    Public Class ENPeticionComprobanteAdjunto : Inherits ENPeticion : End Class
    Public Class ENComprobanteConsulta : Inherits ENPeticion : End Class
    Public Class ENConsultaComprobante : Inherits ENPeticion : End Class
    Public Class ENConfirmaEstadoCorreo : Inherits ENPeticion : End Class

    Public Class ENPeticionOtorgamiento : Inherits ENPeticion
        Public FechaOtorgamiento As Date
    End Class

    Public Class ENEntradaReenvio : Inherits ENPeticion
        Public Correo As String
    End Class

    Public Class ENSRegistrarAdjunto : Inherits ENPeticion
        Public NombreArchivo As String
        Public Archivo As Byte()
    End Class

    ''' <summary>
    ''' ENPeticionAdjunto has no key fields, so ConsultarAdjunto supplies its own values.
    ''' Responder's RUC check then tests the id's text, and an id of 0 becomes "0", which passes
    ''' that check.
    ''' </summary>
    Public Class ENPeticionAdjunto
        Public IdAdjunto As Integer
    End Class

    Public Class ENPeticionRpta
        Public Ruc As String
    End Class

    Public Class ENPeticionRespuestaResumen : Inherits ENPeticionRpta : End Class
    Public Class ENConsultaEstadoCorreo : Inherits ENPeticionRpta : End Class

    Public Class ENEnvioTipoCambio
        Public Fecha As Date
        Public Moneda As String
        Public Valor As Decimal
    End Class

    Public Class ENResumen
        Public RucEmpresa As String
        Public FechaEmision As Date
        ''' <summary>
        ''' Detalle starts empty rather than Nothing. ValidarResumen rejects a summary that still
        ''' has no items.
        ''' </summary>
        Public Detalle As New List(Of ENResumenDetalle)
    End Class

    Public Class ENResumenDetalle
        Public TipoComprobante, Serie, Numero As String
    End Class

    ''' <summary>
    ''' LNComprobante uses codes 1001 to 1005 for a comprobante and 2001 to 2004 for a void notice.
    ''' </summary>
    Public Class ENErrorComunicacion
        Public Codigo, Descripcion As String
    End Class

#End Region

#Region "Respuestas"

    ''' <summary>Codigo is "0" when the job succeeded; Mensaje says what happened.</summary>
    Public Class ENRespuestaBase
        ''' <summary>
        ''' Responder creates every response with New T, so each response type must derive from
        ''' ENRespuestaBase and have a parameterless constructor.
        ''' </summary>
        Public Codigo, Mensaje As String
    End Class

    Public Class ENRConsultarXMLComprobante : Inherits ENRespuestaBase
        ''' <summary>
        ''' Mapear fills XML from the xml column of comprobante, because field names are matched
        ''' without regard to case.
        ''' </summary>
        Public XML As String
    End Class

    Public Class ENRespuestaXML : Inherits ENRConsultarXMLComprobante : End Class

    Public Class ENRespuestaPDF : Inherits ENRespuestaBase
        ''' <summary>
        ''' PDF matches no column, so Obtener_PDF builds it from the row with GenerarPDF.
        ''' </summary>
        Public PDF As Byte()
    End Class

    Public Class ENRespuestaEstadoComprobante : Inherits ENRespuestaBase
        Public Estado As String
    End Class

    Public Class ENRespuestaInformacionComprobante : Inherits ENRespuestaEstadoComprobante
        ''' <summary>
        ''' FechaEmision, Total and CodigoHash are filled from the fechaemision, total and
        ''' codigohash columns of the same SELECT *.
        ''' </summary>
        Public FechaEmision As Date
        Public Total As Decimal
        Public CodigoHash As String
    End Class

    ''' <summary>
    ''' ENRespuesta adds the key fields to Estado, MensajeRespuesta and CDR. That lets one
    ''' comprobante row fill both the document's identity and its answer, and Listar builds one
    ''' ENRespuesta per row.
    ''' </summary>
    Public Class ENRespuesta : Inherits ConsultarRespuestaComprobante.ENRConsultarRespuestaComprobante
        Public Ruc, TipoComprobante, Serie, Numero As String
    End Class

    Public Class ENRespuestaExternos : Inherits ENRespuestaBase
        Public Comprobantes As New List(Of ENRespuesta)
    End Class

    Public Class ENRespuestaResumen : Inherits ConsultarRespuestaResumen.ENRConsultarRespuestaResumen
        Public Identificador As String
    End Class

    ''' <summary>
    ''' Filled from r.identificador, r.estado and r.ticket of the latest RC summary that lists the
    ''' document.
    ''' </summary>
    Public Class ENRespuestaComprobanteResumen : Inherits ENRespuestaEstadoComprobante
        Public Identificador, Ticket As String
    End Class

    Public Class ENRespuestaDetalleEstadoComprobante : Inherits ENRespuestaBase
        Public Estados As New List(Of ENEstadoComprobante)
    End Class

    Public Class ENEstadoComprobante
        Public Estado As String
        Public Fecha As Date
    End Class

    ''' <summary>
    ''' IdAdjunto is filled through the alias idadjunto, which both the INSERT's RETURNING clause
    ''' and the attachment SELECTs use.
    ''' </summary>
    Public Class ENRRegistrarAdjunto : Inherits ENRespuestaBase
        Public IdAdjunto As Integer
    End Class

    ''' <summary>
    ''' In ConsultarComprobanteAdjunto the archivo column is not selected, so Archivo stays Nothing
    ''' in each list entry.
    ''' </summary>
    Public Class ENRespuestaAdjunto : Inherits ENRRegistrarAdjunto
        Public NombreArchivo As String
        Public Archivo As Byte()
    End Class

    Public Class ENRespuestaComprobanteAdjunto : Inherits ENRespuestaBase
        Public Adjuntos As New List(Of ENRespuestaAdjunto)
    End Class

    Public Class ENRespuestaEstadoCorreoComprobante : Inherits ENRespuestaBase
        Public Correo, EstadoCorreo As String
    End Class

    ''' <summary>
    ''' ConsultaEstadoCorreo builds one ENEstadoCorreo per comprobante row: its key fields plus
    ''' Correo and EstadoCorreo.
    ''' </summary>
    Public Class ENEstadoCorreo : Inherits ENPeticion
        Public Correo, EstadoCorreo As String
    End Class

    Public Class ENRespuestaEstadoCorreo : Inherits ENRespuestaBase
        Public Comprobantes As New List(Of ENEstadoCorreo)
    End Class

    ''' <summary>
    ''' These responses carry only Codigo and Mensaje. The row returned by RETURNING c.id matches no
    ''' field and only shows that the key found a document.
    ''' </summary>
    Public Class ENRespuestaOtorgamiento : Inherits ENRespuestaBase : End Class
    Public Class ENRespuestaConfirmacion : Inherits ENRespuestaBase : End Class
    Public Class ENRespuestaConfirmaEstadoCorreo : Inherits ENRespuestaBase : End Class
    Public Class ENSalidaReenvio : Inherits ENRespuestaBase : End Class

#End Region

End Namespace

Namespace DLL_EntidadNegocio.ConsultarXML
    Public Class ENSConsultarXMLComprobante : Inherits ENPeticion : End Class
End Namespace

Namespace DLL_EntidadNegocio.ConsultarRespuestaComprobante
    Public Class ENSConsultarRespuestaComprobante : Inherits ENPeticion : End Class

    Public Class ENRConsultarRespuestaComprobante : Inherits ENRespuestaBase
        ''' <summary>
        ''' CDR holds the XML that Mapear unzips from the stored cdr column, not the stored column
        ''' as it is.
        ''' </summary>
        Public Estado, MensajeRespuesta, CDR As String
    End Class
End Namespace

Namespace DLL_EntidadNegocio.ConfirmarRespuestaComprobante
    Public Class ENSConfirmarRespuestaComprobante : Inherits ENPeticion : End Class
    Public Class ENRConfirmarRespuestaComprobante : Inherits ENRespuestaBase : End Class
End Namespace

Namespace DLL_EntidadNegocio.ConsultarRespuestaResumen
    Public Class ENSConsultarRespuestaResumen : Inherits ENPeticionRpta
        Public Identificador As String
    End Class

    Public Class ENRConsultarRespuestaResumen : Inherits ENRespuestaBase
        Public Estado, Ticket, MensajeRespuesta, CDR As String
    End Class
End Namespace

Namespace DLL_EntidadNegocio.ConfirmarRespuestaResumen
    ''' <summary>
    ''' Inheriting the query request lets ConfirmarRespuestaResumen read the same Ruc and
    ''' Identificador pair.
    ''' </summary>
    Public Class ENSConfirmarRespuestaResumen : Inherits ConsultarRespuestaResumen.ENSConsultarRespuestaResumen : End Class
    Public Class ENRConfirmarRespuestaResumen : Inherits ENRespuestaBase : End Class
End Namespace
