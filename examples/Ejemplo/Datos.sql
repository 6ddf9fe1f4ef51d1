-- The few rows that the example reads: a kit product with two components, sold twice on
-- 2024-03-05 by company 1, branch 5, and the recipe movement of R_TablaMovtos.
insert into R_Productos (P_Clave, P_ClaveTipo, P_ProdKit) values ('KIT', 'N', 1);
insert into R_Recetas (R_ClaveProd, R_Componente, R_CantidadReq) values ('KIT', 'C1', 2), ('KIT', 'C2', 0.5);
insert into R_DetVenta (DV_Empresa, DV_Suc, DV_Folio, DV_Fecha, DV_ClaveProd, DV_Cantidad)
  values (1, 5, 1, '2024-03-05 10:00:00', 'KIT', 3), (1, 5, 2, '2024-03-05 12:30:00', 'KIT', 1);
insert into R_TablaMovtos (T_ClaveMov, T_Folio, T_Receta, T_Tipo) values ('SR', 40, 1, '-');
