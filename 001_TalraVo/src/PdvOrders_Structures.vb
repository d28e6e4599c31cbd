''' <summary>
''' Types nested in a Module are promoted to the enclosing namespace, so callers can write
''' TalraVo.Orders. If another module in TalraVo declares a type with the same name, the short
''' name becomes ambiguous.
''' </summary>
Public Module PdvOrders_Structures

#Region "Orders"
    ''' <summary>
    ''' Wraps a list of Orders under a JSON key named ticket. No attributes map names here, so each
    ''' property name must match its JSON key, though Newtonsoft.Json matches without regard to
    ''' case. The same name, ticket, holds an Integer inside Orders and a String inside
    ''' OrdersInternal.
    ''' </summary>
    Public Class OrdersResponse
        Public Property ticket As List(Of Orders)
    End Class

    ''' <summary>
    ''' Holds the outcome of an order request (success, status, msg) beside a single ticket string.
    ''' Nothing here ties success to the other fields being filled, so readers should check each
    ''' one.
    ''' </summary>
    Public Class OrdersInternal
        Public Property success As Boolean
        Public Property request As String
        Public Property status As String
        Public Property msg As String
        Public Property ticket As String
    End Class

    ''' <summary>
    ''' Holds one order with its total and its product lines. A missing numeric key leaves ticket or
    ''' monto at 0, which looks the same as a real zero.
    ''' </summary>
    Public Class Orders
        Public Property ticket As Integer
        Public Property monto As Decimal
        Public Property forma_pago As String
        Public Property reservacion As String
        Public Property mesero As String
        Public Property mesa As String
        ''' <summary>
        ''' Stays Nothing when the JSON omits the key. An empty JSON array gives an empty list, so
        ''' callers that loop over it need a null check first.
        ''' </summary>
        Public Property productos As List(Of productos)
    End Class

    ''' <summary>
    ''' Holds one product line of an order. Nothing recomputes monto from precio and cantidad:
    ''' cantidad 2 at precio 15.50 gives monto 31.00 only if the source sends that value.
    ''' </summary>
    Public Class productos
        Public Property plu As String
        Public Property cantidad As Decimal
        Public Property descripcion As String
        Public Property precio As Decimal
        Public Property monto As Decimal
    End Class

#End Region

#Region "Auditoria"

    ''' <summary>
    ''' Holds an outcome status and message next to the parsed auditoria reply, which stays Nothing
    ''' unless something assigns it.
    ''' </summary>
    Public Class auditoriaInternal
        Public Property status As String
        Public Property msg As String
        Public Property audResponse As auditoria
    End Class
    Public Class auditoria
        Public Property status As String
        Public Property data As dataAud
    End Class
    ''' <summary>
    ''' Holds audit totals split into three amount groups, three discount fields and four payment
    ''' fields. Every Decimal defaults to 0 when its key is absent, so a missing figure and a zero
    ''' figure read the same.
    ''' </summary>
    Public Class dataAud
        Public Property establecimiento As String
        ''' <summary>
        ''' fecha and hora are kept as raw strings and never parsed, so their format is whatever the
        ''' source sends.
        ''' </summary>
        Public Property fecha As String
        Public Property hora As String
        Public Property alimentos As Decimal
        Public Property bebidas As Decimal
        Public Property otros As Decimal

        Public Property alimentos_descuentos As Decimal
        Public Property bebidas_descuentos As Decimal
        Public Property otros_descuentos As Decimal

        Public Property efectivo As Decimal
        Public Property tarjeta As Decimal
        ''' <summary>
        ''' As a DataTable, this field expects a JSON array of flat objects, and Newtonsoft.Json
        ''' turns each object into one row. Its columns come from the data, not from a fixed schema.
        ''' </summary>
        Public Property tarjeta_contenido As DataTable
        Public Property cxc As Decimal
        Public Property cambio As Decimal
    End Class

#End Region

#Region "Tickets"

    ''' <summary>
    ''' Holds an outcome status, message and success flag together with the list of receipts.
    ''' </summary>
    Public Class TicketsInternal
        Public Property status As String
        Public Property msg As String
        Public Property success As Boolean
        Public Property ticketsResponse As List(Of recibo)
    End Class

    ''' <summary>
    ''' Holds one receipt. subtotal, iva, total and descuento are stored as sent; no code here
    ''' checks how they relate to each other.
    ''' </summary>
    Public Class recibo 'ventas
        Public Property folio As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
        Public Property descuento As Decimal
        Public Property fecha As String
        Public Property formaPago As String
    End Class

