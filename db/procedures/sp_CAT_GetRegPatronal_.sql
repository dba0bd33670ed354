-- sp_CAT_GetRegPatronal_ @CLAVE_REGPAT (CLS_GENERAL.GetCatRegPatronal): the employer registrations (cve13), their risk class (cve14) and
-- premium (num156), with the branch that holds each (txt8); all of them when no key is given.
SELECT R.cve13, R.cve14, R.num156, S.txt12 AS txt8 FROM dbENC128 R LEFT JOIN dbENC7 S ON S.txt163 = R.cve13
WHERE @CLAVE_REGPAT = '' OR R.cve13 = @CLAVE_REGPAT ORDER BY R.cve13;
