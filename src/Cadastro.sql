CREATE TABLE Produtos (
    id INT IDENTITY(1,1) PRIMARY KEY,
    nome NVARCHAR(100) NOT NULL,
    preco DECIMAL(10,2) NOT NULL
)
GO
CREATE PROCEDURE selecionaProdutoPorID @codigo INT
AS
SELECT id, nome, preco FROM Produtos WHERE id = @codigo
