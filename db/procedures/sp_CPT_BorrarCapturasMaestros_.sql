-- sp_CPT_BorrarCapturasMaestros_ @IDREG (CLS_GENERAL.BorrarCapturasMaestros).
DELETE FROM dbCAPTURASMAESTROS WHERE ID = @IDREG;
