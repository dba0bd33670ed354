-- The companies that @USUARIO may choose; the clock screens call it as LORVAVEX, who sees them
-- all (CLS_RelojDataObject.GetCatalogoCompaniasPfl).
SELECT cve153 AS CLAVE, txt204 AS DESCRIPCION FROM dbENC102 WHERE @USUARIO IS NOT NULL ORDER BY cve153;
