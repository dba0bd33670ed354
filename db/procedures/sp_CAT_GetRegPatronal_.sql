-- sp_CAT_GetRegPatronal_ @CLAVE_REGPAT (CLS_GENERAL.GetCatRegPatronal, NC570010, NC570011): the employer registrations (cve13), their wage zone (cve14),
-- premium (num156) and what NC570011 captures of each ('' where not kept), described by its own description or else by the first branch (dbENC7) that
-- names it (txt8), one row a registration however many branches name it; all of them when no key is given.
SELECT R.NUM_DOC, R.cve13, R.cve14, R.num156, IFNULL(R.txt8, (SELECT S.txt12 FROM dbENC7 S WHERE S.txt163 = R.cve13 ORDER BY S.cve16 LIMIT 1)) AS txt8, IFNULL(R.txt10, '') AS txt10, IFNULL(R.txt323, '') AS txt323, IFNULL(R.txt324, '') AS txt324, IFNULL(R.txt320, '') AS txt320, IFNULL(R.txt321, '') AS txt321,
  IFNULL(R.txt322, '') AS txt322, IFNULL(R.num154, '') AS num154, IFNULL(R.txt330, '') AS txt330, IFNULL(R.txt331, '') AS txt331, IFNULL(R.txt332, '') AS txt332,
  IFNULL(R.txt11, '') AS txt11, IFNULL(R.txt319, '') AS txt319, IFNULL(R.txt9, '') AS txt9, IFNULL(R.txt329, '') AS txt329 FROM dbENC128 R
WHERE @CLAVE_REGPAT = '' OR R.cve13 = @CLAVE_REGPAT ORDER BY R.cve13;
