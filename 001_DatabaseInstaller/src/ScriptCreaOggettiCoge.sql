-- Oggetti del database di una nuova azienda COGE (contabilita' generale)
CREATE TABLE [Esercizi] (
    [IdEsercizio] int IDENTITY(1,1) NOT NULL,
    [Anno] int NOT NULL,
    [DataInizio] datetime NOT NULL,
    [DataFine] datetime NOT NULL,
    [Chiuso] bit NOT NULL DEFAULT 0,
    CONSTRAINT [PK_Esercizi] PRIMARY KEY ([IdEsercizio])
)
GO
CREATE TABLE [PianoDeiConti] (
    [IdConto] int IDENTITY(1,1) NOT NULL,
    [Codice] nvarchar(20) NOT NULL,
    [Descrizione] nvarchar(100) NOT NULL,
    [Tipo] char(1) NOT NULL,
    CONSTRAINT [PK_PianoDeiConti] PRIMARY KEY ([IdConto]),
    CONSTRAINT [UQ_PianoDeiConti_Codice] UNIQUE ([Codice])
)
GO
CREATE TABLE [CausaliContabili] (
    [IdCausale] int IDENTITY(1,1) NOT NULL,
    [Codice] nvarchar(10) NOT NULL,
    [Descrizione] nvarchar(100) NOT NULL,
    CONSTRAINT [PK_CausaliContabili] PRIMARY KEY ([IdCausale])
)
GO
CREATE TABLE [Registrazioni] (
    [IdRegistrazione] int IDENTITY(1,1) NOT NULL,
    [IdEsercizio] int NOT NULL,
    [IdCausale] int NOT NULL,
    [DataRegistrazione] datetime NOT NULL,
    [Descrizione] nvarchar(200) NULL,
    CONSTRAINT [PK_Registrazioni] PRIMARY KEY ([IdRegistrazione]),
    CONSTRAINT [FK_Registrazioni_Esercizi] FOREIGN KEY ([IdEsercizio]) REFERENCES [Esercizi] ([IdEsercizio]),
    CONSTRAINT [FK_Registrazioni_CausaliContabili] FOREIGN KEY ([IdCausale]) REFERENCES [CausaliContabili] ([IdCausale])
)
GO
CREATE TABLE [MovimentiContabili] (
    [IdMovimento] int IDENTITY(1,1) NOT NULL,
    [IdRegistrazione] int NOT NULL,
    [IdConto] int NOT NULL,
    [Dare] decimal(18,2) NOT NULL DEFAULT 0,
    [Avere] decimal(18,2) NOT NULL DEFAULT 0,
    CONSTRAINT [PK_MovimentiContabili] PRIMARY KEY ([IdMovimento]),
    CONSTRAINT [FK_MovimentiContabili_Registrazioni] FOREIGN KEY ([IdRegistrazione]) REFERENCES [Registrazioni] ([IdRegistrazione]),
    CONSTRAINT [FK_MovimentiContabili_PianoDeiConti] FOREIGN KEY ([IdConto]) REFERENCES [PianoDeiConti] ([IdConto])
)
GO
