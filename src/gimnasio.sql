-- The gimnasio database: only what frmAccesoGYM reads and writes.
CREATE TABLE dbo.Cliente (
    idCliente int NOT NULL PRIMARY KEY,
    Nombre nvarchar(150) NOT NULL,
    FechaAlta datetime NULL,
    Foto varbinary(max) NULL,
    ObservacionesCliente nvarchar(250) NULL,
    FechaProximoPago datetime NULL
)
GO
-- IndiceDerecho holds the enrolled template of the right index finger.
CREATE TABLE dbo.ClienteHuellaDigital (
    idCliente int NOT NULL,
    IndiceDerecho varbinary(max) NOT NULL
)
GO
-- Charges are positive amounts, payments negative ones.
CREATE TABLE dbo.ClienteMovimiento (
    idCliente int NOT NULL,
    Importe money NOT NULL
)
GO
CREATE TABLE dbo.ClienteAccesoGYM (
    idCliente int NOT NULL,
    FechaAcceso datetime NOT NULL DEFAULT (getdate())
)
GO
CREATE FUNCTION dbo.fnSaldoCliente (@idCliente int)
RETURNS money
AS
BEGIN
    RETURN (SELECT isnull(sum(Importe), 0) FROM dbo.ClienteMovimiento WHERE idCliente = @idCliente)
END
GO
