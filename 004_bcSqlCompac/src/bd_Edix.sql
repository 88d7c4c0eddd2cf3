-- Schema of the tables cl_Consultas reads from the SQL Server whose connection string is CadenaEdix.
CREATE TABLE Tbl_Magento (UsuarioMagento NVARCHAR(100), PasswordMagento NVARCHAR(100));
CREATE TABLE Tbl_URLs (URL NVARCHAR(400), Metodo NVARCHAR(20));
