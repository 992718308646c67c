-- Workgroup file of the add-ins' data: Admin with an empty password.
CREATE TABLE MSysAccounts (Name TEXT, Password TEXT);
INSERT INTO MSysAccounts VALUES ('Admin', '');
