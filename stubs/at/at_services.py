#!/usr/bin/python3
"""STAND-IN for the Portuguese tax authority's SOAP services (their servers cannot be had here).

  at_services.py certs HOST DIR   makes a test CA, a server certificate for HOST, the client
                                  certificate DIR/client/SaftPtCertificateTest.pfx, the header
                                  key's certificate DIR/client/SaftPtPublicKey.cer and an expired
                                  client certificate in DIR/expired/
  at_services.py serve DIR USERS  serves HTTPS on 127.0.0.1, requiring a client certificate of
                                  the CA: series communication on ports 722 and 422
                                  (/SeriesWSService), transport documents on 701 and 401
                                  (/sgdtws/documentosTransporte)

Each request's security header is decrypted (the RSA-encrypted key in Nonce with the header key,
then Password and Created with AES-128-ECB) and checked against USERS (lines user:password) and
the clock, and the operation is matched against the SOAPAction header; a failure is answered
with a SOAP fault. Series are kept in DIR/series.json, transport documents in DIR/documents.json.
"""
import base64
import datetime
import hashlib
import http.server
import ipaddress
import json
import os
import socketserver
import ssl
import sys
import threading
import xml.etree.ElementTree as ET
from xml.sax.saxutils import escape

from cryptography import x509
from cryptography.hazmat.primitives import hashes, serialization
from cryptography.hazmat.primitives.asymmetric import padding, rsa
from cryptography.hazmat.primitives.ciphers import Cipher, algorithms, modes
from cryptography.hazmat.primitives.serialization import pkcs12
from cryptography.x509.oid import NameOID

CERT_PASSWORD = b"YOUR_TEST_CERTIFICATE_PASSWORD"  # the password SaftPt sets in test mode
SERIES_PORTS = (722, 422)
DOCUMENTS_PORTS = (701, 401)
DOCUMENTS_ACTION = "https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/"
LOCK = threading.Lock()


# --- certificates ----------------------------------------------------------------------------
def _name(cn):
    return x509.Name([x509.NameAttribute(NameOID.COMMON_NAME, cn)])


def _cert(subject, key, issuer, issuer_key, days_from, days_to, ca=False, san=None):
    now = datetime.datetime.utcnow()
    b = (x509.CertificateBuilder().subject_name(_name(subject)).issuer_name(_name(issuer))
         .public_key(key.public_key()).serial_number(x509.random_serial_number())
         .not_valid_before(now + datetime.timedelta(days=days_from))
         .not_valid_after(now + datetime.timedelta(days=days_to))
         .add_extension(x509.BasicConstraints(ca=ca, path_length=None), critical=True))
    if san:
        b = b.add_extension(x509.SubjectAlternativeName(san), critical=False)
    return b.sign(issuer_key, hashes.SHA256())


def _key():
    return rsa.generate_private_key(public_exponent=65537, key_size=2048)


def _pem(path, data):
    with open(path, "wb") as f:
        f.write(data)


def _pfx(path, key, cert, ca):
    enc = (serialization.PrivateFormat.PKCS12.encryption_builder()
           .key_cert_algorithm(pkcs12.PBES.PBESv1SHA1And3KeyTripleDESCBC)
           .hmac_hash(hashes.SHA1()).build(CERT_PASSWORD))
    _pem(path, pkcs12.serialize_key_and_certificates(b"client", key, cert, [ca], enc))


def make_certs(host, out):
    for d in ("client", "expired"):
        os.makedirs(os.path.join(out, d), exist_ok=True)
    ca_key = _key()
    # a name of its own each time: Mono's cert-sync files a CA by its name's hash and drops the
    # one it has just added when an older CA of the same name was trusted before
    ca_name = "AT stand-in CA " + datetime.datetime.utcnow().strftime("%Y%m%d%H%M%S%f")
    ca = _cert(ca_name, ca_key, ca_name, ca_key, -1, 3650, ca=True)
    _pem(os.path.join(out, "ca.crt"), ca.public_bytes(serialization.Encoding.PEM))
    srv_key = _key()
    srv = _cert(host, srv_key, ca_name, ca_key, -1, 1825,
                san=[x509.DNSName(host), x509.DNSName("localhost"), x509.IPAddress(ipaddress.ip_address("127.0.0.1"))])
    _pem(os.path.join(out, "server.crt"), srv.public_bytes(serialization.Encoding.PEM))
    _pem(os.path.join(out, "server.key"), srv_key.private_bytes(serialization.Encoding.PEM, serialization.PrivateFormat.PKCS8, serialization.NoEncryption()))
    cli_key = _key()
    _pfx(os.path.join(out, "client", "SaftPtCertificateTest.pfx"), cli_key,
         _cert("599999993 test client", cli_key, ca_name, ca_key, -1, 1825), ca)
    _pfx(os.path.join(out, "expired", "SaftPtCertificateTest.pfx"), cli_key,
         _cert("599999993 expired client", cli_key, ca_name, ca_key, -400, -10), ca)
    hdr_key = _key()
    hdr = _cert("AT stand-in header key", hdr_key, "AT stand-in header key", hdr_key, -1, 1825)
    _pem(os.path.join(out, "client", "SaftPtPublicKey.cer"), hdr.public_bytes(serialization.Encoding.DER))
    _pem(os.path.join(out, "header.key"), hdr_key.private_bytes(serialization.Encoding.PEM, serialization.PrivateFormat.PKCS8, serialization.NoEncryption()))


