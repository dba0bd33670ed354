-- sp_CLS_CATALOGOS_GetCatalogoConceptosReferenciaSAT_ @TIPO (P perception, D deduction, C other) (CLS_GENERAL.GetCatalogoConceptosReferenciasSAT, NC510011):
-- the SAT keys a concept of the type may point at (CLAVE, DESCRIPCION), after the blank key of a concept that points at none.
SELECT '' AS CLAVE, 'NO APLICA' AS DESCRIPCION
UNION ALL SELECT CLAVE, DESCRIPCION FROM dbPERCDEDUSAT WHERE TIPO = @TIPO;
