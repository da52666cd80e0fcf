#!/usr/bin/env python3
"""Stand-in for the licence web service (SOAP 1.1, namespace http://telvenex.com, ValidateLicense(contractId)
returning a DataTable). It always refuses: the table it returns has no rows, so no key passes."""
import argparse, http.server

ACTION = 'http://telvenex.com/ValidateLicense'
REPLY = '''<?xml version="1.0" encoding="utf-8"?>
<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
<soap:Body><ValidateLicenseResponse xmlns="http://telvenex.com"><ValidateLicenseResult>
<xs:schema id="NewDataSet" xmlns="" xmlns:xs="http://www.w3.org/2001/XMLSchema" xmlns:msdata="urn:schemas-microsoft-com:xml-msdata">
<xs:element name="NewDataSet" msdata:IsDataSet="true" msdata:MainDataTable="LICENSES" msdata:UseCurrentLocale="true">
<xs:complexType><xs:choice minOccurs="0" maxOccurs="unbounded"><xs:element name="LICENSES"><xs:complexType><xs:sequence>
<xs:element name="CUSTOMER_ID" type="xs:string" minOccurs="0" />
<xs:element name="COMMENTS" type="xs:string" minOccurs="0" />
</xs:sequence></xs:complexType></xs:element></xs:choice></xs:complexType></xs:element></xs:schema>
<diffgr:diffgram xmlns:msdata="urn:schemas-microsoft-com:xml-msdata" xmlns:diffgr="urn:schemas-microsoft-com:xml-diffgram-v1" />
</ValidateLicenseResult></ValidateLicenseResponse></soap:Body></soap:Envelope>'''
FAULT = '''<?xml version="1.0" encoding="utf-8"?>
<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/"><soap:Body><soap:Fault>
<faultcode>soap:Client</faultcode><faultstring>Unknown SOAPAction %s</faultstring></soap:Fault></soap:Body></soap:Envelope>'''


class Handler(http.server.BaseHTTPRequestHandler):
    def do_POST(self):
        self.rfile.read(int(self.headers.get('Content-Length') or 0))
        action = (self.headers.get('SOAPAction') or '').strip('"')
        body = (REPLY if action == ACTION else FAULT % action.replace('<', '&lt;')).encode('utf-8')
        self.send_response(200 if action == ACTION else 500)
        self.send_header('Content-Type', 'text/xml; charset=utf-8')
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)


def main():
    p = argparse.ArgumentParser(description='licence web service stand-in (always refuses)')
    p.add_argument('--host', default='127.0.0.1')
    p.add_argument('--port', type=int, default=8731)
    a = p.parse_args()
    print('licence stand-in on http://%s:%d/ValidateLicenseSvc.asmx' % (a.host, a.port), flush=True)
    http.server.ThreadingHTTPServer((a.host, a.port), Handler).serve_forever()


if __name__ == '__main__':
    main()