# --- SOAP --------------------------------------------------------------------------------------
class Fault(Exception):
    pass


def local(tag):
    return tag.rsplit("}", 1)[-1]


def child(elem, name):
    for c in elem:
        if local(c.tag) == name:
            return c
    return None


def text(elem, path):
    for name in path.split("/"):
        elem = child(elem, name) if elem is not None else None
    return (elem.text or "").strip() if elem is not None else ""


def envelope(body):
    return ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
            '<soap:Body>%s</soap:Body></soap:Envelope>' % body).encode("utf-8")


def elements(pairs):
    return "".join("<%s>%s</%s>" % (k, escape(str(v)), k) for k, v in pairs if v not in (None, ""))


def aes_decrypt(key, b64):
    d = Cipher(algorithms.AES(key), modes.ECB()).decryptor()
    raw = d.update(base64.b64decode(b64)) + d.finalize()
    return raw[:-raw[-1]].decode("utf-8")


def authenticate(header, users, header_key):
    token = None
    for e in header.iter() if header is not None else ():
        if local(e.tag) == "UsernameToken":
            token = e
    if token is None:
        raise Fault("Cabeçalho de segurança em falta")
    user = text(token, "Username")
    try:
        key = header_key.decrypt(base64.b64decode(text(token, "Nonce")), padding.PKCS1v15())
        password = aes_decrypt(key, text(token, "Password"))
        created = datetime.datetime.strptime(aes_decrypt(key, text(token, "Created")), "%Y-%m-%dT%H:%M:%S.%fZ")
    except Exception as e:
        raise Fault("Cabeçalho de segurança inválido: %s" % e)
    if user not in users:
        raise Fault("Utilizador desconhecido: %s" % user)
    if users[user] != password:
        raise Fault("Senha errada para o utilizador %s" % user)
    if abs((datetime.datetime.utcnow() - created).total_seconds()) > 300:
        raise Fault("Created fora do intervalo permitido: %s" % created.isoformat())
    return user


# --- series communication ----------------------------------------------------------------------
SERIES_FIELDS = ["serie", "tipoSerie", "classeDoc", "tipoDoc", "numInicialSeq", "numFinalSeq", "dataInicioPrevUtiliz",
                 "seqUltimoDocEmitido", "meioProcessamento", "numCertSWFatur", "codValidacaoSerie", "dataRegisto",
                 "estado", "motivoEstado", "justificacao", "dataEstado", "nifComunicou"]


def load(path):
    if not os.path.exists(path):
        return []
    with open(path, encoding="utf-8") as f:
        return json.load(f)


def save(path, data):
    with open(path, "w", encoding="utf-8") as f:
        json.dump(data, f, ensure_ascii=False, indent=1)


def series_info(s):
    return "<infoSerie>%s</infoSerie>" % elements((k, s.get(k)) for k in SERIES_FIELDS)


def result(code, message):
    return "<infoResultOper>%s</infoResultOper>" % elements([("codResultOper", code), ("msgResultOper", message)])


