-- Data database of the local data manager: the file HyDrawData.db in the folder that
-- CUtility.DataPath names (<DataPath>/HyDrawData.db). Every class of HyDrawDataManagerForApp
-- that is given DataPath opens that one file with DataAccess.OpenDatabase(file, "HyDrawData"),
-- which makes it on first open from the scripts HyDrawData.*.sql in name order.
-- This core script: units and their conversions, applications, libraries, component types and
-- groups, and the property, design-property and display-property tables shared by components,
-- connections and ports (column ObjectKind: 'Component', 'Connection' or 'Port').
-- Values are kept in the database's units: per unit category the unit of CurrentUnitType
-- (0 = metric, 1 = imperial, as Utilities.EnumUnitType), i.e. UnitIDMetric or UnitIDImperial.

CREATE TABLE UnitCategory (
    UnitCategoryID INTEGER PRIMARY KEY,
    InternalName TEXT NOT NULL UNIQUE,
    DisplayName TEXT NOT NULL,
    UnitIDMetric INTEGER NOT NULL,
    UnitIDImperial INTEGER NOT NULL,
    CurrentUnitType INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE Unit (
    UnitID INTEGER PRIMARY KEY,
    UnitCategoryID INTEGER NOT NULL REFERENCES UnitCategory (UnitCategoryID),
    InternalName TEXT NOT NULL UNIQUE,
    DisplayName TEXT NOT NULL,
    UnitPrecision INTEGER NOT NULL DEFAULT 2
);

-- A value in FromUnitID times MultiplicationFactor gives the value in ToUnitID. Temperature
-- scales are converted by formula; their rows hold the ratio of their degrees (part 004 looks
-- the pair up before it applies the formula).
CREATE TABLE UnitConversion (
    FromUnitID INTEGER NOT NULL REFERENCES Unit (UnitID),
    ToUnitID INTEGER NOT NULL REFERENCES Unit (UnitID),
    MultiplicationFactor REAL NOT NULL,
    PRIMARY KEY (FromUnitID, ToUnitID)
);

CREATE TABLE Application (
    ApplicationID INTEGER PRIMARY KEY,
    ApplicationName TEXT NOT NULL UNIQUE
);

-- A symbol library: its menu database DatabaseName lies in
-- <SymbolLibraryPath of CUtility>/<SymbolLibraryPath>/MenuData (a subsystem library's in
-- <SubSystemDataPath>/MenuData).
CREATE TABLE Library (
    LibraryID INTEGER PRIMARY KEY,
    LibraryName TEXT NOT NULL UNIQUE,
    ParentLibraryID INTEGER NOT NULL DEFAULT 0,
    ApplicationID INTEGER REFERENCES Application (ApplicationID),
    DatabaseName TEXT NOT NULL DEFAULT '',
    SymbolLibraryPath TEXT NOT NULL DEFAULT '',
    IsSubSystem BOOLEAN NOT NULL DEFAULT 0,
    IsEval BOOLEAN NOT NULL DEFAULT 0
);

CREATE TABLE ComponentTypeGroup (
    ComponentTypeGroupID INTEGER PRIMARY KEY,
    InternalName TEXT NOT NULL UNIQUE,
    GroupName TEXT NOT NULL,
    ApplicationID INTEGER REFERENCES Application (ApplicationID),
    IsAccessory BOOLEAN NOT NULL DEFAULT 0,
    IsSubSystem BOOLEAN NOT NULL DEFAULT 0,
    MediumCode TEXT NOT NULL DEFAULT ''
);

CREATE TABLE ComponentType (
    ComponentTypeID INTEGER PRIMARY KEY,
    ComponentType TEXT NOT NULL,
    ComponentCode TEXT NOT NULL DEFAULT '',
    Category TEXT NOT NULL DEFAULT '',
    ComponentTypeGroupID INTEGER REFERENCES ComponentTypeGroup (ComponentTypeGroupID),
    ApplicationID INTEGER REFERENCES Application (ApplicationID),
    IsAccessory BOOLEAN NOT NULL DEFAULT 0,
    IsSubSystem BOOLEAN NOT NULL DEFAULT 0,
    UNIQUE (ComponentType, ApplicationID)
);

-- Property data types; PropertyDataTypeID is the value of PropertySpec.EnumDataType.
CREATE TABLE PropertyDataType (
    PropertyDataTypeID INTEGER PRIMARY KEY,
    InternalName TEXT NOT NULL UNIQUE,
    IsNumeric BOOLEAN NOT NULL DEFAULT 0
);

-- Model properties (IsDesignProperty 0) and design properties (1) of components, connections and
-- ports. A design property may name the model property it is searched against, with the
-- search operator and the allowed deviation.
CREATE TABLE Property (
    PropertyID INTEGER PRIMARY KEY,
    ObjectKind TEXT NOT NULL DEFAULT 'Component',
    IsDesignProperty BOOLEAN NOT NULL DEFAULT 0,
    InternalName TEXT NOT NULL,
    DisplayName TEXT NOT NULL,
    PropertyDataType INTEGER NOT NULL DEFAULT 1 REFERENCES PropertyDataType (PropertyDataTypeID),
    UnitCategory INTEGER NOT NULL DEFAULT 0,
    SortKey INTEGER NOT NULL DEFAULT 0,
    Displayable BOOLEAN NOT NULL DEFAULT 1,
    IsPermanent BOOLEAN NOT NULL DEFAULT 0,
    SearchOperator TEXT NOT NULL DEFAULT '=',
    SearchDeviation REAL NOT NULL DEFAULT 0,
    LinkedModelPropertyID INTEGER NOT NULL DEFAULT 0,
    UNIQUE (ObjectKind, IsDesignProperty, InternalName)
);

-- Which properties a component type carries (per application).
CREATE TABLE ComponentTypeProperty (
    ComponentTypeID INTEGER NOT NULL REFERENCES ComponentType (ComponentTypeID) ON DELETE CASCADE,
    PropertyID INTEGER NOT NULL REFERENCES Property (PropertyID) ON DELETE CASCADE,
    SortKey INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (ComponentTypeID, PropertyID)
);

-- A display property is a text shown on a symbol, put together from property values
-- (DisplayPropertyInfo rows in PropertyIndex order, each with prefix, suffix and unit).
CREATE TABLE DisplayProperty (
    DisplayPropertyID INTEGER PRIMARY KEY,
    ObjectKind TEXT NOT NULL DEFAULT 'Component',
    InternalName TEXT NOT NULL,
    DisplayName TEXT NOT NULL,
    UNIQUE (ObjectKind, InternalName)
);

CREATE TABLE DisplayPropertyInfo (
    DisplayPropertyID INTEGER NOT NULL REFERENCES DisplayProperty (DisplayPropertyID) ON DELETE CASCADE,
    PropertyIndex INTEGER NOT NULL,
    PropertyID INTEGER NOT NULL REFERENCES Property (PropertyID),
    IsDesignProperty BOOLEAN NOT NULL DEFAULT 0,
    Prefix TEXT NOT NULL DEFAULT '',
    Suffix TEXT NOT NULL DEFAULT '',
    ShowUnit BOOLEAN NOT NULL DEFAULT 0,
    PRIMARY KEY (DisplayPropertyID, PropertyIndex)
);

CREATE TABLE ComponentTypeDisplayProperty (
    ComponentTypeID INTEGER NOT NULL REFERENCES ComponentType (ComponentTypeID) ON DELETE CASCADE,
    DisplayPropertyID INTEGER NOT NULL REFERENCES DisplayProperty (DisplayPropertyID) ON DELETE CASCADE,
    IsVisible BOOLEAN NOT NULL DEFAULT 1,
    PRIMARY KEY (ComponentTypeID, DisplayPropertyID)
);

-- Reference rows: data types, unit categories, units and conversion factors, and the component
-- model properties that the program looks up by internal name (a catalogue links its component
-- types to them in ComponentTypeProperty).
INSERT INTO PropertyDataType (PropertyDataTypeID, InternalName, IsNumeric) VALUES
(1, 'Text', 0),
(2, 'Real', 1),
(3, 'Integer', 1),
(4, 'YesNo', 0),
(5, 'Currency', 1),
(6, 'Feet_Inch_Fraction_Length', 1);
INSERT INTO Property (PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory) VALUES
(1, 'ModelCode', 'Model Code', 1, 0),
(2, 'Manufacturer', 'Manufacturer', 1, 0),
(3, 'BaseModel', 'Model Family', 1, 0),
(4, 'Description', 'Description', 1, 0),
(5, 'Length', 'Length', 2, 3);
INSERT INTO UnitCategory (UnitCategoryID, InternalName, DisplayName, UnitIDMetric, UnitIDImperial, CurrentUnitType) VALUES
(1, 'Pressure', 'Pressure', 1, 2, 0),
(2, 'Flow', 'Flow', 5, 6, 0),
(3, 'Length', 'Length', 7, 8, 0),
(4, 'Torque', 'Torque', 11, 13, 0),
(5, 'Temperature', 'Temperature', 14, 15, 0),
(6, 'Power', 'Power', 17, 18, 0),
(7, 'Displacement', 'Displacement', 19, 20, 0),
(8, 'Current', 'Current', 21, 21, 0),
(9, 'Time', 'Time', 22, 22, 0),
(10, 'Volume', 'Volume', 24, 25, 0),
(11, 'Frequency', 'Frequency', 27, 27, 0),
(12, 'Angle', 'Angle', 28, 28, 0),
(13, 'Area', 'Area', 29, 30, 0),
(14, 'Velocity', 'Velocity', 31, 32, 0);
INSERT INTO Unit (UnitID, UnitCategoryID, InternalName, DisplayName, UnitPrecision) VALUES
(1, 1, 'bar', 'bar', 1),
(2, 1, 'poundspersquareinch', 'psi', 0),
(3, 1, 'megapascal', 'MPa', 2),
(4, 1, 'kilopascal', 'kPa', 0),
(5, 2, 'litersperminute', 'lpm', 1),
(6, 2, 'gallonsperminute', 'gpm', 2),
(7, 3, 'millimeter', 'mm', 1),
(8, 3, 'inches', 'inch', 3),
(9, 3, 'meter', 'm', 3),
(10, 3, 'feet', 'ft', 2),
(11, 4, 'newtonmeter', 'Nm', 1),
(12, 4, 'poundinch', 'lbf-in', 1),
(13, 4, 'poundfeet', 'lbf-ft', 1),
(14, 5, 'degreecelsius', 'degC', 0),
(15, 5, 'degreefahrenheit', 'degF', 0),
(16, 5, 'kelvin', 'K', 1),
(17, 6, 'kilowatt', 'kW', 2),
(18, 6, 'horsepowerelectric', 'hp', 2),
(19, 7, 'cubiccentimeterrevolution', 'cc/rev', 2),
(20, 7, 'cubicinchrevolution', 'in3/rev', 3),
(21, 8, 'ampere', 'A', 1),
(22, 9, 'second', 's', 1),
(23, 9, 'minute', 'min', 2),
(24, 10, 'liter', 'l', 2),
(25, 10, 'gallonsImp', 'gal (Imp)', 2),
(26, 10, 'gallonsUS', 'gal (US)', 2),
(27, 11, 'hertz', 'Hz', 0),
(28, 12, 'degrees', 'deg', 1),
(29, 13, 'squaremillimeter', 'mm2', 1),
(30, 13, 'squareinch', 'in2', 3),
(31, 14, 'meterpersecond', 'm/s', 2),
(32, 14, 'feetpersecond', 'ft/s', 2);
INSERT INTO UnitConversion (FromUnitID, ToUnitID, MultiplicationFactor) VALUES
(1, 2, 14.50377377),
(1, 3, 0.1),
(1, 4, 100.0),
(2, 1, 0.06894757293),
(2, 3, 0.006894757293),
(2, 4, 6.894757293),
(3, 1, 10.0),
(3, 2, 145.0377377),
(3, 4, 1000.0),
(4, 1, 0.01),
(4, 2, 0.1450377377),
(4, 3, 0.001),
(5, 6, 0.2641720524),
(6, 5, 3.785411784),
(7, 8, 0.03937007874),
(7, 9, 0.001),
(7, 10, 0.003280839895),
(8, 7, 25.4),
(8, 9, 0.0254),
(8, 10, 0.08333333333),
(9, 7, 1000.0),
(9, 8, 39.37007874),
(9, 10, 3.280839895),
(10, 7, 304.8),
(10, 8, 12.0),
(10, 9, 0.3048),
(11, 12, 8.850745793),
(11, 13, 0.7375621493),
(12, 11, 0.112984829),
(12, 13, 0.08333333331),
(13, 11, 1.355817948),
(13, 12, 12.0),
(14, 15, 1.8),
(14, 16, 1.0),
(15, 14, 0.5555555556),
(15, 16, 0.5555555556),
(16, 14, 1.0),
(16, 15, 1.8),
(17, 18, 1.340482574),
(18, 17, 0.746),
(19, 20, 0.06102374409),
(20, 19, 16.387064),
(22, 23, 0.01666666667),
(23, 22, 60.0),
(24, 25, 0.2199692483),
(24, 26, 0.2641720524),
(25, 24, 4.54609),
(25, 26, 1.200949926),
(26, 24, 3.785411784),
(26, 25, 0.8326741846),
(29, 30, 0.0015500031),
(30, 29, 645.16),
(31, 32, 3.280839895),
(32, 31, 0.3048);
