-- Workgroup file of the data folder: the accounts that may open Vario's data.
CREATE TABLE MSysAccounts (Name TEXT, Password TEXT);
INSERT INTO MSysAccounts VALUES ('Admin', ''), ('Eva Malá', 'eva'), ('Jan Novák', 'jan');
