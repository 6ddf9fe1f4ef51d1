-- The branch database: every table that Herramientas reads or writes, with the columns it names.
create table R_Productos (P_Clave varchar(20) not null primary key, P_ClaveTipo char(1), P_ProdKit bit);
create table R_Recetas (R_ClaveProd varchar(20) not null, R_Componente varchar(20) not null, R_CantidadReq float);
create table R_CabVenta (CV_Empresa int, CV_Suc int, CV_Folio float, CV_Fecha datetime, CV_Cliente varchar(20),
  CV_Subtotal float, CV_Descuento float, CV_Iva float, CV_Total float, CV_Cajero varchar(20), CV_Usuario varchar(20),
  CV_PC varchar(50), CV_Factura varchar(20), CV_ImpPagado float, CV_Estatus char(1), CV_ClaveVend varchar(20),
  CV_Transaccion float, CV_TipoRef varchar(10), CV_Referencia varchar(50), CV_TipoVend varchar(10));
create table R_DetVenta (DV_Empresa int, DV_Suc int, DV_Folio float, DV_Fecha datetime, DV_Cliente varchar(20),
  DV_ClaveProd varchar(20), DV_Cantidad float, DV_Precio float, DV_PorcenIva int, DV_Subtotal float, DV_Descuento float,
  DV_Iva float, DV_Total float, DV_ClaveProm varchar(20), DV_Cargo bit, DV_Secuencia int, DV_Area varchar(20),
  DV_Peso float, DV_Transaccion float, DV_PorcenDesc float, DV_Costo float, DV_Especial int, DV_Salidas bit);
create table R_TiposPedido (T_Clave varchar(3) not null primary key, T_Folio int);
create table R_Transaccion (T_Sucursal int, T_Transaccion int, T_Fecha datetime, T_Bloqueo bit, T_PC varchar(50));
create table R_Folios (F_Sucursal int, F_Tipo varchar(10), F_Folio int, F_Bloqueo bit, F_PC varchar(50));
create table R_TablaMovtos (T_ClaveMov varchar(5) not null primary key, T_Folio int, T_Bloqueo bit, T_PC varchar(50),
  T_Receta bit, T_Tipo char(1));
create table R_TabMovCaja (MC_Clave varchar(5) not null primary key, MC_Folio int, MC_Bloqueo bit, MC_PC varchar(50));
create table r_fisicos (F_Folio int, F_FechaIni datetime, F_FechaFin datetime, F_Status char(1), F_Usuario varchar(20),
  F_Tipo char(1), F_Referencia varchar(20));
create table R_Inventario (I_Empresa int, I_Suc int, I_ClaveProd varchar(20), I_FechaUltMov datetime,
  I_FechaUltVenta datetime, I_FechaUltCom datetime, I_FechaUltCorte datetime, I_ExisIniMes float,
  I_ExisIniCorte float, I_Existencia float, I_Costos float);
create table R_Movimientos (M_Empresa int, M_Suc int, M_Folio float, M_ClaveMov varchar(5), M_Documento varchar(20),
  M_Referencia varchar(50), M_FechaDoc datetime, M_TipoDest varchar(5), M_ClaveCte varchar(20),
  M_ClaveProvee varchar(20), M_ClaveProd varchar(20), M_Signo char(1), M_Cantidad float, M_Precio float,
  M_Porceniva int, M_Subtotal float, M_Descuento float, M_Iva float, M_Total float, M_SucRef int,
  M_Usuario varchar(20), M_PC varchar(50), M_Traspaso bit, M_Compra bit, M_Venta bit, M_Transaccion float,
  M_Fecha datetime, M_VentaEspecial int);
create table R_CabDevoluciones (CD_Empresa int, CD_Suc int, CD_Folio float, CD_Fecha datetime, CD_FolioTicket float,
  CD_Cliente varchar(20), CD_SubTotal float, CD_Descuento float, CD_Iva float, CD_Total float, CD_Usuario varchar(20),
  CD_PC varchar(50), CD_UserVenta varchar(20), CD_ClaveConcep varchar(10), CD_Observaciones varchar(200),
  CD_Transaccion float);
create table R_DetDevoluciones (DD_Empresa int, DD_Suc int, DD_Folio float, DD_Fecha datetime, DD_FolioTicket float,
  DD_ClaveProd varchar(20), DD_Cantidad float, DD_Precio float, DD_PorcenIva int, DD_Subtotal float,
  DD_Descuento float, DD_Iva float, DD_Total float, DD_ClaveProm varchar(20), DD_Cargo bit, DD_Transaccion float);
create table R_Caja (C_Empresa int, C_Suc int, C_Fecha datetime, C_ClaveMov varchar(5), C_Folio float, C_Signo char(1),
  C_Refcia varchar(50), C_Subtotal float, C_Iva float, C_Total float, C_Usuario varchar(20),
  C_Observaciones varchar(200), C_Transaccion float);
create table R_ControlCierre (CC_Empresa int, CC_Suc int, CC_Fecha datetime, CC_Importe float, CC_Usuario varchar(20),
  CC_Tipo char(1), CC_ImporteR float, CC_FDeposito varchar(20), CC_ImporteFD float, CC_FechaCap datetime,
  CC_TarjetaC float, CC_EfectivoCap float, CC_ValesCap float, CC_OtraCap float);
create table R_Cotizaciones (C_Empresa int, C_Suc int, C_Folio float, C_Fecha datetime, C_Refcia varchar(50),
  C_Tarjeta varchar(20), C_TipoTar varchar(10), C_NombreTar varchar(50), C_TarjetaHabiente varchar(50),
  C_ClaveProd varchar(20), C_Descri varchar(100), C_Cantidad float, C_PrecioCI float, C_Total float,
  C_Descuento float, C_PorcenIva int, C_Iva float, C_SubTotal float, C_Importe float, C_PorcenDesc int,
  C_Secuencia int, C_Promocion varchar(20), C_Area varchar(20), C_PromoManual bit, C_DescuentoT varchar(20),
  C_Precio float, C_ImporteTotal float, C_Obsequio bit, C_CostoF float);
