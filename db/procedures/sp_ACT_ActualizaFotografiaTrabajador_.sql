-- sp_ACT_ActualizaFotografiaTrabajador_ @CLAVE_TRABAJADOR, @foto (COMPRIME_FOTOS, NC370010): the worker's photo, as sp_CLS_TRABAJADOR_InsertFotografia_.
UPDATE dbENC77 SET FOTO = @foto WHERE cve107 = @CLAVE_TRABAJADOR;
