-- Versions: CDT's constructor reads both on every connection; CDT.IsCompatible needs schema
-- Version >= 8 and this program's version (AssemblyVersion in Directory.Build.props) at least
-- BinaryMajor.BinaryMinor.BinaryBuild.
CREATE TABLE VersionSchema (
    Version     int NOT NULL,
    BinaryMajor int NOT NULL,
    BinaryMinor int NOT NULL,
    BinaryBuild int NOT NULL
);
CREATE TABLE VersionData (
    Version int NOT NULL
);

CREATE FUNCTION spUIVersionSchemaGet()
RETURNS TABLE ("Version" int, "BinaryMajor" int, "BinaryMinor" int, "BinaryBuild" int)
LANGUAGE sql STABLE AS $$
    SELECT Version, BinaryMajor, BinaryMinor, BinaryBuild FROM VersionSchema
$$;

CREATE FUNCTION spUIVersionDataGet()
RETURNS TABLE ("Version" int)
LANGUAGE sql STABLE AS $$
    SELECT Version FROM VersionData
$$;

-- schema 8 requires program 1.0.18 (the build's version is 1.0.18.0)
INSERT INTO VersionSchema VALUES (8, 1, 0, 18);
INSERT INTO VersionData VALUES (1);
