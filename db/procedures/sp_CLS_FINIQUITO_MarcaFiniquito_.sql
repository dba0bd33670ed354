-- sp_CLS_FINIQUITO_MarcaFiniquito_ @ID_FINIQUITO, @VALOR (CLS_FINIQUITO.MarcaFiniquito): the settlement is marked calculated (an empty
-- @VALOR, after a calculation) or with @VALOR (NO once a concept changed: it is to be calculated again).
UPDATE dbFINIQUITOS SET CALCULADO = CASE WHEN IFNULL(@VALOR, '') = '' THEN 'SI' ELSE @VALOR END WHERE ID = @ID_FINIQUITO;
