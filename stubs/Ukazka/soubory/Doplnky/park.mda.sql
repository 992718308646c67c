-- Version of the add-in: newer than the one in the application folder.
CREATE TABLE Verze (Verze INTEGER);
INSERT INTO Verze VALUES (2);
