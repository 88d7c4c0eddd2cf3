-- Schema of bd_OrdenInventario.sdf, the database cl_Consultas opens in the program's base directory.
-- Lave and Clave stay empty until the user sets the key.
CREATE TABLE tbl_parametrosSAP (
    NAME NVARCHAR(50) NOT NULL PRIMARY KEY,
    ASHOST NVARCHAR(100),
    SYSNR NVARCHAR(10),
    SYSID NVARCHAR(10),
    USER NVARCHAR(50),
    PASSWD NVARCHAR(50),
    CLIENT NVARCHAR(10),
    LANG NVARCHAR(10),
    POOL_SIZE NVARCHAR(10),
    IDLE_TIMEOUT NVARCHAR(10),
    Lave NVARCHAR(100),
    Clave NVARCHAR(100)
);
INSERT INTO tbl_parametrosSAP (NAME, ASHOST, SYSNR, SYSID, USER, PASSWD, CLIENT, LANG, POOL_SIZE, IDLE_TIMEOUT)
VALUES ('SAP', 'localhost', '00', 'SAP', 'RFC', '', '100', 'ES', '5', '600');

CREATE TABLE Tbl_ParametrosSqlServer (
    PeriodicidadEnSegundos INT,
    EsperaEnSegundos INT,
    CadenaEdix NVARCHAR(400),
    PaqueteDeRegistros INT
);
INSERT INTO Tbl_ParametrosSqlServer VALUES (3600, 60, 'Data Source=127.0.0.1,1433;Initial Catalog=Edix;User ID=edix;Password=;Encrypt=False', 100);

CREATE TABLE tbl_Corridas (
    UltimaCorrida DATETIME,
    FechaProgramada DATETIME
);
INSERT INTO tbl_Corridas VALUES ('2020-01-01 00:00:00', '2020-01-01 02:00:00');

CREATE TABLE tbl_ClavesDeEstado (Estado NVARCHAR(100), Clave NVARCHAR(10));
CREATE TABLE tbl_MetDePago (ClavesMadketing NVARCHAR(100), Clave NVARCHAR(10));
CREATE TABLE tbl_UsoCFDI (Descripcion NVARCHAR(200), Clave NVARCHAR(10));
CREATE TABLE tbl_ClavePaises (ClaveMadkting NVARCHAR(10), ClaveSAP NVARCHAR(10));
