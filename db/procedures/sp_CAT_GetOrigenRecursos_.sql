-- sp_CAT_GetOrigenRecursos_ (CLS_GENERAL.GetOrigenRecursos, NC560011): the origins of a company's resources (CLAVE, DESCRIPCION).
SELECT CLAVE, DESCRIPCION FROM dbORIGENRECURSOS ORDER BY ID;
