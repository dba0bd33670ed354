-- sp_CLS_CATALOGOS_GetCatalogoSTPSOcupaciones_ (CLS_CATALOGOS.GetCatalogoSTPSOcupaciones): the STPS occupations.
SELECT CLAVE, CLAVE || ' - ' || DESCRIPCION AS CLAVE_DESCRIPCION FROM dbSTPSOcupaciones ORDER BY CLAVE;
