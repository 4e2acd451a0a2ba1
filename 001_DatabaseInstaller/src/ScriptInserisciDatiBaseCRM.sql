-- Dati di base di una nuova azienda CRM
SET IDENTITY_INSERT [TipiAttivita] ON
INSERT INTO [TipiAttivita] ([IdTipoAttivita], [Descrizione]) VALUES
    (1, 'Telefonata'),
    (2, 'Appuntamento'),
    (3, 'Email'),
    (4, 'Offerta');
SET IDENTITY_INSERT [TipiAttivita] OFF
GO
