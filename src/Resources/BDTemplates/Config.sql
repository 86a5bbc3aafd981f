-- Config.accdb: the program's own settings (SQLite file read through the OleDb stand-in).
-- Columns 1 and 2 are read by position. Version_BD '4,0' is the last schema upgrade Modificacion_BD knows.
CREATE TABLE Configuracion (ID INTEGER PRIMARY KEY AUTOINCREMENT, Actualizacion DATETIME, Upgrade TEXT(255) COLLATE NOCASE, Version TEXT(255) COLLATE NOCASE, Version_BD TEXT(255) COLLATE NOCASE, Modo_Inventario TEXT(50) COLLATE NOCASE);
INSERT INTO Configuracion (Actualizacion, Upgrade, Version, Version_BD, Modo_Inventario) VALUES ('2000-01-01 00:00:00', 'No', '', '4,0', 'Tradicional');