#End Region

#Region "Conadis"

#Region "UltimoFolio"
    ''' <summary>
    ''' Here status is an Integer, unlike the String status in the Internal wrappers. error is
    ''' bracketed because Error is a Visual Basic keyword, and it still binds to the JSON key error.
    ''' </summary>
    Public Class ResponseUltimoFolioCyvelix
        Public Property status As Integer
        Public Property [error] As String
        Public Property messages As MessageUltimoFolioCyvelix
    End Class

    Public Class MessageUltimoFolioCyvelix
        Public Property success As Boolean
        Public Property token As String
        Public Property data As MessageUltimoFolioData
    End Class

    ''' <summary>
    ''' Both folios are stored separately as Integers, and nothing here checks that one follows the
    ''' other.
    ''' </summary>
    Public Class MessageUltimoFolioData
        Public Property actual_folio As Integer
        Public Property siguiente_folio As Integer
    End Class
#End Region

#Region "InsertarFacturaCorrecta"
    ''' <summary>
    ''' Holds the reply whose messages.data is an object with factura and detalles lists. It is the
    ''' counterpart of the error shape below.
    ''' </summary>
    Public Class ResponseInsertarFacturaCyvelix
        Public Property status As Integer
        Public Property [error] As String
        Public Property messages As MessagesInsertarFacturaCyvelix
    End Class

    Public Class MessagesInsertarFacturaCyvelix
        Public Property success As Boolean
        Public Property token As String
        Public Property data As DataMessageInsertarFacturaCyvelix
    End Class

    ''' <summary>
    ''' factura and detalles are parallel lists. A detail row relates to its invoice only through an
    ''' equal folio string; there is no object reference between them.
    ''' </summary>
    Public Class DataMessageInsertarFacturaCyvelix
        Public Property factura As List(Of FacturaDataMessageInsertarFacturaCyvelix)
        Public Property detalles As List(Of DetallesDataMessageInsertarFacturaCyvelix)
    End Class

    Public Class FacturaDataMessageInsertarFacturaCyvelix
        Public Property folio As String
        Public Property fecha_fac As String
        Public Property subtotal As Decimal
        Public Property iva_tot As Decimal
        Public Property total_fa As Decimal
    End Class

    Public Class DetallesDataMessageInsertarFacturaCyvelix
        Public Property folio As String
        ''' <summary>
        ''' This key is fecha_fa, while the invoice row uses fecha_fac. Each property must keep its
        ''' own spelling to keep binding.
        ''' </summary>
        Public Property fecha_fa As String
        Public Property descrip As String
        Public Property precio_pu As Decimal
        Public Property iva_total As Decimal
        Public Property precio_pu_con_iva As Decimal
    End Class
#End Region

#Region "InsertarFacturaError"

    ''' <summary>
    ''' This shape shares status, error and messages with ResponseInsertarFacturaCyvelix, but here
    ''' messages.data is a JSON array of rows rather than an object holding factura and detalles
    ''' lists. Newtonsoft.Json fails to bind an array to the object form, so the caller must pick
    ''' the class that matches the reply.
    ''' </summary>
    Public Class ResponseErrorInsertarFacturaCyvelix
        Public Property status As Integer
        Public Property [error] As String
        Public Property messages As MessagesErrorInsertarFacturaCyvelix
    End Class

    Public Class MessagesErrorInsertarFacturaCyvelix
        Public Property success As Boolean
        Public Property token As String
        ''' <summary>
        ''' A List here is what makes this class accept a JSON array for data. The success shape has
        ''' an object in the same place.
        ''' </summary>
        Public Property data As List(Of DataMessageErrorInsertarFacturaCyvelix)
    End Class

    ''' <summary>
    ''' Holds one row of the array reply, keyed by id_eps_factura and folio, with free text in
    ''' comentarios.
    ''' </summary>
    Public Class DataMessageErrorInsertarFacturaCyvelix
        Public Property id_eps_factura As String
        Public Property folio As String
        Public Property fecha_fac As String
        Public Property comentarios As String
    End Class
#End Region

#End Region

