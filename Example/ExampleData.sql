-- The example's own data: the login ana (password ana123) and her adm_User row, the
-- application's operations with rights to butSalvare and butCauta only, and the definitions of
-- the detail fields on frmPrincipal.
CREATE LOGIN [ana] WITH PASSWORD = N'ana123'
INSERT INTO adm_User (NumeUtilizator, Status) VALUES ('ana', 1)
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (1, 'Exemplu', 'Exemplu.frmPrincipal', 0, 'a')
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (2, 'Salvare', 'butSalvare', 1, 'b')
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (3, 'Sterge', 'butSterge', 1, 'b')
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (4, 'Exemplu', 'Exemplu.frmPrincipal', 1, 'f')
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (5, 'Cautare', 'Exemplu.frmPrincipal.ucCautare', 4, 'f')
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (6, 'Cauta', 'butCauta', 5, 'b')
INSERT INTO admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip) VALUES (7, 'Goleste', 'butGoleste', 5, 'b')
INSERT INTO adm_Drepturi (IdUser, IdOperatie) VALUES (1, 2)
INSERT INTO adm_Drepturi (IdUser, IdOperatie) VALUES (1, 6)
INSERT INTO adm_TipDetaliu VALUES (1, 'Denumire', 0, 1, 3, 0, 'txtDenumire')
INSERT INTO adm_TipDetaliu VALUES (2, 'Cantitate', 0, 0, 1, 0, 'numCantitate')
INSERT INTO adm_TipDetaliu VALUES (3, 'Activ', 0, 0, 5, 0, 'chkActiv')
INSERT INTO adm_TipDetaliu VALUES (4, 'Data', 0, 0, 4, 0, 'dtpData')
GO
