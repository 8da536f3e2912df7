-- Catalogue tables of the ComTangen stub (stubs/ComTangen.vb), in the fixed catalogue file
-- ComShare.GL.Path.P_FixPass. One table per list, named after its row class. S_DBUNREI, which
-- ComTeacher reads from the same file, is in src/Schema.sql.
CREATE TABLE FX_TEST (
    Nendo INT,
    TestCd NVARCHAR(11),
    Nen INT,
    Gaki INT,
    Gakisei INT,
    MakerCd NVARCHAR(2),
    SubjectCd INT,
    SyubetsuCd NVARCHAR(10),
    JunkyoCd NVARCHAR(20),
    PRIMARY KEY (Nendo, TestCd)
);
CREATE TABLE FX_PAGE (
    Nendo INT,
    TestCd NVARCHAR(11),
    PageNo INT,
    TangenCd NVARCHAR(20),
    PRIMARY KEY (Nendo, TestCd, PageNo)
);
CREATE TABLE FX_TANGEN (
    Nendo INT,
    TangenCd NVARCHAR(20),
    TangenNm NVARCHAR(100),
    TangenKbn INT,
    Jisuu DECIMAL,
    JisakuFlg INT,
    Nerai NVARCHAR(1000),
    TaidoFlg INT,
    PRIMARY KEY (Nendo, TangenCd)
);
CREATE TABLE FX_MEATE (
    Nendo INT,
    TangenCd NVARCHAR(20),
    RenNo INT,
    Meate NVARCHAR(1000),
    PRIMARY KEY (Nendo, TangenCd, RenNo)
);
CREATE TABLE FX_KANTEN (
    Nendo INT,
    TangenCd NVARCHAR(20),
    PKantenCd INT,
    CKantenCd INT,
    Nyujun INT,
    Haiten INT,
    PRIMARY KEY (Nendo, TangenCd, PKantenCd, CKantenCd)
);
CREATE TABLE FX_KYOKASHO_TANGEN (
    KyokashoTangenCd NVARCHAR(20),
    SubjectCd INT,
    Nen INT,
    JunkyoCd NVARCHAR(20),
    TangenNm NVARCHAR(100),
    DefaultJisuu DECIMAL,
    DefaultSort INT,
    PRIMARY KEY (KyokashoTangenCd)
);
CREATE TABLE FX_KYOKASHO_DOTOKU (
    KyokashoTangenCd NVARCHAR(20),
    DotokuId INT,
    PRIMARY KEY (KyokashoTangenCd, DotokuId)
);
CREATE TABLE FX_SINDAN_KAN_ID (
    Nendo INT,
    TestCd NVARCHAR(11),
    KantenCd INT,
    Hyoka NVARCHAR(2),
    SindanId NVARCHAR(20),
    PRIMARY KEY (Nendo, TestCd, KantenCd, Hyoka)
);
CREATE TABLE FX_SINDAN_KAN_COMENT (
    Nendo INT,
    SindanId NVARCHAR(20),
    Sindanbun NVARCHAR(1000),
    PRIMARY KEY (Nendo, SindanId)
);
CREATE TABLE FX_DOTOKU_KANTEN (
    RenNo INT,
    KantenNm NVARCHAR(100),
    PRIMARY KEY (RenNo)
);
CREATE TABLE FX_HYOKA (
    Nen INT,
    SubjectCd INT,
    KantenCd INT,
    KantenNm NVARCHAR(1000),
    PRIMARY KEY (Nen, SubjectCd, KantenCd)
);
CREATE TABLE FX_KANTEN_HOJO (
    Nendo INT,
    TangenCd NVARCHAR(20),
    RenNo INT,
    Komoku NVARCHAR(1000),
    UseTest INT,
    PKantenCd INT,
    CKantenCd INT,
    PRIMARY KEY (Nendo, TangenCd, RenNo)
);
CREATE TABLE FX_SYOSETSUMON (
    Nendo INT,
    TangenCd NVARCHAR(20),
    RenNo INT,
    KantenCd INT,
    Haiten INT,
    PRIMARY KEY (Nendo, TangenCd, RenNo)
);
