-- A small data set that a try can load: one user (user/password), one company, a few workers, one period.
INSERT INTO USUARIOS VALUES ('user', 'password', 'USR', 'Usuario de prueba', 'ADMIN');
