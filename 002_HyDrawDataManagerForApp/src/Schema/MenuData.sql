-- A symbol library's menu database (the library's MenuData file): the folder tree of the library
-- and the symbols filed in it. Made by LibrariesData when the file is missing.
CREATE TABLE MenuData (
    NodeID INTEGER PRIMARY KEY AUTOINCREMENT,
    ParentNodeID INTEGER NOT NULL DEFAULT 0,
    NodeName TEXT NOT NULL,
    NodeOrder INTEGER NOT NULL DEFAULT 0
);
-- Path is the symbol's folder under the library's Symbols folder; ApplicationID and ComponentTypeID
-- are IDs of the data database; DisplayOrder orders the symbols of one node.
CREATE TABLE SymbolData (
    SymbolID INTEGER PRIMARY KEY AUTOINCREMENT,
    DrawingName TEXT NOT NULL,
    NodeID INTEGER NOT NULL DEFAULT 0,
    Path TEXT,
    ApplicationID INTEGER,
    ComponentTypeID INTEGER,
    IsStackable BOOLEAN NOT NULL DEFAULT 0,
    DateCreated TEXT,
    DateModified TEXT,
    DisplayOrder INTEGER,
    VESTModified TEXT,
    ModifiedBy TEXT
);
CREATE INDEX SymbolData_DrawingName ON SymbolData (DrawingName);
