-- Data of the StartUp add-in: users, firms, who may use which firm and module, add-ins.
CREATE TABLE c_uzivatele (Jmeno TEXT, Profil TEXT);
INSERT INTO c_uzivatele VALUES ('Eva Malá', 'hlavni'), ('Jan Novák', 'hlavni');

CREATE TABLE c_firmy (Firma TEXT, Profil TEXT);
INSERT INTO c_firmy VALUES ('Alfa s.r.o.', 'hlavni'), ('Beta a.s.', 'hlavni'), ('Gama v.o.s.', 'hlavni');

-- Povolit_Firmy: the Firmy rows are an allow list; Povolit_moduly off: the Moduly rows deny.
CREATE TABLE Povolit_Zakazat (Povolit_Firmy BOOLEAN, Povolit_moduly BOOLEAN);
INSERT INTO Povolit_Zakazat VALUES (1, 0);

CREATE TABLE Firmy (Uzivatel TEXT, Firma TEXT, Profil TEXT);
INSERT INTO Firmy VALUES ('Jan Novák', 'Alfa s.r.o.', 'hlavni'), ('Jan Novák', 'Beta a.s.', 'hlavni');

CREATE TABLE Moduly (Uzivatel TEXT, Firma TEXT, Modul TEXT);
INSERT INTO Moduly VALUES ('Jan Novák', '<<vše>>', 'mzdy');

CREATE TABLE Nastaveni (Text_dokladu TEXT, [Text] TEXT);
INSERT INTO Nastaveni VALUES ('SlozkaDoplnky', '%UKAZKA%/Doplnky');

CREATE TABLE Doplnky (Doplnek TEXT, Soubor TEXT, Uzivatel TEXT, Firma TEXT, Profil TEXT, Udalostni BOOLEAN);
INSERT INTO Doplnky VALUES ('Objednávky', 'objednavky.mda', '<<vše>>', '<<vše>>', 'hlavni', 0);
