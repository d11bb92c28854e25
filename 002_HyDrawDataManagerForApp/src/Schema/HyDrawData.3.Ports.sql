-- External ports of the data database: the port-size library. Port properties are Property rows
-- of ObjectKind 'Port' (core script); the model properties below name the PortSize columns, so a
-- port's model data (PropertySpec per column) saves to and loads from one row. Values are in the
-- database's units.
CREATE TABLE PortSize (
    PortSizeID INTEGER PRIMARY KEY,
    PortType TEXT NOT NULL,
    PortSize TEXT NOT NULL UNIQUE,
    Description TEXT NOT NULL DEFAULT '',
    RatedPressure NUMERIC,
    PressureLineMaxFlow NUMERIC,
    ReturnLineMaxFlow NUMERIC,
    CavityName TEXT NOT NULL DEFAULT '',
    Mounting TEXT NOT NULL DEFAULT '',
    NominalID TEXT NOT NULL DEFAULT '',
    WithOring BOOLEAN NOT NULL DEFAULT 0,
    WithThroughBoltHoles BOOLEAN NOT NULL DEFAULT 0
);

-- The port model properties, one per PortSize column (data types and unit categories of the core
-- script: 1 text, 2 real, 4 yes/no; 1 pressure, 2 flow).
INSERT INTO Property (ObjectKind, IsDesignProperty, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES
('Port', 0, 'PortType', 'Port Type', 1, 0, 1),
('Port', 0, 'PortSize', 'Port Size', 1, 0, 2),
('Port', 0, 'Description', 'Description', 1, 0, 3),
('Port', 0, 'RatedPressure', 'Rated Pressure', 2, 1, 4),
('Port', 0, 'PressureLineMaxFlow', 'Pressure Line Max Flow', 2, 2, 5),
('Port', 0, 'ReturnLineMaxFlow', 'Return Line Max Flow', 2, 2, 6),
('Port', 0, 'CavityName', 'Cavity Name', 1, 0, 7),
('Port', 0, 'Mounting', 'Mounting', 1, 0, 8),
('Port', 0, 'NominalID', 'Nominal ID', 1, 0, 9),
('Port', 0, 'WithOring', 'With O-ring', 4, 0, 10),
('Port', 0, 'WithThroughBoltHoles', 'With Through Bolt Holes', 4, 0, 11);
