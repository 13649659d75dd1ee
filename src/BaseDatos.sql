-- Schema of eReceptor_WS (PostgreSQL). estado, mensajerespuesta, cdr (base64 ZIP of SUNAT's CDR),
-- ticket and estadocorreo are written by the platform's sending service, not by this program.
CREATE TABLE comprobante (
    id serial PRIMARY KEY,
    ruc text NOT NULL, tipocomprobante text NOT NULL, serie text NOT NULL, numero text NOT NULL,
    fechaemision date, moneda text, total numeric(14, 2),
    idcomprobantecliente integer, otorgar text, origen text, usuario text,
    xml text, codigohash text, peticion text,
    estado text NOT NULL DEFAULT 'REGISTRADO', mensajerespuesta text, cdr text, fecharespuesta timestamp,
    respuestaconfirmada boolean NOT NULL DEFAULT false, fechaotorgamiento timestamp,
    correo text, estadocorreo text, correoconfirmado boolean NOT NULL DEFAULT false,
    fecharegistro timestamp NOT NULL DEFAULT now(),
    UNIQUE (ruc, tipocomprobante, serie, numero)
);

-- One row for each state a document goes through.
CREATE TABLE comprobanteestado (
    id serial PRIMARY KEY,
    idcomprobante integer NOT NULL REFERENCES comprobante,
    estado text NOT NULL,
    fecha timestamp NOT NULL DEFAULT now()
);

CREATE FUNCTION fn_comprobanteestado() RETURNS trigger AS $$
BEGIN
    INSERT INTO comprobanteestado (idcomprobante, estado) VALUES (NEW.id, NEW.estado);
    RETURN NEW;
END $$ LANGUAGE plpgsql;

CREATE TRIGGER tr_comprobante_registro AFTER INSERT ON comprobante
    FOR EACH ROW EXECUTE FUNCTION fn_comprobanteestado();
CREATE TRIGGER tr_comprobante_estado AFTER UPDATE OF estado ON comprobante
    FOR EACH ROW WHEN (OLD.estado IS DISTINCT FROM NEW.estado) EXECUTE FUNCTION fn_comprobanteestado();

-- Daily summaries (tipo RC) and void notices (tipo RA), with their lines.
CREATE TABLE resumen (
    id serial PRIMARY KEY,
    identificador text NOT NULL, ruc text NOT NULL, tipo text NOT NULL,
    fechaemision date, fechageneracion timestamp NOT NULL DEFAULT now(),
    idcliente integer, origen text, usuario text, peticion text, xml text,
    estado text NOT NULL DEFAULT 'REGISTRADO', ticket text, mensajerespuesta text, cdr text,
    respuestaconfirmada boolean NOT NULL DEFAULT false,
    UNIQUE (ruc, identificador)
);

CREATE TABLE resumendetalle (
    id serial PRIMARY KEY,
    idresumen integer NOT NULL REFERENCES resumen,
    tipo text, serie text, numero text, motivo text
);

CREATE TABLE tipocambio (fecha date, moneda text, valor numeric(14, 6) NOT NULL, PRIMARY KEY (fecha, moneda));

CREATE TABLE adjunto (
    id serial PRIMARY KEY,
    idcomprobante integer NOT NULL REFERENCES comprobante,
    nombrearchivo text, archivo bytea,
    fecharegistro timestamp NOT NULL DEFAULT now()
);

-- Companies whose raw SOAP request is kept for a mapping code (M_RegistrarSoapXml, M_RegistrarSoapRC, M_RegistrarSoapCB).
CREATE TABLE mapeo (codigo text, ruc text, PRIMARY KEY (codigo, ruc));

CREATE TABLE empresa (ruc text PRIMARY KEY, corteresumendiario boolean NOT NULL DEFAULT false);
