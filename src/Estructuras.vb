''' <summary>
''' Holds one nested structure for each kind of database row: inventory, sale header and line, stock
''' movement, return header and line, cash movement, closing control and quote. Each structure pairs
''' public fields with a reset routine and a routine that turns the fields into a SQL Server INSERT
''' statement. Callers run Inicializa first, which fills timestamps with the current moment, numbers
''' with zero and text with empty strings; they then set the fields they need and ask for the
''' statement, which is returned as text. Most text values go through the shared TextoSql helper
''' before being placed between single quotes. Each date is written as day/month/year plus a time
''' and read on the server with convert(datetime, ..., 103), the dd/mm/yyyy style.
''' </summary>
Public Class Estructuras
  ''' <summary>
  ''' Prepares a value for use inside a single-quoted SQL literal. Nothing becomes an empty string
  ''' and each single quote is doubled, so ab'c comes back as ab''c and the quote stays part of the
  ''' text instead of closing the literal. Unset fields passed straight to it therefore come out as
  ''' ''.
  ''' </summary>
  Private Shared Function TextoSql(ByVal valor As String) As String
    If valor Is Nothing Then Return ""
    Return valor.Replace("'", "''")
  End Function

  ''' <summary>
  ''' Row for R_Inventario: company, branch and product key, the last movement, sale, purchase and
  ''' cut dates, and the stock and cost figures. intEmpresa and intSucursal are strings here but are
  ''' written unquoted, so they must hold numeric text; Inicializa stores 0 in them, which becomes
  ''' "0".
  ''' </summary>
  Public Structure Inventario
    Public intEmpresa As String
    Public intSucursal As String
    Public strClaveProd As String
    Public dtUltimoMov As Date
    Public dtUltimaVenta As Date
    Public dtUltimaCompra As Date
    Public dtUltimoCorte As Date
    Public dblExistenciaIniMes As Double
    Public dblExistenciaIniCorte As Double
    Public dblExistencia As Double
    Public dblCostos As Double

    ''' <summary>
    ''' Resets the row to defaults. strClaveProd must not be left as Nothing before CreaInsert,
    ''' because that method calls ToString on it before quoting.
    ''' </summary>
    Public Sub Inicializa()
      intEmpresa = 0
      intSucursal = 0
      strClaveProd = ""
      dtUltimoMov = Date.Now
      dtUltimaVenta = Date.Now
      dtUltimaCompra = Date.Now
      dtUltimoCorte = Date.Now
      dblExistenciaIniMes = 0
      dblExistenciaIniCorte = 0
      dblExistencia = 0
      dblCostos = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_Inventario. Each date is split into day, month and year without
    ''' zero padding and joined with its own time of day. For example, day 5, month 3 and a time of
    ''' 14:05:09.1234567 give "5/3/" followed by the year, then " 14:05:09", which style 103 reads
    ''' day first.
    ''' </summary>
    Public Function CreaInsert()
      Dim strMovimiento, strVentas, strCompras, strCortes As String

      ' TimeOfDay.ToString yields hh:mm:ss, plus .fffffff when there are fractional seconds.
      ' Substring(0, 8) keeps only hh:mm:ss, and the text is never shorter than eight characters
      ' because TimeOfDay is always under one day.
      strMovimiento = dtUltimoMov.Day.ToString.Trim & "/" & dtUltimoMov.Month.ToString.Trim & "/" & dtUltimoMov.Year.ToString.Trim & " " & dtUltimoMov.TimeOfDay.ToString.Substring(0, 8)
      strVentas = dtUltimaVenta.Day.ToString.Trim & "/" & dtUltimaVenta.Month.ToString.Trim & "/" & dtUltimaVenta.Year.ToString.Trim & " " & dtUltimaVenta.TimeOfDay.ToString.Substring(0, 8)
      strCompras = dtUltimaCompra.Day.ToString.Trim & "/" & dtUltimaCompra.Month.ToString.Trim & "/" & dtUltimaCompra.Year.ToString.Trim & " " & dtUltimaCompra.TimeOfDay.ToString.Substring(0, 8)
      strCortes = dtUltimoCorte.Day.ToString.Trim & "/" & dtUltimoCorte.Month.ToString.Trim & "/" & dtUltimoCorte.Year.ToString.Trim & " " & dtUltimoCorte.TimeOfDay.ToString.Substring(0, 8)

      Dim strQuery As String = ""

      ' Numbers are appended with ToString and no quotes, so the doubles appear as .NET formats
      ' them for the current culture. Only the product key is quoted and passed through TextoSql.
      strQuery = "Insert into R_Inventario (I_Empresa, I_Suc, I_ClaveProd, I_FechaUltMov, I_FechaUltVenta, I_FechaUltCom, I_FechaUltCorte," & _
      "I_ExisIniMes, I_ExisIniCorte, I_Existencia, I_Costos) Values(" & _
      Me.intEmpresa.ToString.Trim & "," & _
      Me.intSucursal.ToString.Trim & ",'" & _
      TextoSql(Me.strClaveProd.ToString.Trim) & "',convert(datetime,'" & _
      strMovimiento & "',103), convert(datetime,'" & _
      strVentas & "',103), convert(datetime,'" & _
      strCompras & "',103), convert(datetime,'" & _
      strCortes & "',103)," & _
      Me.dblExistenciaIniMes.ToString.Trim & "," & _
      Me.dblExistenciaIniCorte.ToString.Trim & "," & _
      Me.dblExistencia.ToString.Trim & "," & _
      Me.dblCostos.ToString.Trim & ")"

      Return strQuery

    End Function

  End Structure
  ''' <summary>
  ''' Header row for R_CabVenta. The three private fields can only be set by Inicializa, which fills
  ''' them with the machine name, an empty invoice and status A. Without that call they stay
  ''' Nothing, and TextoSql writes them as empty strings.
  ''' </summary>
  Public Structure VentasCab
    Public intEmpresa As Integer
    Public intSuc As Integer
    Public dblFolio As Double
    Public dtFecha As Date
    Public strHora As String
    Public strCliente As String
    Public dblSubtotal As Double
    Public dblDescuento As Double
    Public dblIva As Double
    Public dblTotal As Double
    Public dblImpPagado As Double
    Public strClaveVend As String
    Public strUsuario As String
    Public strClaveVendedor As String
    ''' <summary>
    ''' Declared without a type, so it is an Object; creaInsert converts it with Convert.ToString,
    ''' which turns Nothing into an empty string.
    ''' </summary>
    Public strTipoVend
    Public dblTransaccion As Double
    Public strReferencia As String
    Public strTipoRef As String

    Private strPC As String
    Private strStatus As String
    Private strFactura As String

    Public Sub Inicializa()
      intEmpresa = 0
      intSuc = 0
      dblFolio = 0
      dtFecha = Date.Now
      ' Keeps only hh:mm:ss from the time of day. creaInsert appends this text after the date, so
      ' any replacement value must stay in a time form that style 103 accepts.
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      strCliente = ""
      dblSubtotal = 0
      dblDescuento = 0
      dblIva = 0
      dblTotal = 0
      dblImpPagado = 0
      strClaveVend = ""
      strUsuario = ""
      ' Records the name of the machine on which the row was initialized; it is written to CV_PC.
      strPC = Environment.MachineName
      strFactura = ""
      strStatus = "A"
      strClaveVendedor = ""
      strTipoVend = ""
      dblTransaccion = 0
      strTipoRef = ""
      strReferencia = ""
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_CabVenta from the date parts of dtFecha plus strHora, not from
    ''' the time part of dtFecha. Setting only dtFecha therefore leaves the time that Inicializa
    ''' recorded.
    ''' </summary>
    Function creaInsert()
      Dim strFV As String

      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String = ""
      ' Columns and values must match one to one. strClaveVend fills CV_Cajero, strClaveVendedor
      ' fills CV_ClaveVend, and strTipoVend goes last into CV_TipoVend.
      strQuery = "insert into R_CabVenta (CV_Empresa, CV_Suc, CV_Folio, CV_Fecha, CV_Cliente, " & _
                  "CV_Subtotal, CV_Descuento, CV_Iva, CV_Total, CV_Cajero, CV_Usuario, " & _
                  "CV_PC, CV_Factura, CV_ImpPagado, CV_Estatus, CV_ClaveVend, CV_Transaccion, CV_TipoRef, CV_Referencia, CV_TipoVend"
      strQuery = strQuery & ") values("

      ' Numbers are trimmed and left unquoted. Text values are quoted after TextoSql, and the date
      ' text goes inside convert(datetime, ..., 103).
      strQuery = strQuery & Me.intEmpresa.ToString.Trim & "," & _
      Me.intSuc.ToString.Trim & "," & _
      Me.dblFolio.ToString.Trim & ",convert(datetime,'" & _
      TextoSql(strFV) & "',103),'" & _
      TextoSql(Me.strCliente) & "', " & _
      Me.dblSubtotal.ToString.Trim & "," & _
      Me.dblDescuento.ToString.Trim & "," & _
      Me.dblIva.ToString.Trim & "," & _
      Me.dblTotal.ToString.Trim & ",'" & _
      TextoSql(Me.strClaveVend) & "','" & _
      TextoSql(strUsuario) & "','" & _
      TextoSql(strPC) & "','" & _
      TextoSql(strFactura) & "'," & _
      Me.dblImpPagado.ToString.Trim & ",'" & _
      TextoSql(strStatus) & "','" & _
      TextoSql(strClaveVendedor) & "'," & _
      Me.dblTransaccion.ToString.Trim & ",'" & _
      TextoSql(Me.strTipoRef) & "','" & _
      TextoSql(Me.strReferencia) & "','" + TextoSql(Convert.ToString(Me.strTipoVend)) + "')"
      Return strQuery
    End Function
  End Structure

  ''' <summary>
  ''' Line-item row for R_DetVenta. It has the same company, branch, folio, date and customer fields
  ''' as the sale header, plus product, quantity, price, tax, discount, weight and cost figures.
  ''' </summary>
  Public Structure VentasDet
    Public intEmpresa As Integer
    Public intSuc As Integer
    Public dblFolio As Double
    Public dtFecha As Date
    Public strHora As String
    Public strCliente As String
    Public strClaveProd As String
    Public dblCantidad As Double
    Public dblPrecio As Double
    Public intPorcenIva As Integer
    Public dblSubTotal As Double
    Public dblDescuento As Double
    Public dblIva As Double
    Public dblTotal As Double
    Public dblPorcenDesc As Double
    Public dblCostoF As Double
    Public strClaveProm As String
    Public boolCargo As Boolean
    Public dblCanDev As Double
    Public intSecuencia As Integer
    Public strArea As String
    Public dblPeso As Double

    Public dblTransaccion As Double

    Public intVentaEspecial As Integer

    Public Sub Inicializa()
      intEmpresa = 0
      intSuc = 0
      dblFolio = 0
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      strCliente = ""
      strClaveProd = ""
      dblCantidad = 0
      dblPrecio = 0
      dblCostoF = 0
      intPorcenIva = 0
      dblSubTotal = 0
      dblPorcenDesc = 0
      dblDescuento = 0
      dblIva = 0
      dblTotal = 0
      strClaveProm = ""
      ' A new line defaults to boolCargo True, which CreaInsert writes as 1 in DV_Cargo.
      boolCargo = True
      dblCanDev = 0
      intSecuencia = 0
      strArea = ""
      dblPeso = 0
      dblTransaccion = 0
      intVentaEspecial = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_DetVenta. The tail of the value list follows dblPeso,
    ''' dblTransaccion, dblPorcenDesc, dblCostoF and intVentaEspecial, so it lines up with DV_Peso
    ''' through DV_Especial; reordering either list breaks the match.
    ''' </summary>
    Function CreaInsert()
      Dim strFV As String

      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String = ""
      strQuery = "insert into R_DetVenta (DV_Empresa, DV_Suc, DV_Folio, DV_Fecha, DV_Cliente," & _
        " DV_ClaveProd, DV_Cantidad, DV_Precio, DV_PorcenIva, DV_Subtotal, DV_Descuento, " & _
        "DV_Iva, DV_Total, DV_ClaveProm, DV_Cargo, DV_Secuencia, DV_Area, DV_Peso, DV_Transaccion, DV_PorcenDesc, DV_Costo,DV_Especial) values("

      strQuery = strQuery & Me.intEmpresa.ToString & "," & _
      Me.intSuc.ToString & "," & _
      Me.dblFolio & ",convert(datetime,'" & _
      TextoSql(strFV) & "',103), '" & _
      TextoSql(Me.strCliente) & "','" & _
        TextoSql(Me.strClaveProd) & "'," & _
        Me.dblCantidad.ToString & "," & _
        Me.dblPrecio.ToString & "," & _
        Me.intPorcenIva.ToString & "," & _
        Me.dblSubTotal.ToString & "," & _
        Me.dblDescuento.ToString & "," & _
        Me.dblIva & "," & _
        Me.dblTotal.ToString & ",'" & _
        TextoSql(Me.strClaveProm) & "'," & _
        If(Me.boolCargo = True, "1", "0") & "," & Me.intSecuencia.ToString & ",'" & TextoSql(Me.strArea.ToString) & "'," & _
      Me.dblPeso.ToString & "," & _
      Me.dblTransaccion.ToString & "," & _
      Me.dblPorcenDesc.ToString & "," & _
      Me.dblCostoF.ToString & "," & _
      Me.intVentaEspecial.ToString.Trim & ")"

      Return strQuery
    End Function

  End Structure

  ''' <summary>
  ''' Stock-movement row for R_Movimientos. It carries the document and reference, the destination
  ''' type with customer and supplier keys, product, sign, amounts, a reference branch and three
  ''' flags for transfer, purchase and sale.
  ''' </summary>
  Public Structure Movimiento
    Public intEmpresa As Integer
    Public intSuc As Integer
    Public dblFolio As Double
    Public strClaveMov As String
    Public strDocumento As String
    Public strReferencia As String
    Public dtFecha As Date
    Public strHora As String
    Public strTipoDest As String
    Public strClaveCliente As String
    Public strClaveProvee As String
    Public strClaveProd As String
    Public strSigno As String
    Public dblCantidad As Double
    Public dblPrecio As Double
    Public intPorcenIva As Integer
    Public dblSubTotal As Double
    Public dblDescuento As Double
    Public dblIva As Double
    Public dblTotal As Double
    Public intSucRef As Integer
    Public strUsuario As String
    Public strPC As String
    Public boolTraspaso As Boolean
    Public boolCompra As Boolean
    Public boolVenta As Boolean
    Public dblTransaccion As Double
    Public intVentaEspecial As Integer

    Public Sub Inicializa()
      intEmpresa = 0
      intSuc = 0
      dblFolio = 0
      strClaveMov = ""
      strDocumento = ""
      strReferencia = ""
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      strTipoDest = ""
      strClaveCliente = ""
      strClaveProvee = ""
      strClaveProd = ""
      ' Defaults the sign to -, and CreaInsert writes it as-is into M_Signo; MovimientoCaja
      ' defaults to + instead.
      strSigno = "-"
      dblCantidad = 0
      dblPrecio = 0
      intPorcenIva = 0
      dblSubTotal = 0
      dblDescuento = 0
      dblIva = 0
      dblTotal = 0
      intSucRef = 0
      strUsuario = ""
      strPC = Environment.MachineName
      boolTraspaso = False
      boolCompra = False
      boolVenta = False
      dblTransaccion = 0
      intVentaEspecial = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_Movimientos. The same strFV text fills both M_FechaDoc and
    ''' M_Fecha, so both columns get the date of dtFecha with the strHora time.
    ''' </summary>
    Function CreaInsert()
      Dim strFV As String

      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String
      strQuery = "insert into R_Movimientos (M_Empresa, M_Suc, M_Folio, M_ClaveMov, M_Documento, " & _
        "M_Referencia, M_FechaDoc, M_TipoDest, M_ClaveCte, M_ClaveProvee, M_ClaveProd, M_Signo, " & _
        "M_Cantidad, M_Precio, M_Porceniva, M_Subtotal, M_Descuento, M_Iva, M_Total, M_SucRef, " & _
        "M_Usuario, M_PC, M_Traspaso, M_Compra, M_Venta, M_Transaccion, M_Fecha, M_VentaEspecial) values ("

      ' M_PC is filled from Environment.MachineName at the moment the statement is built, not from
      ' strPC. The three Boolean flags become 1 or 0.
      strQuery = strQuery & Me.intEmpresa.ToString & "," & _
        Me.intSuc & "," & _
        Me.dblFolio.ToString & ",'" & _
        TextoSql(Me.strClaveMov) & "', '" & _
        TextoSql(Me.strDocumento) & "','" & _
        TextoSql(Me.strReferencia) & "',convert(datetime,'" & _
        TextoSql(strFV) & "',103),'" & _
        TextoSql(Me.strTipoDest) & "','" & _
        TextoSql(Me.strClaveCliente) & "','" & _
        TextoSql(Me.strClaveProvee) & "','" & _
        TextoSql(Me.strClaveProd) & "','" & _
        TextoSql(Me.strSigno) & "'," & _
        Me.dblCantidad.ToString & "," & _
        Me.dblPrecio.ToString & "," & _
        Me.intPorcenIva.ToString & "," & _
        Me.dblSubTotal.ToString & "," & _
        Me.dblDescuento.ToString & "," & _
        Me.dblIva.ToString & "," & _
        Me.dblTotal.ToString & "," & _
        Me.intSucRef.ToString & ",'" & _
        TextoSql(Me.strUsuario) & "','" & _
        Environment.MachineName & "'," & _
        If(Me.boolTraspaso = True, "1", "0") & "," & _
        If(Me.boolCompra = True, "1", "0") & "," & _
        If(Me.boolVenta = True, "1", "0") & "," & _
        Me.dblTransaccion.ToString & ",convert(datetime,'" & _
        TextoSql(strFV) & "',103)," & Me.intVentaEspecial.ToString.Trim & ")"

      Return strQuery
    End Function
  End Structure

  ''' <summary>
  ''' Return header for R_CabDevoluciones. dblTicket is written to CD_FolioTicket and strUserVenta
  ''' to CD_UserVenta, alongside amounts, the concept key and free-text observations.
  ''' </summary>
  Public Structure DevolucionCab
    Public intEmpresa As Integer
    Public intSucursal As Integer
    Public dblFolio As Double
    Public dtFecha As Date
    Public strHora As String
    Public dblTicket As Double
    Public strCliente As String
    Public dblSubtotal As Double
    Public dblDescuento As Double
    Public dblIva As Double
    Public dblTotal As Double
    Public strUsuario As String
    Public strPC As String
    Public strUserVenta As String
    Public strClaveConcep As String
    Public strObservaciones As String
    Public dblTransaccion As Double

    Public Sub Inicializa()
      intEmpresa = 0
      intSucursal = 0
      dblFolio = 0
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      dblTicket = 0
      strCliente = ""
      dblSubtotal = 0
      dblDescuento = 0
      dblIva = 0
      dblTotal = 0
      strUsuario = ""
      strPC = Environment.MachineName
      strUserVenta = ""
      strClaveConcep = ""
      strObservaciones = ""
      dblTransaccion = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_CabDevoluciones. Here strPC is public and is written as the
    ''' caller left it, defaulting to the machine name set by Inicializa.
    ''' </summary>
    Function CreaInsert()
      Dim strFV As String

      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String
      strQuery = "insert into R_CabDevoluciones (CD_Empresa, CD_Suc, CD_Folio, CD_Fecha, " & _
        "CD_FolioTicket, CD_Cliente, CD_SubTotal, CD_Descuento, CD_Iva, CD_Total, " & _
        "CD_Usuario, CD_PC, CD_UserVenta, CD_ClaveConcep, CD_Observaciones, CD_Transaccion) " & _
        "values (" & _
      Me.intEmpresa.ToString & "," & _
      Me.intSucursal.ToString & "," & _
      Me.dblFolio.ToString & ",convert(datetime,'" & _
      TextoSql(strFV) & "',103)," & _
      Me.dblTicket.ToString & ",'" & _
      TextoSql(Me.strCliente) & "'," & _
      Me.dblSubtotal.ToString & "," & _
      Me.dblDescuento.ToString & "," & _
      Me.dblIva.ToString & "," & _
      Me.dblTotal.ToString & ",'" & _
      TextoSql(Me.strUsuario) & "','" & _
      TextoSql(Me.strPC) & "','" & _
      TextoSql(Me.strUserVenta) & "','" & _
      TextoSql(Me.strClaveConcep) & "','" & _
      TextoSql(Me.strObservaciones) & "'," & _
      Me.dblTransaccion & ")"

      Return strQuery
    End Function
  End Structure

  ''' <summary>
  ''' Return line for R_DetDevoluciones. It has the same company, branch, folio and ticket fields as
  ''' DevolucionCab, plus per-product quantity, price, tax, discount and promotion.
  ''' </summary>
  Public Structure DevolucionDet
    Public intEmpresa As Integer
    Public intSucursal As Integer
    Public dblFolio As Double
    Public dtFecha As Date
    Public strHora As String
    Public dblTicket As Double
    Public strClaveProd As String
    Public dblCantidad As Double
    Public dblPrecio As Double
    Public intPorcenIva As Integer
    Public dblSubTotal As Double
    Public dblDescuento As Double
    Public dblIva As Double
    Public dblTotal As Double
    Public strClaveProm As String
    Public boolCargo As Boolean
    Public dblTransaccion As Double

    Public Sub Inicializa()
      intEmpresa = 0
      intSucursal = 0
      dblFolio = 0
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      dblTicket = 0
      strClaveProd = ""
      dblCantidad = 0
      dblPrecio = 0
      intPorcenIva = 0
      dblSubTotal = 0
      dblDescuento = 0
      dblIva = 0
      dblTotal = 0
      strClaveProm = ""
      ' boolCargo defaults to True and is written as 1 in DD_Cargo.
      boolCargo = True
      dblTransaccion = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_DetDevoluciones. dblTicket is placed unquoted right after the
    ''' date, matching DD_FolioTicket.
    ''' </summary>
    Function CreaInsert()
      Dim strFV As String

      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String
      strQuery = "insert into R_DetDevoluciones (DD_Empresa, DD_Suc, DD_Folio, DD_Fecha, " & _
        "DD_FolioTicket, DD_ClaveProd, DD_Cantidad, DD_Precio, DD_PorcenIva, DD_Subtotal, " & _
        "DD_Descuento, DD_Iva, DD_Total, DD_ClaveProm, DD_Cargo, DD_Transaccion) values(" & _
      Me.intEmpresa.ToString & "," & _
      Me.intSucursal.ToString & "," & _
      Me.dblFolio.ToString & ",convert(datetime,'" & _
      TextoSql(strFV) & "',103), " & _
      Me.dblTicket & ", '" & _
      TextoSql(Me.strClaveProd) & "'," & _
      Me.dblCantidad.ToString & ", " & _
      Me.dblPrecio.ToString & "," & _
      Me.intPorcenIva.ToString & "," & _
      Me.dblSubTotal.ToString & "," & _
      Me.dblDescuento.ToString & "," & _
      Me.dblIva.ToString & "," & _
      Me.dblTotal.ToString & ",'" & _
      TextoSql(Me.strClaveProm) & "'," & _
      If(Me.boolCargo = True, "1", "0") & "," & _
      Me.dblTransaccion.ToString & ")"

      Return strQuery
    End Function
  End Structure

  ''' <summary>
  ''' Cash-register movement row for R_Caja: movement key, folio, sign, reference, amounts, user and
  ''' notes, stamped with the date and strHora.
  ''' </summary>
  Public Structure MovimientoCaja
    Public intEmpresa As Integer
    Public intSuc As Integer
    Public dtFecha As Date
    Public strHora As String
    Public strClaveMov As String
    Public dblFolio As Double
    Public strSigno As String
    Public strReferencia As String
    Public dblSubTotal As Double
    Public dblIva As Double
    Public dblTotal As Double
    Public strUsuario As String
    Public strObservaciones As String
    Public dblTransaccion As Double

    Public Sub Inicializa()
      intEmpresa = 0
      intSuc = 0
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      strClaveMov = ""
      dblFolio = 0
      ' Cash movements default to sign +, the opposite of Movimiento.
      strSigno = "+"
      strReferencia = ""
      dblSubTotal = 0
      dblIva = 0
      dblTotal = 0
      strUsuario = ""
      strObservaciones = ""
      dblTransaccion = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_Caja; C_Refcia receives strReferencia.
    ''' </summary>
    Function CreaInsert()
      Dim strFV As String

      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String
      strQuery = "insert into R_Caja (C_Empresa, C_Suc, C_Fecha, C_ClaveMov, C_Folio, " & _
        "C_Signo, C_Refcia, C_Subtotal, C_Iva, C_Total, C_Usuario, C_Observaciones, C_Transaccion) " & _
        "values (" & _
      Me.intEmpresa.ToString & "," & _
      Me.intSuc.ToString & ",convert(datetime,'" & _
      TextoSql(strFV) & "',103),'" & _
      TextoSql(Me.strClaveMov) & "'," & _
      Me.dblFolio.ToString & ",'" & _
      TextoSql(Me.strSigno) & "','" & _
      TextoSql(Me.strReferencia) & "'," & _
      Me.dblSubTotal.ToString & "," & _
      Me.dblIva.ToString & "," & _
      Me.dblTotal.ToString & ",'" & _
      TextoSql(Me.strUsuario) & "','" & _
      TextoSql(Me.strObservaciones) & "'," & _
      Me.dblTransaccion.ToString & ")"

      Return strQuery
    End Function
  End Structure

  ''' <summary>
  ''' Closing-control row for R_ControlCierre. It holds the cut date, user and cut type, several
  ''' amounts, deposit fields, a capture date, and the captured card, cash, voucher and other
  ''' totals.
  ''' </summary>
  Public Structure CtrlCierre
    Public intEmpresa As Integer
    Public intSuc As Integer
    Public dblFolio As Double
    Public dtFecha As Date
    Public strHora As String
    Public strUsuario As String
    Public StrTipoCorte As String
    Public dblImporte As Double
    Public dblImporteR As Double
    Public dtFechaC As Date
    Public strFDeposito As String
    Public strFDepositoOk As String
    Public dblImporteFD As Double
    Public dblTarjetasC As Double
    Public dblEfectivoC As Double
    Public dblValesC As Double
    Public dblOtraTR As Double

    Public Sub Inicializa()
      intEmpresa = 0
      intSuc = 0
      dblFolio = 0
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      strUsuario = ""
      ' The cut type starts as a single space rather than an empty string, so an unset type is
      ' stored as ' '.
      StrTipoCorte = " "
      dblImporte = 0
      dblImporteR = 0
      dtFechaC = Date.Now
      strFDeposito = ""
      strFDepositoOk = ""
      dblImporteFD = 0
      dblTarjetasC = 0
      dblValesC = 0
      dblEfectivoC = 0
      dblOtraTR = 0

    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_ControlCierre. Every amount here is wrapped in single quotes,
    ''' so the server receives text such as '150.5' and converts it to the column type.
    ''' </summary>
    Function CreaInsert()
      Dim strQuery As String
      Dim strFV As String
      strFV = dtFecha.Day.ToString.Trim & "/" & dtFecha.Month.ToString.Trim & "/" & dtFecha.Year.ToString.Trim & " " & strHora
      Dim strFC As String
      ' The capture date takes its day, month and year from dtFechaC but reuses strHora for the
      ' time, so both dates in the row carry the same clock time.
      strFC = dtFechaC.Day.ToString.Trim & "/" & dtFechaC.Month.ToString.Trim & "/" & dtFechaC.Year.ToString.Trim & " " & strHora
      strQuery = ""
      strQuery = "insert into R_ControlCierre (CC_Empresa, CC_Suc, cc_Fecha, CC_Importe, " & _
        "CC_usuario,cc_tipo, cc_importeR ,CC_FDeposito,CC_ImporteFD,CC_FechaCap,CC_TarjetaC,CC_EfectivoCap,CC_ValesCap,CC_OtraCap) "
      strQuery = strQuery & "values("
      ' strUsuario has ToString called on it before TextoSql, so it must not be Nothing here;
      ' Inicializa sets it to an empty string.
      strQuery = strQuery & Me.intEmpresa.ToString & "," & _
        Me.intSuc.ToString & ",convert(datetime,'" & _
        TextoSql(strFV) & "',103), '" & _
        Me.dblImporte.ToString & "','" & _
        TextoSql(Me.strUsuario.ToString) & "','" & _
        TextoSql(Me.StrTipoCorte) & "','" & _
        Me.dblImporteR.ToString & "','" & _
        TextoSql(Me.strFDeposito) & "','" & _
        Me.dblImporteFD.ToString & "',convert(datetime,'" & _
        TextoSql(strFC) & "',103), '" & _
        Me.dblTarjetasC.ToString & "','" & _
        Me.dblEfectivoC.ToString & "','" & _
        Me.dblValesC.ToString & "','" & _
        Me.dblOtraTR & "')"

      Return strQuery
    End Function
  End Structure

  ''' <summary>
  ''' Quote row for R_Cotizaciones. It holds card and cardholder data, product key and description,
  ''' quantity, prices with and without tax, tax, discount, totals, sequence, promotion and area,
  ''' plus manual-promotion and gift flags.
  ''' </summary>
  Public Structure Cotizacón
    Public intEmpresa As Integer
    Public intSuc As Integer
    Public dblFolio As Double
    Public dtFecha As Date
    Public strHora As String
    Public strRefcia As String
    Public strTarjeta As String
    Public strTipoTarjeta As String
    Public strNombreTarjeta As String
    Public strTarjetaHabiente As String
    Public strClaveProducto As String
    Public strDescri As String
    Public dblCantidad As Double
    Public dblPrecioConIva As Double
    Public dblTotal As Double
    Public dblDescuento As Double
    Public intPorcenIva As Integer
    Public dblIva As Double
    Public dblSubTotal As Double
    Public dblImporte As Double
    Public intPorcenDesc As Integer
    Public intSecuencia As Integer
    Public strPromocion As String
    Public strArea As String
    Public boolPromoManual As Boolean
    Public strDescuentoT As String
    Public dblPrecio As Double
    Public dblImporteTotal As Double
    Public boolObsequio As Boolean
    Public dblCostoF As Double

    Public Sub Inicializa()
      intEmpresa = 0
      intSuc = 0
      dblFolio = 0
      dtFecha = Date.Now
      strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
      strRefcia = ""
      strTarjeta = ""
      strTipoTarjeta = ""
      strNombreTarjeta = ""
      strTarjetaHabiente = ""
      strClaveProducto = ""
      strDescri = ""
      dblCantidad = 0.0
      dblPrecioConIva = 0.0
      dblTotal = 0.0
      dblDescuento = 0.0
      intPorcenIva = 0
      dblIva = 0.0
      dblSubTotal = 0.0
      dblImporte = 0.0
      intPorcenDesc = 0
      intSecuencia = 0
      strPromocion = ""
      strArea = ""
      boolPromoManual = False
      strDescuentoT = ""
      dblPrecio = 0.0
      dblImporteTotal = 0.0
      boolObsequio = False
      dblCostoF = 0
    End Sub

    ''' <summary>
    ''' Builds the INSERT text for R_Cotizaciones, turning the two Boolean flags into 1 or 0.
    ''' </summary>
    Function GetInsert(ByVal conGuardar As SqlClient.SqlConnection)
      Dim strFV As String

      ' Unlike the other builders, day and month are padded to two digits. Day 5 and month 3 give
      ' "05/03/" followed by the year and strHora, which style 103 still reads day first.
      strFV = dtFecha.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & dtFecha.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & dtFecha.Year.ToString.Trim & " " & strHora

      Dim strQuery As String
      strQuery = "Insert into R_Cotizaciones (" & _
        "C_Empresa, " & _
        "C_Suc, " & _
        "C_Folio, " & _
        "C_Fecha, " & _
        "C_Refcia, " & _
        "C_Tarjeta, " & _
        "C_TipoTar, " & _
        "C_NombreTar, " & _
        "C_TarjetaHabiente, " & _
        "C_ClaveProd," & _
        "C_Descri, " & _
        "C_Cantidad, " & _
        "C_PrecioCI, " & _
        "C_Total, " & _
        "C_Descuento, " & _
        "C_PorcenIva, " & _
        "C_Iva, " & _
        "C_SubTotal, " & _
        "C_Importe, " & _
        "C_PorcenDesc, " & _
        "C_Secuencia, " & _
        "C_Promocion, " & _
        "C_Area, " & _
        "C_PromoManual, " & _
        "C_DescuentoT, " & _
        "C_Precio, " & _
        "C_ImporteTotal, " & _
        "C_Obsequio, " & _
        "C_CostoF" & _
        ") values("
      ' Values must follow the 29 columns listed above in the same order. intPorcenDesc is an
      ' integer percentage, while the money figures are doubles written unquoted.
      strQuery = strQuery & Me.intEmpresa.ToString & "," & _
      Me.intSuc.ToString & "," & _
      Me.dblFolio.ToString & ", " & _
      "Convert(datetime,'" & _
      TextoSql(strFV) & "',103)," & _
      "'" & TextoSql(Me.strRefcia) & "','" & _
      TextoSql(Me.strTarjeta) & "','" & _
      TextoSql(Me.strTipoTarjeta) & "','" & _
      TextoSql(Me.strNombreTarjeta) & "','" & _
      TextoSql(Me.strTarjetaHabiente) & "','" & _
      TextoSql(Me.strClaveProducto) & "','" & _
      TextoSql(Me.strDescri) & "'," & _
      Me.dblCantidad.ToString & "," & _
      Me.dblPrecioConIva.ToString & "," & _
      Me.dblTotal.ToString & "," & _
      Me.dblDescuento.ToString & "," & _
      Me.intPorcenIva.ToString & "," & _
      Me.dblIva.ToString & "," & _
      Me.dblSubTotal.ToString & "," & _
      Me.dblImporte.ToString & "," & _
      Me.intPorcenDesc.ToString & "," & _
      Me.intSecuencia.ToString & ",'" & _
      TextoSql(Me.strPromocion) & "','" & _
      TextoSql(Me.strArea) & "'," & _
      If(Me.boolPromoManual = True, "1", "0") & ",'" & _
      TextoSql(Me.strDescuentoT) & "', " & _
      Me.dblPrecio.ToString & ", " & _
      Me.dblImporteTotal.ToString & "," & _
      If(Me.boolObsequio = True, "1", "0") & "," & _
      Me.dblCostoF.ToString.Trim & ")"

      Return strQuery
    End Function

  End Structure

End Class
