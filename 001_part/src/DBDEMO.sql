CREATE TABLE TabAnagrafica (ID int IDENTITY(1,1) PRIMARY KEY, Codice varchar(20) NOT NULL UNIQUE, Cognome varchar(50), Nome varchar(50), DataNasc datetime, Indirizzo varchar(100), Telefono varchar(30), Appunti varchar(255), Valido bit);
CREATE TABLE TabTipoMovimenti (ID int IDENTITY(1,1) PRIMARY KEY, CodiceMov varchar(10) NOT NULL UNIQUE, DesMovimento varchar(50), TipoMov varchar(10));
CREATE TABLE TabMovimenti (ID int IDENTITY(1,1) PRIMARY KEY, Progressivo int, Codice varchar(20), DataMov datetime, NumRiga int, CodiceMov varchar(10), Qta varchar(20), Appunti varchar(255));
