-- sp_CLS_CATALOGOS_GetCatalogoTiposJornada_ (CLS_CATALOGOS.GetCatalogoTiposJornada, NC100010): the SAT's kinds of working day (ID, DESCRIPCION).
SELECT ID, DESCRIPCION FROM dbTIPOSJORNADA ORDER BY ID;
