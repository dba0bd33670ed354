-- sp_CAT_GetRegPatronalSuc_ (CLS_GENERAL.GetCatRegPatronalSuc, NC580011): the employer registrations a branch may take (cve13), named.
SELECT cve13, cve13 || ' - ' || IFNULL(cve14, '') AS descripcion FROM dbENC128 ORDER BY cve13;
