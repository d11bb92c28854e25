-- The sub-systems database (SubSystems.db in the folder CUtility.SubSystemDataPath): sub-systems,
-- their categories and manufacturers, and their properties. Units, unit categories, property data
-- types and applications are those of the data database, which SubSystemsData attaches as HyData.
CREATE TABLE SubSystemCategory (
    CategoryID INTEGER PRIMARY KEY AUTOINCREMENT,
    Category TEXT NOT NULL UNIQUE
);
-- Master table of the mandatory property Manufacturer.
CREATE TABLE Manufacturer (
    ManufacturerID INTEGER PRIMARY KEY AUTOINCREMENT,
    Manufacturer TEXT NOT NULL UNIQUE
);
-- The mandatory properties (ModelCode, Description, Manufacturer, Category) are columns here.
CREATE TABLE SubSystem (
    SubSystemID INTEGER PRIMARY KEY AUTOINCREMENT,
    DrawingName TEXT,
    ModelCode TEXT NOT NULL,
    Description TEXT,
    ManufacturerID INTEGER REFERENCES Manufacturer (ManufacturerID),
    CategoryID INTEGER REFERENCES SubSystemCategory (CategoryID),
    ApplicationID INTEGER
);
-- Property definitions; DataTypeID and UnitCategoryID are IDs of the data database.
CREATE TABLE SubSystemProperty (
    PropertyID INTEGER PRIMARY KEY AUTOINCREMENT,
    InternalName TEXT NOT NULL UNIQUE,
    DisplayName TEXT NOT NULL,
    DataTypeID INTEGER,
    UnitCategoryID INTEGER NOT NULL DEFAULT 0,
    SortKey INTEGER NOT NULL DEFAULT 0,
    IsMandatory BOOLEAN NOT NULL DEFAULT 0,
    UsedWithHydraulic BOOLEAN NOT NULL DEFAULT 1,
    UsedWithPneumatic BOOLEAN NOT NULL DEFAULT 1,
    UsedWithElectrical BOOLEAN NOT NULL DEFAULT 1
);
-- Values of the optional properties, in the database's unit system (SubSystemSetting).
CREATE TABLE SubSystemPropertyValue (
    SubSystemID INTEGER NOT NULL REFERENCES SubSystem (SubSystemID) ON DELETE CASCADE,
    PropertyID INTEGER NOT NULL REFERENCES SubSystemProperty (PropertyID) ON DELETE CASCADE,
    Value TEXT,
    PRIMARY KEY (SubSystemID, PropertyID)
);
-- Master lists of values of optional properties.
CREATE TABLE MasterPropertyValue (
    PropertyID INTEGER NOT NULL REFERENCES SubSystemProperty (PropertyID) ON DELETE CASCADE,
    Value TEXT NOT NULL,
    PRIMARY KEY (PropertyID, Value)
);
-- The unit system (0 metric, 1 imperial) the stored values are in.
CREATE TABLE SubSystemSetting (
    CurrentUnitType INTEGER NOT NULL
);
INSERT INTO SubSystemSetting (CurrentUnitType) VALUES (0);
-- The mandatory properties (held in SubSystem's columns and master tables), text (data type 1).
INSERT INTO SubSystemProperty (InternalName, DisplayName, DataTypeID, SortKey, IsMandatory) VALUES
('ModelCode', 'Model Code', 1, 1, 1),
('Description', 'Description', 1, 2, 1),
('Manufacturer', 'Manufacturer', 1, 3, 1),
('Category', 'Category', 1, 4, 1);