#Region "Compras"

    ''' <summary>
    ''' Holds the parsed compras payload, a flat facturas summary list and the lastRun bookkeeping
    ''' record, alongside the usual status, msg and success.
    ''' </summary>
    Public Class ComprasInternal
        Public Property status As String
        Public Property msg As String
        Public Property success As Boolean
        Public Property lastRun As lastRun_Data
        Public Property comprasResponse As compras
        Public Property facturas As List(Of facturaData)
    End Class

    Public Class compras
        Public Property sucursal As String
        ''' <summary>
        ''' Declared without As, this property is typed Object, so nothing here binds it to factura.
        ''' A JSON array lands as a Newtonsoft.Json JArray that callers must convert.
        ''' </summary>
        Public Property facturas
    End Class

    ''' <summary>
    ''' Holds one invoice with its header amounts and item lines. subtotal, iva and total are taken
    ''' as sent, not summed from contenido.
    ''' </summary>
    Public Class factura
        Public Property serie As String
        Public Property folio As String
        Public Property uuid As String
        Public Property fecha As String
        Public Property proveedor As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
        Public Property contenido As List(Of contenido)
    End Class

    Public Class contenido
        Public Property cantidad As Decimal
        Public Property producto As String
        Public Property precio As Decimal
        Public Property iva As Decimal
        Public Property monto As Decimal
    End Class
#End Region

#Region "auxParaCompras"
    ''' <summary>
    ''' Keeps only folio, fecha and the three amounts of an invoice. It has no serie, uuid,
    ''' proveedor or item lines.
    ''' </summary>
    Public Class facturaData
        Public Property folio As String
        Public Property fecha As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
    End Class

    ''' <summary>
    ''' lastDate is a Date, so when it is unset it holds Date's default value rather than Nothing.
    ''' The two Integers default to 0.
    ''' </summary>
    Public Class lastRun_Data
        Public Property lastCon As Integer
        Public Property lastDate As Date
        Public Property lastCount As Integer
    End Class
#End Region

#Region "Catalogos"

    ''' <summary>
    ''' The catalog lists sit two levels down, at catalogosResponse.catalogos. Either level can be
    ''' Nothing.
    ''' </summary>
    Public Class CatalogosInternal
        Public Property status As String
        Public Property msg As String
        Public Property success As Boolean
        Public Property catalogosResponse As catalogosContent
    End Class

    Public Class catalogosContent
        Public Property catalogos As catalogos
    End Class
    Public Class catalogos
        Public Property grupos As List(Of grupos)
        Public Property selecciones As List(Of selecciones)
        Public Property almacenes As List(Of almacenes)
        Public Property clasificacion As List(Of clasificacion)
        Public Property insumos As List(Of insumos)
    End Class

    ''' <summary>
    ''' almacenes, grupos, selecciones and clasificacion have the same id and descripcion shape but
    ''' stay separate types. One cannot be passed where another is expected.
    ''' </summary>
    Public Class almacenes
        Public Property id As String
        Public Property descripcion As String
    End Class

    Public Class grupos
        Public Property id As String
        Public Property descripcion As String
    End Class

    Public Class selecciones
        Public Property id As String
        Public Property descripcion As String
    End Class

    Public Class clasificacion
        Public Property id As String
        Public Property descripcion As String
    End Class

    ''' <summary>
    ''' seleccion must arrive as an array of id and descripcion objects. grupo and clasificacion, by
    ''' contrast, are plain strings.
    ''' </summary>
    Public Class insumos
        Public Property id As String
        Public Property descripcion As String
        Public Property grupo As String
        Public Property seleccion As List(Of selecciones)
        Public Property clasificacion As String
    End Class

#End Region

