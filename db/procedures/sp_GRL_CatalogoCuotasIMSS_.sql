-- sp_GRL_CatalogoCuotasIMSS_ (CLS_GENERAL.GetCatalogoCuotasIMSS, NC100010): the IMSS contribution percentages by date (dbENC14).
SELECT * FROM dbENC14 ORDER BY fha20;
