-- Library rows for part 003's jobs on sample/palette.dwg, in part 002's schema (run once on a new
-- data database, e.g. with sqlite3 on CUtility.DataPath/HyDrawData.db). Values in the database's
-- units (metric: bar, l/min, mm). Makers and models are made up. Rows already there (a
-- catalogue of the tests' own) are kept.
INSERT OR IGNORE INTO Application (ApplicationID, ApplicationName) VALUES (41, 'Hydraulic');
INSERT OR IGNORE INTO Library (LibraryID, LibraryName, ApplicationID) VALUES (11, 'Hydraulic', 41);
INSERT OR IGNORE INTO ComponentTypeGroup (ComponentTypeGroupID, InternalName, GroupName, ApplicationID, MediumCode) VALUES (11, 'Valves', 'Valves', 41, 'H'), (12, 'Filters', 'Filters', 41, 'F');
INSERT OR IGNORE INTO ComponentType (ComponentTypeID, ComponentType, ComponentCode, Category, ComponentTypeGroupID, ApplicationID, IsAccessory) VALUES
(11, 'Relief Valve', 'V', 'Valves', 11, 41, 0), (12, 'Filter Element', 'FE', 'Filters', 12, 41, 1);
INSERT OR IGNORE INTO Property (PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES
(111, 'Pressure', 'Maximum pressure', 2, 1, 1), (112, 'Flow', 'Maximum flow', 2, 2, 2);
INSERT OR IGNORE INTO ComponentTypeProperty (ComponentTypeID, PropertyID, SortKey) VALUES (11, 111, 1), (11, 112, 2), (11, 4, 3), (12, 4, 1),
(11, 1, 0), (11, 2, 0), (11, 3, 0), (12, 1, 0), (12, 2, 0), (12, 3, 0);
INSERT OR IGNORE INTO Manufacturer (ManufacturerID, Manufacturer) VALUES (1, 'Acme Hydraulics'), (12, 'Northwind Fluid Power');
INSERT OR IGNORE INTO ModelCode (ModelCodeID, ModelCode, ComponentTypeID, ApplicationID, ManufacturerID, BaseModel, PartNumber) VALUES
(11, 'RV-100', 11, 41, 1, 'RV', 'A-1001'), (12, 'RV-200', 11, 41, 1, 'RV', 'A-1002'), (13, 'FE-10', 12, 41, 12, 'FE', 'N-10');
INSERT OR IGNORE INTO ModelPropertyValue (ModelCodeID, PropertyID, Value) VALUES
(11, 111, '210'), (11, 112, '40'), (11, 4, 'Relief valve'), (12, 111, '350'), (12, 112, '80'), (12, 4, 'Relief valve HP'), (13, 4, '10 micron element');
-- RV-200 comes with one filter element.
INSERT OR IGNORE INTO ModelAccessory (ModelCodeID, AccessoryModelCodeID, Quantity) VALUES (12, 13, 1);
INSERT OR IGNORE INTO ModelSymbol (ModelCodeID, SymbolName, LibraryID) VALUES (11, 'RELIEF_VALVE', 11), (12, 'RELIEF_VALVE', 11);
INSERT OR IGNORE INTO DocumentFolder (FolderID, FolderName, FolderPath, isWebFolder) VALUES (1, 'relief-valves', 'http://localhost/datasheets', 1);
INSERT OR IGNORE INTO Document (DocumentID, FileName, Description, DocCategory, FolderID) VALUES (1, 'RV-200.pdf', 'DATA SHEET', 'Data sheet', 1);
INSERT OR IGNORE INTO ModelDocument (ModelCodeID, DocumentID) VALUES (12, 1);
-- Pressure lines of steel pipe (outer diameter and wall, with the design data of a pipe), and port sizes.
INSERT OR IGNORE INTO ConnectionType (ConnectionTypeID, InternalName, DisplayName, ApplicationID) VALUES (1, 'Pressure', 'Pressure', 41);
INSERT OR IGNORE INTO ConnectionTypeLineType (ConnectionTypeID, LineTypeID) VALUES (1, 1);
INSERT OR IGNORE INTO Property (PropertyID, ObjectKind, IsDesignProperty, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES
(201, 'Connection', 0, 'OD', 'Outer Diameter', 2, 3, 1), (202, 'Connection', 0, 'WallThickness', 'Wall Thickness', 2, 3, 2),
(203, 'Connection', 0, 'RatedPressure', 'Rated Pressure', 2, 1, 3), (204, 'Connection', 0, 'LineType', 'Line Type', 1, 0, 0),
(211, 'Connection', 1, 'DesignFlow', 'Design Flow', 2, 2, 1), (212, 'Connection', 1, 'DesignPressure', 'Design Pressure', 2, 1, 2),
(213, 'Connection', 1, 'DesignVelocity', 'Design Velocity', 2, 0, 3);
INSERT OR IGNORE INTO ConnectionPropertyLink (ConnectionTypeID, LineTypeID, Scope, PropertyID) VALUES
(0, 1, '', 201), (0, 1, '', 202), (0, 1, '', 203), (1, 0, '', 204), (1, 0, '', 211), (1, 0, '', 212), (1, 0, '', 213),
(0, 1, '', 211), (0, 1, '', 212), (0, 1, '', 213);
INSERT OR IGNORE INTO PipeTube (LineID, LineTypeID, Material) VALUES (1, 1, 'Steel'), (2, 1, 'Steel'), (3, 1, 'Steel');
INSERT OR IGNORE INTO PipeTubeValue (LineID, PropertyID, Value) VALUES
(1, 201, 13.7), (1, 202, 2.24), (1, 203, 400), (2, 201, 21.3), (2, 202, 2.77), (2, 203, 350), (3, 201, 33.4), (3, 202, 3.38), (3, 203, 300);
INSERT OR IGNORE INTO PortSize (PortSizeID, PortType, PortSize, Description, RatedPressure, PressureLineMaxFlow, ReturnLineMaxFlow) VALUES
(1, 'SAE', '1/4', 'SAE 1/4 port', 350, 15, 25), (2, 'SAE', '1/2', 'SAE 1/2 port', 350, 45, 75), (3, 'SAE', '3/4', 'SAE 3/4 port', 350, 90, 150);
