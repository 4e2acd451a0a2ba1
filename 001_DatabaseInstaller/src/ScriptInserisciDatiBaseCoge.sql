-- Dati di base di una nuova azienda COGE
SET IDENTITY_INSERT [Esercizi] ON
INSERT INTO [Esercizi] ([IdEsercizio], [Anno], [DataInizio], [DataFine], [Chiuso]) VALUES (1, 2026, '20260101', '20261231', 0);
SET IDENTITY_INSERT [Esercizi] OFF
GO
SET IDENTITY_INSERT [PianoDeiConti] ON
INSERT INTO [PianoDeiConti] ([IdConto], [Codice], [Descrizione], [Tipo]) VALUES
    (1, '01', 'Attivita''', 'P'),
    (2, '01.01', 'Cassa', 'P'),
    (3, '01.02', 'Banca c/c', 'P'),
    (4, '02', 'Passivita''', 'P'),
    (5, '02.01', 'Fornitori', 'P'),
    (6, '03', 'Costi', 'E'),
    (7, '04', 'Ricavi', 'E');
SET IDENTITY_INSERT [PianoDeiConti] OFF
GO
SET IDENTITY_INSERT [CausaliContabili] ON
INSERT INTO [CausaliContabili] ([IdCausale], [Codice], [Descrizione]) VALUES
    (1, 'FA', 'Fattura di acquisto'),
    (2, 'FV', 'Fattura di vendita'),
    (3, 'GC', 'Giroconto');
SET IDENTITY_INSERT [CausaliContabili] OFF
GO
