-- Connections of the data database: connection types (how a line of each kind is drawn), physical
-- line types (pipe, tube, hose) and the pipe/tube catalogue. Connection properties are Property rows
-- of ObjectKind 'Connection' (core script); the link tables say which go with a connection type
-- (ConnectionTypeID, 0 for any), a line type (LineTypeID, 0 for any) and a scope (Scope: 'External',
-- 'Internal' or 'Electrical' lines, '' for any).
CREATE TABLE ConnectionType (
    ConnectionTypeID INTEGER PRIMARY KEY,
    InternalName TEXT NOT NULL UNIQUE,
    DisplayName TEXT NOT NULL,
    ApplicationID INTEGER REFERENCES Application (ApplicationID),
    Color TEXT NOT NULL DEFAULT '',
    LineType TEXT NOT NULL DEFAULT '',
    LineWeight REAL NOT NULL DEFAULT 0,
    LineLayer TEXT NOT NULL DEFAULT ''
);

CREATE TABLE LineType (
    LineTypeID INTEGER PRIMARY KEY,
    InternalName TEXT NOT NULL UNIQUE,
    LineType TEXT NOT NULL
);

CREATE TABLE ConnectionTypeLineType (
    ConnectionTypeID INTEGER NOT NULL REFERENCES ConnectionType (ConnectionTypeID) ON DELETE CASCADE,
    LineTypeID INTEGER NOT NULL REFERENCES LineType (LineTypeID) ON DELETE CASCADE,
    PRIMARY KEY (ConnectionTypeID, LineTypeID)
);

CREATE TABLE ConnectionPropertyLink (
    ConnectionTypeID INTEGER NOT NULL DEFAULT 0,
    LineTypeID INTEGER NOT NULL DEFAULT 0,
    Scope TEXT NOT NULL DEFAULT '',
    PropertyID INTEGER NOT NULL REFERENCES Property (PropertyID) ON DELETE CASCADE,
    PRIMARY KEY (ConnectionTypeID, LineTypeID, Scope, PropertyID)
);

CREATE TABLE ConnectionDisplayPropertyLink (
    ConnectionTypeID INTEGER NOT NULL DEFAULT 0,
    LineTypeID INTEGER NOT NULL DEFAULT 0,
    Scope TEXT NOT NULL DEFAULT '',
    DisplayPropertyID INTEGER NOT NULL REFERENCES DisplayProperty (DisplayPropertyID) ON DELETE CASCADE,
    IsVisible BOOLEAN NOT NULL DEFAULT 1,
    PRIMARY KEY (ConnectionTypeID, LineTypeID, Scope, DisplayPropertyID)
);

-- The pipe and tube catalogue: one row a size of a line type and material; its property values
-- (ID, OD, WallThickness, RatedPressure, ...) are PipeTubeValue rows, in the database's units.
CREATE TABLE PipeTube (
    LineID INTEGER PRIMARY KEY,
    LineTypeID INTEGER NOT NULL REFERENCES LineType (LineTypeID),
    Material TEXT NOT NULL DEFAULT '',
    DataSheet TEXT
);

CREATE TABLE PipeTubeValue (
    LineID INTEGER NOT NULL REFERENCES PipeTube (LineID) ON DELETE CASCADE,
    PropertyID INTEGER NOT NULL REFERENCES Property (PropertyID) ON DELETE CASCADE,
    Value NUMERIC,
    PRIMARY KEY (LineID, PropertyID)
);

-- The physical line types the code names.
INSERT INTO LineType (LineTypeID, InternalName, LineType) VALUES
(1, 'Pipe', 'Pipe'),
(2, 'Tube', 'Tube'),
(3, 'Hose', 'Hose');
