CREATE TABLE configs (codigo NUMBER(10) NOT NULL PRIMARY KEY, valor VARCHAR2(100))
GO
CREATE TABLE arquivo_fotos (codigo NUMBER(10) NOT NULL PRIMARY KEY, dados BLOB)
GO
INSERT INTO configs (codigo, valor) VALUES (1, '1')
