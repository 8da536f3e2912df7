-- Main-database tables of the stubs themselves (not ComTeacher's: those are in src/Schema.sql).
-- JD_JISUU: a class's lesson hours per term, read by ComClass.LIST_JD_JISUU (stubs/ComClass.vb).
-- Nendo is ComShare.GL.clsGlobal.G_Nendo. The weekly-plan kind has only one value (通常) and is not stored.
CREATE TABLE JD_JISUU (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    ClassId NVARCHAR(50),
    SubjectSeqNo INT,
    Default1 DECIMAL,
    Default2 DECIMAL,
    Default3 DECIMAL,
    PRIMARY KEY (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo)
);
