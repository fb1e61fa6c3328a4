USE [{NOME_BANCO}]
GO
UPDATE configs SET valor = '2' WHERE codigo = 1
