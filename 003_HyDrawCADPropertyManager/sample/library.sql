-- Library rows for part 003's jobs on sample/palette.dwg, in part 002's schema (run once on a new
-- data database, e.g. with sqlite3 on CUtility.DataPath/HyDrawData.db). Values in the database's
-- units (metric: bar, l/min, mm). Makers and models are made up.
INSERT INTO Application (ApplicationID, ApplicationName) VALUES (41, 'Hydraulic');
INSERT INTO Library (LibraryID, LibraryName, ApplicationID) VALUES (1, 'Hydraulic', 41);
INSERT INTO ComponentTypeGroup (ComponentTypeGroupID, InternalName, GroupName, ApplicationID, MediumCode) VALUES (1, 'Valves', 'Valves', 41, 'H'), (2, 'Filters', 'Filters', 41, 'F');
INSERT INTO ComponentType (ComponentTypeID, ComponentType, ComponentCode, Category, ComponentTypeGroupID, ApplicationID) VALUES
(1, 'Relief Valve', 'V', 'Valves', 1, 41), (2, 'Filter Element', 'FE', 'Filters', 2, 41);
INSERT INTO Property (PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES
(101, 'Pressure', 'Maximum pressure', 2, 1, 1), (102, 'Flow', 'Maximum flow', 2, 2, 2), (103, 'Description', 'Description', 1, 0, 3);
INSERT INTO ComponentTypeProperty (ComponentTypeID, PropertyID, SortKey) VALUES (1, 101, 1), (1, 102, 2), (1, 103, 3), (2, 103, 1);
INSERT INTO Manufacturer (ManufacturerID, Manufacturer) VALUES (1, 'Acme Hydraulics'), (2, 'Northwind Fluid Power');
INSERT INTO ModelCode (ModelCodeID, ModelCode, ComponentTypeID, ApplicationID, ManufacturerID, BaseModel, PartNumber) VALUES
(1, 'RV-100', 1, 41, 1, 'RV', 'A-1001'), (2, 'RV-200', 1, 41, 1, 'RV', 'A-1002'), (3, 'FE-10', 2, 41, 2, 'FE', 'N-10');
INSERT INTO ModelPropertyValue (ModelCodeID, PropertyID, Value) VALUES
(1, 101, '210'), (1, 102, '40'), (1, 103, 'Relief valve'), (2, 101, '350'), (2, 102, '80'), (2, 103, 'Relief valve HP'), (3, 103, '10 micron element');
INSERT INTO ModelSymbol (ModelCodeID, SymbolName, LibraryID) VALUES (1, 'RELIEF_VALVE', 1), (2, 'RELIEF_VALVE', 1);
INSERT INTO DocumentFolder (FolderID, FolderName, FolderPath, isWebFolder) VALUES (1, 'relief-valves', 'http://localhost/datasheets', 1);
INSERT INTO Document (DocumentID, FileName, Description, DocCategory, FolderID) VALUES (1, 'RV-200.pdf', 'DATA SHEET', 'Data sheet', 1);
INSERT INTO ModelDocument (ModelCodeID, DocumentID) VALUES (2, 1);
-- Pressure lines of steel pipe (outer diameter and wall), and port sizes.
INSERT INTO ConnectionType (ConnectionTypeID, InternalName, DisplayName, ApplicationID) VALUES (1, 'Pressure', 'Pressure', 41);
INSERT INTO ConnectionTypeLineType (ConnectionTypeID, LineTypeID) VALUES (1, 1);
INSERT INTO Property (PropertyID, ObjectKind, IsDesignProperty, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES
(201, 'Connection', 0, 'OD', 'Outer Diameter', 2, 3, 1), (202, 'Connection', 0, 'WallThickness', 'Wall Thickness', 2, 3, 2),
(203, 'Connection', 0, 'RatedPressure', 'Rated Pressure', 2, 1, 3), (204, 'Connection', 0, 'LineType', 'Line Type', 1, 0, 0),
(211, 'Connection', 1, 'DesignFlow', 'Design Flow', 2, 2, 1), (212, 'Connection', 1, 'DesignPressure', 'Design Pressure', 2, 1, 2),
(213, 'Connection', 1, 'DesignVelocity', 'Design Velocity', 2, 0, 3);
INSERT INTO ConnectionPropertyLink (ConnectionTypeID, LineTypeID, Scope, PropertyID) VALUES
(0, 1, '', 201), (0, 1, '', 202), (0, 1, '', 203), (1, 0, '', 204), (1, 0, '', 211), (1, 0, '', 212), (1, 0, '', 213);
INSERT INTO PipeTube (LineID, LineTypeID, Material) VALUES (1, 1, 'Steel'), (2, 1, 'Steel'), (3, 1, 'Steel');
INSERT INTO PipeTubeValue (LineID, PropertyID, Value) VALUES
(1, 201, 13.7), (1, 202, 2.24), (1, 203, 400), (2, 201, 21.3), (2, 202, 2.77), (2, 203, 350), (3, 201, 33.4), (3, 202, 3.38), (3, 203, 300);
INSERT INTO PortSize (PortSizeID, PortType, PortSize, Description, RatedPressure, PressureLineMaxFlow, ReturnLineMaxFlow) VALUES
(1, 'SAE', '1/4', 'SAE 1/4 port', 350, 15, 25), (2, 'SAE', '1/2', 'SAE 1/2 port', 350, 45, 75), (3, 'SAE', '3/4', 'SAE 3/4 port', 350, 90, 150);
