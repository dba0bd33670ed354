-- sp_CAP_BorraPeriodoPrms_ @clave_empresa, @id (NC470010): deletes the company's period whose idDet (vwCALENDARIOS) is @id, and its flags.
DELETE FROM dbENC45 WHERE NUM_DOC = (SELECT D.num49 FROM dbDET46 D INNER JOIN dbENC46 E ON E.NUM_DOC = D.NUM_DOC WHERE D.rowid = @id AND E.CLAVE_EMPRESA = @clave_empresa)
  AND (SELECT COUNT(*) FROM dbDET46 WHERE num49 = dbENC45.NUM_DOC) = 1;
DELETE FROM dbDET46 WHERE rowid = @id AND NUM_DOC IN (SELECT NUM_DOC FROM dbENC46 WHERE CLAVE_EMPRESA = @clave_empresa);
