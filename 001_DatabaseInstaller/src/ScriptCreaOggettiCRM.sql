-- Oggetti del database di una nuova azienda CRM
CREATE TABLE [Clienti] (
    [IdCliente] int IDENTITY(1,1) NOT NULL,
    [RagioneSociale] nvarchar(100) NOT NULL,
    [PartitaIva] nvarchar(16) NULL,
    [Email] nvarchar(100) NULL,
    CONSTRAINT [PK_Clienti] PRIMARY KEY ([IdCliente])
)
GO
CREATE TABLE [TipiAttivita] (
    [IdTipoAttivita] int IDENTITY(1,1) NOT NULL,
    [Descrizione] nvarchar(50) NOT NULL,
    CONSTRAINT [PK_TipiAttivita] PRIMARY KEY ([IdTipoAttivita])
)
GO
CREATE TABLE [Attivita] (
    [IdAttivita] int IDENTITY(1,1) NOT NULL,
    [IdCliente] int NOT NULL,
    [IdTipoAttivita] int NOT NULL,
    [DataAttivita] datetime NOT NULL,
    [Note] nvarchar(500) NULL,
    CONSTRAINT [PK_Attivita] PRIMARY KEY ([IdAttivita]),
    CONSTRAINT [FK_Attivita_Clienti] FOREIGN KEY ([IdCliente]) REFERENCES [Clienti] ([IdCliente]),
    CONSTRAINT [FK_Attivita_TipiAttivita] FOREIGN KEY ([IdTipoAttivita]) REFERENCES [TipiAttivita] ([IdTipoAttivita])
)
GO
