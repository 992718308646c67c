-- An add-in of the bank: its version and the registry entries that it asks for.
CREATE TABLE Verze (Verze INTEGER, ReferenceName BOOLEAN, Udalostni BOOLEAN);
INSERT INTO Verze VALUES (2, 0, 0);

CREATE TABLE USysRegInfo (Subkey TEXT, Type INTEGER, ValName TEXT, Value TEXT);
INSERT INTO USysRegInfo VALUES
    ('HKEY_CURRENT_ACCESS_PROFILE\Menu Add-Ins\Objednávky', 0, '', ''),
    ('HKEY_CURRENT_ACCESS_PROFILE\Menu Add-Ins\Objednávky', 1, 'Expression', '=Objednavky()'),
    ('HKEY_CURRENT_ACCESS_PROFILE\Menu Add-Ins\Objednávky', 1, 'Library', '|ACCDIR\objednavky.mda'),
    ('HKEY_CURRENT_ACCESS_PROFILE\Vario Add-Ins\Objednávky', 0, '', '');
