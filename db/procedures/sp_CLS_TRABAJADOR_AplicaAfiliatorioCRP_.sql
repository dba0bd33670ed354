-- sp_CLS_TRABAJADOR_AplicaAfiliatorioCRP_ @CLAVE_EMPRESA, @ANTERIOR, @NUEVA (CLS_TRABAJADOR.AplicaAfiliatorioCRP, NC100010): APLICA 1 when the two
-- branches of the company have different employer registrations.
SELECT CASE WHEN COALESCE((SELECT txt163 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND cve16 = @ANTERIOR), '')
  <> COALESCE((SELECT txt163 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND cve16 = @NUEVA), '') THEN 1 ELSE 0 END AS APLICA;
