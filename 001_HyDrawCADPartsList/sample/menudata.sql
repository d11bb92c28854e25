-- Sample rows of the symbol library "Hydraulic Symbols" (its menu database
-- Symbol Libraries/Hydraulic/MenuData/HydraulicSymbols.db, made by part 002 from MenuData.sql):
-- each symbol's folder under Symbols (its drawing is Symbols/<Path>/<Path>dwg/<name>.dwg).
INSERT INTO MenuData (NodeID, ParentNodeID, NodeName, NodeOrder) VALUES (1, 0, 'Valves', 1), (2, 0, 'Pumps', 2);
INSERT INTO SymbolData (DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, DisplayOrder) VALUES ('DV_2WAY', 1, 'Valves', 41, 1, 1), ('DV_3WAY', 1, 'Valves', 41, 1, 2), ('PUMP_FIXED', 2, 'Pumps', 41, 2, 1);
