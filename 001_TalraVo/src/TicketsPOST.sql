-- Local database of TicketsPOST: the tax authority's payment-form catalogue, the mapping of the
-- point of sale's payment PLUs to it, and what was sent (envios) and invoiced (folios).
CREATE TABLE c_FormaPago (c_FormaPago TEXT PRIMARY KEY, descripcion TEXT NOT NULL);
INSERT INTO c_FormaPago (c_FormaPago, descripcion) VALUES
('01', 'Efectivo'), ('02', 'Cheque nominativo'), ('03', 'Transferencia electronica de fondos'),
('04', 'Tarjeta de credito'), ('05', 'Monedero electronico'), ('06', 'Dinero electronico'),
('08', 'Vales de despensa'), ('12', 'Dacion en pago'), ('13', 'Pago por subrogacion'),
('14', 'Pago por consignacion'), ('15', 'Condonacion'), ('17', 'Compensacion'), ('23', 'Novacion'),
('24', 'Confusion'), ('25', 'Remision de deuda'), ('26', 'Prescripcion o caducidad'),
('27', 'A satisfaccion del acreedor'), ('28', 'Tarjeta de debito'), ('29', 'Tarjeta de servicios'),
('30', 'Aplicacion de anticipos'), ('31', 'Intermediario pagos'), ('99', 'Por definir');

CREATE TABLE formaspago (plu TEXT NOT NULL UNIQUE, noml TEXT, formaPago TEXT NOT NULL, descripcion TEXT);

CREATE TABLE envios (id INTEGER PRIMARY KEY AUTOINCREMENT, fechaventa DATETIME,
  fechaenvio DATETIME DEFAULT CURRENT_TIMESTAMP, folioprimero INTEGER, folioultimo INTEGER,
  foliosenviados INTEGER, codigorespuesta INTEGER, obtenerultimofolio INTEGER, token TEXT,
  folioprimerofacturado INTEGER, folioultimofacturado INTEGER, foliosenviadosfacturados INTEGER);

CREATE TABLE folios (folio INTEGER, fechaventa DATETIME, fechaenvio DATETIME DEFAULT CURRENT_TIMESTAMP,
  envio INTEGER, fecha_fa TEXT, descrip TEXT, precio_pu NUMERIC, iva_total NUMERIC, precio_pu_con_iva NUMERIC);