def series_operation(op, req, user, store):
    series = load(store)
    now = datetime.datetime.now()
    get = lambda name: text(req, name)
    if op == "consultarSeries":
        found = [s for s in series
                 if all(not get(k) or s.get(k) == get(k) for k in ("serie", "tipoSerie", "classeDoc", "tipoDoc", "codValidacaoSerie", "estado", "meioProcessamento"))
                 and (not get("dataRegistoDe") or s["dataRegisto"] >= get("dataRegistoDe")[:10])
                 and (not get("dataRegistoAte") or s["dataRegisto"] <= get("dataRegistoAte")[:10])]
        return "".join(series_info(s) for s in found) + result(0, "%d série(s) encontrada(s)" % len(found))
    if op == "registarSerie":
        for name in ("serie", "tipoSerie", "classeDoc", "tipoDoc", "numInicialSeq", "dataInicioPrevUtiliz", "meioProcessamento"):
            if not get(name):
                return result(4004, "Campo obrigatório em falta: %s" % name)
        if any(s["serie"] == get("serie") and s["classeDoc"] == get("classeDoc") and s["tipoDoc"] == get("tipoDoc") for s in series):
            return result(4001, "A série %s já está registada" % get("serie"))
        seed = "|".join([user, get("serie"), get("classeDoc"), get("tipoDoc"), now.isoformat()])
        s = {k: get(k) for k in ("serie", "tipoSerie", "classeDoc", "tipoDoc", "numInicialSeq", "meioProcessamento", "numCertSWFatur")}
        s.update(dataInicioPrevUtiliz=get("dataInicioPrevUtiliz")[:10], dataRegisto=now.date().isoformat(), estado="A",
                 codValidacaoSerie=base64.b32encode(hashlib.sha256(seed.encode()).digest()).decode()[:8],
                 nifComunicou=user.split("/")[0], dataEstado=now.strftime("%Y-%m-%dT%H:%M:%S"))
        series.append(s)
        save(store, series)
        return series_info(s) + result(0, "Série registada com sucesso")
    # finalizarSerie and anularSerie change the state of an active series
    match = [s for s in series if all(s.get(k) == get(k) for k in ("serie", "classeDoc", "tipoDoc", "codValidacaoSerie"))]
    if not match:
        return result(4002, "Série não encontrada: %s" % get("serie"))
    s = match[0]
    if s["estado"] != "A":
        return result(4003, "A série %s não está ativa (estado %s)" % (s["serie"], s["estado"]))
    if op == "finalizarSerie":
        s.update(estado="F", seqUltimoDocEmitido=get("seqUltimoDocEmitido"), justificacao=get("justificacao"))
        message = "Série finalizada com sucesso"
    else:
        if get("declaracaoNaoEmissao") != "true":
            return result(4005, "Para anular a série é necessário declarar a não emissão de documentos")
        s.update(estado="N", motivoEstado=get("motivo"))
        message = "Série anulada com sucesso"
    s["dataEstado"] = now.strftime("%Y-%m-%dT%H:%M:%S")
    save(store, series)
    return series_info(s) + result(0, message)


# --- transport documents -----------------------------------------------------------------------
REQUIRED = ["TaxRegistrationNumber", "CompanyName", "CompanyAddress/Addressdetail", "CompanyAddress/City",
            "CompanyAddress/PostalCode", "DocumentNumber", "MovementStatus", "MovementDate", "MovementType",
            "AddressFrom/Addressdetail", "AddressFrom/City", "AddressFrom/PostalCode", "MovementStartTime",
            "Line/ProductDescription", "Line/Quantity", "Line/UnitOfMeasure"]


def transport_document(doc, store):
    # The reply element takes the namespace of the request element: the documents' namespace,
    # or none, as Mono's WCF client writes and expects it.
    ns = doc.tag[1:].split("}")[0] if doc.tag.startswith("{") else ""
    missing = [f for f in REQUIRED if not text(doc, f) or text(doc, f).startswith("0001-01-01")]
    if not text(doc, "CustomerTaxID") and not text(doc, "SupplierTaxID"):
        missing.append("CustomerTaxID/SupplierTaxID")
    number = text(doc, "DocumentNumber")
    status = None
    if missing:
        status = (-100, "Campo(s) obrigatório(s) em falta: %s" % ", ".join(missing))
    else:
        docs = load(store)
        if any(d["TaxRegistrationNumber"] == text(doc, "TaxRegistrationNumber") and d["DocumentNumber"] == number for d in docs):
            status = (-101, "Documento já comunicado: %s" % number)
    pairs = [("DocumentNumber", number)]
    if status is None:
        code_id = str(100000000 + len(docs) + 1)
        docs.append({"TaxRegistrationNumber": text(doc, "TaxRegistrationNumber"), "DocumentNumber": number, "ATDocCodeID": code_id})
        save(store, docs)
        status = (0, "Documento registado com sucesso")
        pairs.append(("ATDocCodeID", code_id))
    body = "<ResponseStatus>%s</ResponseStatus>%s" % (elements([("ReturnCode", status[0]), ("ReturnMessage", status[1])]), elements(pairs))
    if ns:
        return '<ns:envioDocumentoTransporteResponseElem xmlns:ns="%s">%s</ns:envioDocumentoTransporteResponseElem>' % (ns, body)
    return '<envioDocumentoTransporteResponseElem>%s</envioDocumentoTransporteResponseElem>' % body


