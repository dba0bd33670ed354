-- sp_ProceduresDb_GetEntityObject @ID (CLS_ProceduresDbBAL.GetEntityObjects): the registered procedure of the id.
SELECT ID, NAME FROM dbPROCEDURESDB WHERE ID = @ID;
