-- The sample workbook for the ODBC stand-in: an SQLite file with one table per sheet, named as the
-- Excel driver names sheets (with a trailing $). setup.sh makes work/parts.xlsx from it.
CREATE TABLE [Parts$] ([ID] TEXT, [Name] TEXT, [Maker] TEXT, [PartNo] TEXT, [Colour] TEXT, [Note] TEXT);
INSERT INTO [Parts$] VALUES ('P1', 'Pump', 'Acme & Sons', 'P1-A', 'Red', 'Keep dry.');
INSERT INTO [Parts$] VALUES ('P1', 'Pump', 'Acme & Sons', 'P1-B', 'Blue', 'Keep dry.');
INSERT INTO [Parts$] VALUES ('P2', 'Valve', 'Brass Works', 'P2-A', 'Brass', NULL);
CREATE TABLE [Mapping$] ([InternalID] TEXT, [AuthorITID] TEXT);
