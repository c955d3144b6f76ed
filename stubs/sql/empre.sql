-- The ERP system database ("Empre" connection string), in SQLite: only the tables and columns
-- that the project SQL reads (Permissoes.vb). Declared types are those of SQL Server, so that the
-- System.Data.SqlClient stand-in types values as SQL Server would; text compares ignoring case.

CREATE TABLE Utilizadores (
    Codigo NVARCHAR(20) COLLATE NOCASE,
    Administrador BIT
);

CREATE TABLE Permissoes (
    Utilizador NVARCHAR(20) COLLATE NOCASE,
    Perfil NVARCHAR(20) COLLATE NOCASE,
    Empresa NVARCHAR(20) COLLATE NOCASE
);

CREATE TABLE PermissoesVarPerfis (
    Perfil NVARCHAR(20) COLLATE NOCASE,
    Empresa NVARCHAR(20) COLLATE NOCASE,
    Entidade NVARCHAR(100) COLLATE NOCASE,
    Atributo NVARCHAR(100) COLLATE NOCASE,
    Operacao NVARCHAR(50) COLLATE NOCASE
);