# --- server --------------------------------------------------------------------------------------
class Handler(http.server.BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        port = self.server.server_address[1]
        data = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            env = ET.fromstring(data)
            header, body = child(env, "Header"), child(env, "Body")
            user = authenticate(header, self.server.users, self.server.header_key)
            op = body[0]
            action = self.headers.get("SOAPAction", "").strip('"')  # the operation is chosen by its action
            with LOCK:
                if port in SERIES_PORTS and self.path == "/SeriesWSService" and local(op.tag) in ("registarSerie", "finalizarSerie", "consultarSeries", "anularSerie") and action == "http://at.gov.pt/SeriesWS/%sRequest" % local(op.tag):
                    name = local(op.tag)
                    reply = '<ns2:%sResponse xmlns:ns2="http://at.gov.pt/"><%sResp>%s</%sResp></ns2:%sResponse>' % (
                        name, name, series_operation(name, op, user, os.path.join(self.server.dir, "series.json")), name, name)
                elif port in DOCUMENTS_PORTS and self.path == "/sgdtws/documentosTransporte" and local(op.tag) == "envioDocumentoTransporteRequestElem" and action == DOCUMENTS_ACTION:
                    reply = transport_document(op, os.path.join(self.server.dir, "documents.json"))
                else:
                    raise Fault("Operação desconhecida %s (acção %r) em %s:%d" % (local(op.tag), action, self.path, port))
            self.send(200, envelope(reply))
        except Fault as f:
            self.send(500, envelope("<soap:Fault><faultcode>soap:Client</faultcode><faultstring>%s</faultstring></soap:Fault>" % escape(str(f))))
        except Exception as e:
            self.send(500, envelope("<soap:Fault><faultcode>soap:Server</faultcode><faultstring>%s</faultstring></soap:Fault>" % escape(repr(e))))

    def send(self, status, payload):
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(payload)))
        self.send_header("Connection", "close")
        self.end_headers()
        self.close_connection = True
        self.wfile.write(payload)

    def log_message(self, fmt, *args):
        sys.stderr.write("%s %s\n" % (self.server.server_address[1], fmt % args))


class Server(socketserver.ThreadingMixIn, http.server.HTTPServer):
    """Each connection's TLS handshake runs in its own thread, so a slow client blocks no other."""
    daemon_threads = True

    def finish_request(self, request, client_address):
        request.settimeout(30)
        super().finish_request(self.context.wrap_socket(request, server_side=True), client_address)


def serve(out, users_file):
    with open(users_file, encoding="utf-8") as f:
        users = dict(line.strip().split(":", 1) for line in f if ":" in line)
    with open(os.path.join(out, "header.key"), "rb") as f:
        header_key = serialization.load_pem_private_key(f.read(), None)
    ctx = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    ctx.load_cert_chain(os.path.join(out, "server.crt"), os.path.join(out, "server.key"))
    ctx.load_verify_locations(os.path.join(out, "ca.crt"))
    ctx.verify_mode = ssl.CERT_REQUIRED
    servers = []
    for port in SERIES_PORTS + DOCUMENTS_PORTS:
        s = Server(("127.0.0.1", port), Handler)
        s.context, s.users, s.header_key, s.dir = ctx, users, header_key, out
        servers.append(s)
        threading.Thread(target=s.serve_forever, daemon=True).start()
    print("serving on ports %s" % ", ".join(str(p) for p in SERIES_PORTS + DOCUMENTS_PORTS), flush=True)
    threading.Event().wait()


if __name__ == "__main__":
    if len(sys.argv) == 4 and sys.argv[1] == "certs":
        make_certs(sys.argv[2], sys.argv[3])
    elif len(sys.argv) == 4 and sys.argv[1] == "serve":
        serve(sys.argv[2], sys.argv[3])
    else:
        sys.exit(__doc__)