#Region "OrdenesDeCompra"

    ''' <summary>
    ''' stats is a DataTable that is not bound to any typed class here. Its columns depend on
    ''' whatever fills it.
    ''' </summary>
    Public Class ordenesDeCompraInternal
        Public Property status As String
        Public Property msg As String
        Public Property success As Boolean
        Public Property stats As DataTable
        Public Property ordenesDeCompraResponse As ordenesDeCompraResponse
    End Class

    Public Class ordenesDeCompraResponse
        Public Property sucursal As String
        Public Property fecha As String
        Public Property ordenes_compra As List(Of ordenDeCompra)
        Public Property remisiones As List(Of remision)
    End Class

    ''' <summary>
    ''' Holds one purchase order: header data, its ordered lines in contenido, and the invoices
    ''' recorded against it in surtidas. tipo_cambio is kept as a string, not a number.
    ''' </summary>
    Public Class ordenDeCompra
        Public Property folio As String
        Public Property fecha As String
        Public Property almacen As String
        Public Property almacen_nombre As String
        Public Property tipo_cambio As String
        Public Property proveedor_id As String
        Public Property proveedor As String
        Public Property proveedor_rfc As String
        Public Property proveedor_email As String
        Public Property subtotal As Decimal
        Public Property total As Decimal
        Public Property estatus As String
        Public Property contenido As List(Of contenidoOrdenCompra)
        Public Property surtidas As List(Of facturaOrdenCompra)
    End Class

    Public Class contenidoOrdenCompra
        Public Property clave As String
        Public Property descripcion As String
        Public Property cantidad As Decimal
        Public Property unidad As String
        Public Property unitario As Decimal
        Public Property total As Decimal
        ''' <summary>
        ''' Nothing here keeps surtido within cantidad. For example, cantidad 10 with surtido 12 is
        ''' stored unchanged.
        ''' </summary>
        Public Property surtido As Decimal
    End Class

    ''' <summary>
    ''' Holds one invoice tied to an order, with its own supplier fields. These may differ from the
    ''' order's supplier fields, since each set is bound separately.
    ''' </summary>
    Public Class facturaOrdenCompra
        Public Property factura As String
        Public Property fecha As String
        Public Property factura_uuid As String
        Public Property proveedor_id As String
        Public Property proveedor As String
        Public Property proveedor_rfc As String
        Public Property proveedor_email As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
        Public Property contenido As List(Of contenidoFactura)
    End Class

    Public Class contenidoFactura
        Public Property clave As String
        Public Property descripcion As String
        Public Property cantidad As Decimal
        Public Property unidad As String
        Public Property unitario As Decimal
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
    End Class

    ''' <summary>
    ''' Holds a remision, which has both a remision field and a folio field, plus supplier data and
    ''' item lines shaped like invoice lines.
    ''' </summary>
    Public Class remision
        Public Property remision As String
        Public Property folio As String
        Public Property fecha As String
        Public Property almacen As String
        Public Property almacen_nombre As String
        Public Property tipo_cambio As String
        Public Property proveedor_id As String
        Public Property proveedor As String
        Public Property proveedor_rfc As String
        Public Property proveedor_email As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
        Public Property contenido As List(Of contenidoRemision)
    End Class

    Public Class contenidoRemision
        Public Property clave As String
        Public Property descripcion As String
        Public Property cantidad As Decimal
        Public Property unidad As String
        Public Property unitario As Decimal
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
    End Class

#End Region

#Region "EntradasySalidas"

    ''' <summary>
    ''' Holds an outcome status, message and success flag, an unbound stats table and the parsed
    ''' entradas and salidas payload.
    ''' </summary>
    Public Class entradassalidasInternal
        Public Property status As String
        Public Property msg As String
        Public Property success As Boolean
        Public Property stats As DataTable
        Public Property entradasSalidasResponse As entradasSalidasResponse
    End Class

    Public Class entradasSalidasResponse
        Public Property sucursal As String
        Public Property fecha As String
        Public Property entradas As List(Of entrada)
        Public Property salidas As List(Of salida)
    End Class

    ''' <summary>
    ''' entrada and salida have the same properties but are distinct classes. A change to one does
    ''' not reach the other, though both share contenidoEntradaSalida for their lines.
    ''' </summary>
    Public Class entrada
        Public Property tipo As String
        Public Property sucursal As String
        Public Property sucursal_nombre As String
        Public Property sucursal_rfc As String
        Public Property folio As String
        Public Property fecha As String
        Public Property almacen As String
        Public Property almacen_nombre As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
        Public Property contenido As List(Of contenidoEntradaSalida)
    End Class

    Public Class salida
        Public Property tipo As String
        Public Property sucursal As String
        Public Property sucursal_nombre As String
        Public Property sucursal_rfc As String
        Public Property folio As String
        Public Property fecha As String
        Public Property almacen As String
        Public Property almacen_nombre As String
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
        Public Property contenido As List(Of contenidoEntradaSalida)
    End Class

    ''' <summary>
    ''' unidad comes before cantidad here, unlike in the other line classes. That order has no
    ''' effect, because JSON binds by property name, not by position.
    ''' </summary>
    Public Class contenidoEntradaSalida
        Public Property clave As String
        Public Property descripcion As String
        Public Property unidad As String
        Public Property cantidad As Decimal
        Public Property unitario As Decimal
        Public Property subtotal As Decimal
        Public Property iva As Decimal
        Public Property total As Decimal
    End Class

#End Region

End Module
