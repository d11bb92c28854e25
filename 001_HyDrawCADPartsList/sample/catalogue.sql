-- Sample catalogue rows for part 001's jobs, for the data database HyDrawData.db (made by part
-- 002 from its scripts): a symbol library, a valve with two symbols, a pump and a filter element.
INSERT INTO Application (ApplicationID, ApplicationName) VALUES (41, 'Hydraulic');
INSERT INTO Library (LibraryID, LibraryName, ApplicationID, DatabaseName, SymbolLibraryPath, IsSubSystem) VALUES (1, 'Hydraulic Symbols', 41, 'HydraulicSymbols.db', 'Hydraulic', 0);
INSERT INTO ComponentTypeGroup (ComponentTypeGroupID, InternalName, GroupName, ApplicationID) VALUES (1, 'VALVE', 'Valves', 41), (2, 'PUMP', 'Pumps', 41), (3, 'FILTER', 'Filters', 41);
INSERT INTO ComponentType (ComponentTypeID, ComponentType, ComponentCode, ComponentTypeGroupID, ApplicationID, IsAccessory) VALUES (1, 'Directional Valve', 'DV', 1, 41, 0), (2, 'Pump', 'P', 2, 41, 0), (3, 'Filter Element', 'FE', 3, 41, 1);
INSERT INTO Property (PropertyID, ObjectKind, IsDesignProperty, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES (103, 'Component', 0, 'RatedPressure', 'Rated Pressure', 2, 1, 2);
INSERT INTO ComponentTypeProperty (ComponentTypeID, PropertyID, SortKey) VALUES (1, 1, 0), (1, 4, 1), (2, 1, 0), (2, 4, 1), (2, 103, 2), (3, 1, 0), (3, 4, 1);
INSERT INTO Manufacturer (ManufacturerID, Manufacturer) VALUES (1, 'Acme Hydraulics');
INSERT INTO ModelCode (ModelCodeID, ModelCode, ComponentTypeID, ApplicationID, ManufacturerID, BaseModel, PartNumber) VALUES (1, 'DV-10', 1, 41, 1, 'DV', 'AC-10'), (2, 'PU-20', 2, 41, 1, 'PU', 'AC-20'), (3, 'FE-10', 3, 41, 1, 'FE', 'AC-30');
INSERT INTO ModelPropertyValue (ModelCodeID, PropertyID, Value) VALUES (1, 4, 'Directional valve 4/3'), (2, 4, 'Gear pump'), (2, 103, '160'), (3, 4, 'Filter element 10 micron');
INSERT INTO ModelSymbol (ModelCodeID, SymbolName, LibraryID) VALUES (1, 'DV_2WAY', 1), (1, 'DV_3WAY', 1), (2, 'PUMP_FIXED', 1);
