-- sp_CAT_GetRegPatronal_ @CLAVE_REGPAT (CLS_GENERAL.GetCatRegPatronal, NC570010, NC570011): the employer registrations (cve13), their wage zone (cve14),
-- premium (num156) and what NC570011 captures of each, described by its own description or else by the branch that holds it (txt8); all of them when
-- no key is given.
SELECT R.NUM_DOC, R.cve13, R.cve14, R.num156, IFNULL(R.txt8, S.txt12) AS txt8, R.txt10, R.txt323, R.txt324, R.txt320, R.txt321, R.txt322, R.num154,
  R.txt330, R.txt331, R.txt332, R.txt11, R.txt319, R.txt9, R.txt329 FROM dbENC128 R LEFT JOIN dbENC7 S ON S.txt163 = R.cve13
WHERE @CLAVE_REGPAT = '' OR R.cve13 = @CLAVE_REGPAT ORDER BY R.cve13;
