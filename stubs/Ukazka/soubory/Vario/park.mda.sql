-- Version of the add-in.
CREATE TABLE Verze (Verze INTEGER);
INSERT INTO Verze VALUES (1);
