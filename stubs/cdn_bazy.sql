-- Stand-in for the accounting program's SQL Server configuration database: the plainest schema
-- of CDN.Bazy that the program reads, on MariaDB, and the user the program connects as.
CREATE DATABASE IF NOT EXISTS CDN;
CREATE TABLE IF NOT EXISTS CDN.Bazy (
  Baz_BazID INT AUTO_INCREMENT PRIMARY KEY,
  Baz_Nazwa VARCHAR(255) NOT NULL,
  Baz_NazwaBazy VARCHAR(255) NOT NULL,
  Baz_Nieaktywna TINYINT NOT NULL DEFAULT 0
);
CREATE USER IF NOT EXISTS 'jk'@'127.0.0.1';
GRANT ALL ON CDN.* TO 'jk'@'127.0.0.1';
