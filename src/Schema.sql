-- Schema of the program's database (SQLite dialect); the build makes the empty SW700Net.accdb from it.
CREATE TABLE Centrali (
    NumeroCentrale INTEGER NOT NULL PRIMARY KEY,
    Descrizione TEXT,
    Porta INTEGER,
    Online BOOLEAN
);

CREATE TABLE Sensori (
    NumeroCentrale INTEGER NOT NULL,
    NumeroSensore INTEGER NOT NULL,
    Nome TEXT,
    Unita TEXT,
    Tipo INTEGER,
    FsMin REAL,
    FsMax REAL,
    Soglia0 REAL,
    Soglia1 REAL,
    Soglia2 REAL,
    Uscita0 INTEGER,
    Uscita1 INTEGER,
    Uscita2 INTEGER,
    FaultOut INTEGER,
    Peso0 INTEGER,
    Peso1 INTEGER,
    Peso2 INTEGER,
    Zona INTEGER,
    AbilFlag INTEGER,
    Stato INTEGER,
    Allarmato INTEGER,
    Valore REAL,
    UpdateFlag INTEGER,
    PRIMARY KEY (NumeroCentrale, NumeroSensore)
);

CREATE TABLE Eventi (
    Id INTEGER PRIMARY KEY AUTOINCREMENT,
    NumeroCentrale INTEGER,
    Data DATETIME,
    DataTesto TEXT,
    Progressivo INTEGER,
    TipoEvento INTEGER,
    Numero INTEGER,
    Valore REAL,
    Testo TEXT
);
CREATE INDEX EventiCentraleData ON Eventi (NumeroCentrale, Data);

CREATE TABLE StoricoValori (
    Id INTEGER PRIMARY KEY AUTOINCREMENT,
    NumeroCentrale INTEGER,
    NumeroSensore INTEGER,
    DataOra DATETIME,
    Valore REAL
);
CREATE INDEX StoricoSensoreData ON StoricoValori (NumeroCentrale, NumeroSensore, DataOra);

CREATE TABLE TipiEvento (
    Tipo INTEGER NOT NULL PRIMARY KEY,
    Descrizione TEXT,
    HaSensore BOOLEAN
);
INSERT INTO TipiEvento (Tipo, Descrizione, HaSensore) VALUES
    (1, 'Alarm', 1),
    (2, 'Alarm return', 1),
    (3, 'Alarm reset', 0),
    (4, 'Sensor enabling', 1),
    (5, 'Sensor disabling', 1),
    (6, 'Fault over', 1),
    (7, 'Fault under', 1),
    (8, 'Pre-alarm 1', 1),
    (9, 'Pre-alarm 2', 1),
    (10, 'Control panel power on', 0),
    (11, 'No mains', 0),
    (12, 'Mains return', 0),
    (13, 'Overflow', 1),
    (14, 'Underflow', 1),
    (15, 'Board enabling', 0),
    (16, 'Board disabling', 0);

CREATE TABLE EMail (
    Utente TEXT NOT NULL PRIMARY KEY,
    EMail TEXT
);

CREATE TABLE EventiAbilitati (
    Utente TEXT NOT NULL,
    TipoEvento INTEGER NOT NULL,
    PRIMARY KEY (Utente, TipoEvento)
);

CREATE TABLE InvioEMail (
    Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Utente TEXT,
    IndirizzoEMail TEXT,
    Soggetto TEXT,
    Messaggio TEXT,
    NrTentativi INTEGER
);

-- Autenticazione is written as -1/0: a BOOLEAN column keeps it as True/False, which reads as 1/0 too.
CREATE TABLE EMailConfig (
    Id INTEGER PRIMARY KEY AUTOINCREMENT,
    NomeMittente TEXT,
    EmailMittente TEXT,
    SMTP TEXT,
    Autenticazione BOOLEAN,
    NomeAccount TEXT,
    PasswordAccount TEXT
);
