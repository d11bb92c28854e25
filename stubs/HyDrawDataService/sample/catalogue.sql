-- A small sample catalogue for the online catalogue service stand-in, in part 002's schema (see
-- 002_HyDrawDataManagerForApp/src/Schema): run it once on a new catalogue with
--   mono bin/service/HyDrawDataService.exe <catalogue folder> --rows stubs/HyDrawDataService/sample/catalogue.sql
-- Values are in the database's units (metric: bar, l/min, mm). Makers and models are made up.
INSERT INTO Application (ApplicationID, ApplicationName) VALUES (41, 'Hydraulic');
INSERT INTO Library (LibraryID, LibraryName, ApplicationID) VALUES (1, 'Hydraulic', 41);
INSERT INTO ComponentTypeGroup (ComponentTypeGroupID, InternalName, GroupName, ApplicationID, MediumCode) VALUES
(1, 'Valves', 'Valves', 41, 'H'),
(2, 'PumpMotorAdaptors', 'Pump-motor adaptors', 41, '');
INSERT INTO ComponentType (ComponentTypeID, ComponentType, ComponentCode, Category, ComponentTypeGroupID, ApplicationID) VALUES
(1, 'Relief Valve', 'V', 'Valves', 1, 41),
(2, 'Pump Motor Adaptor', 'PMA', 'Adaptors', 2, 41);
INSERT INTO Property (PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES
(101, 'Pressure', 'Maximum pressure', 2, 1, 1),
(102, 'Flow', 'Maximum flow', 2, 2, 2),
(103, 'PumpMount', 'Pump mount', 1, 0, 3),
(104, 'FrameSize', 'Motor frame size', 1, 0, 4);
INSERT INTO ComponentTypeProperty (ComponentTypeID, PropertyID, SortKey) VALUES
(1, 101, 1), (1, 102, 2), (2, 103, 1), (2, 104, 2), (2, 5, 3);
INSERT INTO Manufacturer (ManufacturerID, Manufacturer) VALUES (1, 'Acme Hydraulics'), (2, 'Northwind Fluid Power');
INSERT INTO ModelCode (ModelCodeID, ModelCode, ComponentTypeID, ApplicationID, ManufacturerID, BaseModel, PartNumber) VALUES
(1, 'RV-100', 1, 41, 1, 'RV', 'A-1001'),
(2, 'RV-200', 1, 41, 1, 'RV', 'A-1002'),
(3, 'CV-50', 1, 41, 2, 'CV', 'N-50'),
(4, 'PMA-184', 2, 41, 2, 'PMA', 'N-184'),
(5, 'PMA-215', 2, 41, 2, 'PMA', 'N-215');
INSERT INTO ModelPropertyValue (ModelCodeID, PropertyID, Value) VALUES
(1, 101, '210'), (1, 102, '40'),
(2, 101, '350'), (2, 102, '80'),
(3, 101, '140'), (3, 102, '20'),
(4, 103, 'SAE A'), (4, 104, '184TC'), (4, 5, '127'),
(5, 103, 'SAE B'), (5, 104, '215TC'), (5, 5, '150');
INSERT INTO ModelSymbol (ModelCodeID, SymbolName, LibraryID) VALUES
(1, 'RELIEF_VALVE', 1), (2, 'RELIEF_VALVE', 1), (3, 'RELIEF_VALVE', 1), (4, 'PUMP_MOTOR_ADAPTOR', 1), (5, 'PUMP_MOTOR_ADAPTOR', 1);
INSERT INTO DocumentFolder (FolderID, FolderName, FolderPath, isWebFolder) VALUES (1, 'relief-valves', 'http://localhost/datasheets', 1);
INSERT INTO Document (DocumentID, FileName, Description, DocCategory, FolderID) VALUES
(1, 'RV-200.pdf', 'DATA SHEET', 'Data sheet', 1),
(2, 'RV-200-manual.pdf', 'Manual', 'Manual', 1);
INSERT INTO ModelDocument (ModelCodeID, DocumentID) VALUES (2, 1), (2, 2);
