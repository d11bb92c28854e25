-- Component catalogue of the data database (after HyDrawData.1.Core.sql): manufacturers, models
-- with their property values, symbol links, accessories, documents, CAD geometry files, cavities
-- and the data migration marks. No rows: the catalogue is user data.

CREATE TABLE Manufacturer (
    ManufacturerID INTEGER PRIMARY KEY,
    Manufacturer TEXT NOT NULL UNIQUE
);

-- A model (model code) of a component type. ModelCode, Manufacturer, BaseModel (the model
-- family), PartNumber and DataSheet are kept here; every other model property in
-- ModelPropertyValue, in the database's units.
CREATE TABLE ModelCode (
    ModelCodeID INTEGER PRIMARY KEY,
    ModelCode TEXT NOT NULL UNIQUE,
    ComponentTypeID INTEGER NOT NULL REFERENCES ComponentType (ComponentTypeID),
    ApplicationID INTEGER REFERENCES Application (ApplicationID),
    ManufacturerID INTEGER REFERENCES Manufacturer (ManufacturerID),
    BaseModel TEXT NOT NULL DEFAULT '',
    PartNumber TEXT NOT NULL DEFAULT '',
    DataSheet TEXT NOT NULL DEFAULT ''
);

CREATE TABLE ModelPropertyValue (
    ModelCodeID INTEGER NOT NULL REFERENCES ModelCode (ModelCodeID) ON DELETE CASCADE,
    PropertyID INTEGER NOT NULL REFERENCES Property (PropertyID) ON DELETE CASCADE,
    Value TEXT NOT NULL DEFAULT '',
    PRIMARY KEY (ModelCodeID, PropertyID)
);

-- A symbol (drawing name) of a library that shows a model.
CREATE TABLE ModelSymbol (
    ModelCodeID INTEGER NOT NULL REFERENCES ModelCode (ModelCodeID) ON DELETE CASCADE,
    SymbolName TEXT NOT NULL,
    LibraryID INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (ModelCodeID, SymbolName, LibraryID)
);

-- The accessories linked to a model, each a model itself.
CREATE TABLE ModelAccessory (
    ModelCodeID INTEGER NOT NULL REFERENCES ModelCode (ModelCodeID) ON DELETE CASCADE,
    AccessoryModelCodeID INTEGER NOT NULL REFERENCES ModelCode (ModelCodeID) ON DELETE CASCADE,
    Quantity INTEGER NOT NULL DEFAULT 1,
    PRIMARY KEY (ModelCodeID, AccessoryModelCodeID)
);

-- Folders of documents and geometry files: a local folder or a web address.
CREATE TABLE DocumentFolder (
    FolderID INTEGER PRIMARY KEY,
    FolderName TEXT NOT NULL DEFAULT '',
    FolderPath TEXT NOT NULL,
    isWebFolder BOOLEAN NOT NULL DEFAULT 0
);

CREATE TABLE Document (
    DocumentID INTEGER PRIMARY KEY,
    FileName TEXT NOT NULL,
    Description TEXT NOT NULL DEFAULT '',
    DocCategory TEXT NOT NULL DEFAULT '',
    FolderID INTEGER REFERENCES DocumentFolder (FolderID)
);

CREATE TABLE ModelDocument (
    ModelCodeID INTEGER NOT NULL REFERENCES ModelCode (ModelCodeID) ON DELETE CASCADE,
    DocumentID INTEGER NOT NULL REFERENCES Document (DocumentID) ON DELETE CASCADE,
    PRIMARY KEY (ModelCodeID, DocumentID)
);

CREATE TABLE GeometryCategory (
    CategoryID INTEGER PRIMARY KEY,
    CategoryName TEXT NOT NULL UNIQUE
);

-- CAD geometry files (e.g. a model's 3D file) by category.
CREATE TABLE Geometry (
    GeometryID INTEGER PRIMARY KEY,
    FileName TEXT NOT NULL,
    CategoryID INTEGER REFERENCES GeometryCategory (CategoryID),
    FolderID INTEGER REFERENCES DocumentFolder (FolderID)
);

CREATE TABLE ModelGeometry (
    ModelCodeID INTEGER NOT NULL REFERENCES ModelCode (ModelCodeID) ON DELETE CASCADE,
    GeometryID INTEGER NOT NULL REFERENCES Geometry (GeometryID) ON DELETE CASCADE,
    PRIMARY KEY (ModelCodeID, GeometryID)
);

-- Cartridge-valve cavities, by the standard (or maker) that defines them.
CREATE TABLE Cavity (
    CavityID INTEGER PRIMARY KEY,
    CavityName TEXT NOT NULL,
    DefinedBy TEXT NOT NULL DEFAULT ''
);

-- Data upgrades already made on this database ('CAD2018', 'CAD2019').
CREATE TABLE DataMigration (
    Version TEXT PRIMARY KEY
);
