-- ComTeacher database schema (SQLite): the tables that src/ reads and writes
CREATE TABLE M_AYUMI_HYOKANEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    GSKbn INT,
    Gakisei INT,
    RenNo INT,
    Hyoka1 TEXT,
    Hyoka2 TEXT,
    Hyoka3 TEXT,
    Hyoka9 TEXT,
    UseFlg INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, GSKbn, Gakisei, RenNo)
);
CREATE TABLE M_AYUMI_HYOTEI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    AutoFlg INT,
    HyoteiA DECIMAL,
    HyoteiB DECIMAL,
    Hyotei4 DECIMAL,
    Hyotei5 DECIMAL,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, SubjectCd)
);
CREATE TABLE M_AYUMI_YOBI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Yobi1Flg INT,
    Yobi2Flg INT,
    Yobi3Flg INT,
    Yobi4Flg INT,
    Yobi5Flg INT,
    Yobi6Flg INT,
    Yobi7Flg INT,
    Yobi8Flg INT,
    Yobi9Flg INT,
    Yobi10Flg INT,
    YobiLong INT,
    KigoZ TEXT,
    KigoX TEXT,
    KigoC TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen)
);
CREATE TABLE M_BUNREI (
    TeacherId NVARCHAR(50),
    KomokuId INT,
    NEN INT,
    Point INT,
    Bunrei TEXT,
    Id INT,
    PRIMARY KEY (TeacherId, Id)
);
CREATE TABLE M_BUNRUI_KOMOKU (
    TeacherId NVARCHAR(50),
    NENDO INT,
    NEN INT,
    ID INT,
    NAME TEXT,
    PRIMARY KEY (TeacherId, NENDO, NEN, ID)
);
CREATE TABLE M_CLASS (
    TeacherId NVARCHAR(50),
    ClassId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Kumi TEXT,
    ClassKbn INT,
    ClassNo INT,
    SubjectCd INT,
    OpenFlg INT,
    PRIMARY KEY (TeacherId, ClassId)
);
CREATE TABLE M_DOTOKU_CHECKPOINT (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    RenNo INT,
    CPNm TEXT,
    KeitouNo INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, RenNo)
);
CREATE TABLE M_DOTOKU_HOJOBO (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    RenNo INT,
    HyokaNm TEXT,
    SortNo INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, RenNo)
);
CREATE TABLE M_DOTOKU_HYOKA (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    RenNo INT,
    HyokaNm TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen, RenNo)
);
CREATE TABLE M_DOTOKU_KANTEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    RenNo INT,
    KantenNm TEXT,
    SortNo INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, RenNo)
);
CREATE TABLE M_DOTOKU_KANTEN_NERAI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    DotokuCd NVARCHAR(50),
    KyozaiCd NVARCHAR(50),
    RenNo INT,
    Nerai TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen, DotokuCd, KyozaiCd, RenNo)
);
CREATE TABLE M_DOTOKU_SAIYO (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    DotokuCd TEXT,
    MakerCd TEXT,
    GakiSei INT,
    PRIMARY KEY (TeacherId, Nendo, Nen)
);
CREATE TABLE M_DOTOKU_TANGEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    DotokuCd NVARCHAR(50),
    KyozaiCd NVARCHAR(50),
    KyozaiNm TEXT,
    ShitenCd INT,
    ShitenNm TEXT,
    NaiyoCd INT,
    NaiyoNm TEXT,
    Nerai TEXT,
    JisakuFlg INT,
    HoryuFlg INT,
    SortNo INT,
    OriginalGaki INT,
    OriginalSortNo INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, DotokuCd, KyozaiCd)
);
CREATE TABLE M_FUKUNAME (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    SyukeiCd INT,
    SyukeiNm TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, SubjectCd, SyukeiCd)
);
CREATE TABLE M_GAKUSYU_YOSU_SAVE (
    SyoshikiMei NVARCHAR(50),
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    KantenCd INT,
    RyoikiCd INT,
    KantenNm TEXT,
    Komoku TEXT,
    FontSize INT,
    KantenFlg INT,
    HyojiFlg INT,
    KyokaSort INT,
    HyouteiFlg INT,
    KantenSort INT,
    PRIMARY KEY (SyoshikiMei, Nen, Gaki, SubjectCd, KantenCd, RyoikiCd)
);
CREATE TABLE M_GAKUSYU_YOSU_SUBJECT_SAVE (
    SyoshikiMei NVARCHAR(50),
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    SubjectNm TEXT,
    SubjectNmDef TEXT,
    Yobi1 TEXT,
    Yobi2 TEXT,
    Yobi3 TEXT,
    PRIMARY KEY (SyoshikiMei, Nen, Gaki, SubjectCd)
);
CREATE TABLE M_HYOKA (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    KantenCd INT,
    HyokaKanten TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, KantenCd)
);
CREATE TABLE M_KANTEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    TangenCd NVARCHAR(50),
    Nyujun INT,
    KantenCd INT,
    RyoikiCd INT,
    Haiten INT,
    HyokaA INT,
    HyokaB INT,
    PRIMARY KEY (TeacherId, Nendo, TangenCd, Nyujun)
);
CREATE TABLE M_KANTEN_MINI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    MiniKbn INT,
    TangenCd NVARCHAR(50),
    Nyujun INT,
    KantenCd INT,
    RyoikiCd INT,
    Haiten INT,
    PRIMARY KEY (TeacherId, Nendo, MiniKbn, TangenCd, Nyujun)
);
CREATE TABLE M_KOMOKU (
    TeacherId NVARCHAR(50),
    RenNo INT,
    Gkatsu TEXT,
    Jkatsu TEXT,
    Ckatsu TEXT,
    Gyoji TEXT,
    PRIMARY KEY (TeacherId, RenNo)
);
CREATE TABLE M_MENUOPTION (
    TeacherId NVARCHAR(50),
    Nendo INT,
    MenuNo INT,
    Menu1Flg INT,
    Menu2Flg INT,
    Menu3Flg INT,
    Menu4Flg INT,
    Menu5Flg INT,
    Menu6Flg INT,
    Menu7Flg INT,
    Menu8Flg INT,
    Menu9Flg INT,
    SenkaFlg INT,
    PRIMARY KEY (TeacherId, Nendo, MenuNo)
);
CREATE TABLE M_PERIOD (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Gakisei INT,
    Period1F NVARCHAR(8),
    Period1T NVARCHAR(8),
    Period2F NVARCHAR(8),
    Period2T NVARCHAR(8),
    Period3F NVARCHAR(8),
    Period3T NVARCHAR(8),
    Period4F NVARCHAR(8),
    Period4T NVARCHAR(8),
    JidoSyuuan INT,
    ZenkoFlg INT,
    KanryoFlg INT,
    PRIMARY KEY (TeacherId, Nendo)
);
CREATE TABLE M_PERIOD_WEEK (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Gaki INT,
    Week INT,
    WeekF NVARCHAR(8),
    WeekT NVARCHAR(8),
    Monday NVARCHAR(8),
    Sunday NVARCHAR(8),
    PRIMARY KEY (TeacherId, Nendo, Gaki, Week)
);
CREATE TABLE M_PLANS (
    TeacherId NVARCHAR(50),
    Nendo INT,
    GyoujiFlg INT,
    GyoujiNm TEXT,
    AsaKatudouFlg INT,
    AsaKatudouNm TEXT,
    Memo TEXT,
    Jisu INT,
    Kenin INT,
    Kenin1 TEXT,
    Kenin2 TEXT,
    Kenin3 TEXT,
    Kenin4 TEXT,
    Kenin5 TEXT,
    TeacherNm TEXT,
    Kumi TEXT,
    PRIMARY KEY (TeacherId, Nendo)
);
CREATE TABLE M_PRINT_DEFAULT (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Title NVARCHAR(50),
    S01 TEXT,
    S02 TEXT,
    S03 TEXT,
    S04 TEXT,
    S05 TEXT,
    S06 TEXT,
    S07 TEXT,
    S08 TEXT,
    S09 TEXT,
    S10 TEXT,
    S11 TEXT,
    S12 TEXT,
    S13 TEXT,
    S14 TEXT,
    S15 TEXT,
    S16 TEXT,
    S17 TEXT,
    S18 TEXT,
    S19 TEXT,
    S20 TEXT,
    S21 TEXT,
    S22 TEXT,
    S23 TEXT,
    S24 TEXT,
    S25 TEXT,
    S26 TEXT,
    S27 TEXT,
    S28 TEXT,
    S29 TEXT,
    S30 TEXT,
    S31 TEXT,
    S32 TEXT,
    S33 TEXT,
    S34 TEXT,
    S35 TEXT,
    S36 TEXT,
    S37 TEXT,
    S38 TEXT,
    S39 TEXT,
    S40 TEXT,
    S41 TEXT,
    S42 TEXT,
    S43 TEXT,
    S44 TEXT,
    S45 TEXT,
    S46 TEXT,
    S47 TEXT,
    S48 TEXT,
    S49 TEXT,
    S50 TEXT,
    PRIMARY KEY (TeacherId, Nendo, Title)
);
CREATE TABLE M_SAIYO (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    TestCd TEXT,
    IchiritsuFlg INT,
    PHanFlg INT,
    POmomiFlg INT,
    POmomiRitsu INT,
    NyuryokuKbn INT,
    KanA INT,
    KanB INT,
    KanC INT,
    Manten INT,
    Omomi INT,
    VHanFlg INT,
    HojoboGengo INT,
    VOmomiFlg INT,
    VOmomiRitsu INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, SubjectCd)
);
CREATE TABLE M_SAIYO_KANTEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    TestKbn INT,
    KantenCd INT,
    RitsuA INT,
    RitsuB INT,
    TestOmomi DECIMAL,
    HojoOmomi DECIMAL,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestKbn, KantenCd)
);
CREATE TABLE M_SAIYO_MINI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    MiniKbn INT,
    SubjectCd INT,
    SyuruiCd INT,
    JunkyoCd TEXT,
    PerA INT,
    PerB INT,
    HaneiFlg INT,
    HaneiRitsu INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, MiniKbn, SubjectCd)
);
CREATE TABLE M_SEIKATSU_YOSU_SAVE (
    SyoshikiMei NVARCHAR(50),
    Nen INT,
    Gaki INT,
    RenNo INT,
    Komoku TEXT,
    FontSize INT,
    Yosu TEXT,
    HyojiFlg INT,
    Sort INT,
    PRIMARY KEY (SyoshikiMei, Nen, Gaki, RenNo)
);
CREATE TABLE M_SENKA_TANTO (
    TeacherId TEXT,
    Nendo INT,
    Nen INT,
    SubjectCd INT
);
CREATE TABLE M_SENSEI (
    TeacherId NVARCHAR(50),
    TeacherNm TEXT,
    TeacherKbn INT,
    Password TEXT,
    SecretCd INT,
    Answer TEXT,
    BackupPass TEXT,
    RestorePass TEXT,
    DataDel INT,
    TimeStamp INT,
    ClassDataKbn INT,
    PasswordSenka TEXT,
    Syusseki INT,
    Icon TEXT,
    Tannin TEXT,
    TanninTel TEXT,
    Gako TEXT,
    GakoTel TEXT,
    ClassIdSbn INT,
    JidoIdSbn INT,
    LockFlg INT,
    NGaki INT,
    F1 INT,
    T1 INT,
    F2 INT,
    T2 INT,
    F3 INT,
    T3 INT,
    BackupDate TEXT,
    Gakisei INT,
    ZenkaiHozon INT,
    SyuanMode INT,
    NiniHanei INT,
    NowNen INT,
    NowClassId TEXT,
    MimamoriDispCount INT,
    Security INT,
    OpenFlg INT,
    ShowOnlyGroup INT,
    GakoAdr TEXT,
    KochoNm TEXT,
    SotsugyoDate TEXT,
    ShohonDate TEXT,
    ShowKoumuID INT,
    PRIMARY KEY (TeacherId)
);
CREATE TABLE M_SENSEI_FNC (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Mini1Flg INT,
    Mini2Flg INT,
    MiniRitsu1 INT,
    MiniRitsu2 INT,
    Crt1Flg INT,
    Crt2Flg INT,
    Crt3Flg INT,
    Crt4Flg INT,
    Kanisindan INT,
    KanisindanNen INT,
    AHyoji TEXT,
    BHyoji TEXT,
    CHyoji TEXT,
    Syuseki INT,
    AyumiNenkan INT,
    RaderSort1 TEXT,
    RaderDisp1 TEXT,
    RaderSort2 TEXT,
    RaderDisp2 TEXT,
    RaderSort3 TEXT,
    RaderDisp3 TEXT,
    RaderSort4 TEXT,
    RaderDisp4 TEXT,
    RaderSort5 TEXT,
    RaderDisp5 TEXT,
    GengoCheck INT,
    KantenDisp INT,
    RaderSortP1 TEXT,
    RaderDispP1 TEXT,
    RaderSortP3 TEXT,
    RaderDispP3 TEXT,
    GengoCheckP INT,
    HyokaDisp INT,
    NenkanCheckFlg INT,
    NenkanGakusyuFlg INT,
    NenkanSeikatsuFlg INT,
    HojoHyokaFlg INT,
    SenkaMode INT,
    TokFontControl INT,
    SouFontControl INT,
    GaiFontControl INT,
    SknFontControl INT,
    TksFontControl INT,
    KouFontControl INT,
    YobFontControl11 INT,
    YobFontControl12 INT,
    YobFontControl13 INT,
    YobFontControl14 INT,
    YobFontControl15 INT,
    YobFontControl16 INT,
    YobFontControl17 INT,
    YobFontControl18 INT,
    YobFontControl19 INT,
    YobFontControl20 INT,
    GksFontControl INT,
    SyuFontControl INT,
    DtkFontControl INT,
    TkhFontControl INT,
    KamokuLoadFlg INT,
    PRIMARY KEY (TeacherId, Nendo, Nen)
);
CREATE TABLE M_SENTAKUTANGEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    SelectFlg INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, TangenCd)
);
CREATE TABLE M_SIDO_CSV (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    CsvId INT,
    Retsu INT,
    SeisikiNm TEXT,
    HenshuNm TEXT,
    HoryuFlg INT,
    CsvKakidasi INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, CsvId)
);
CREATE TABLE M_SIDO_HYOTEI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    AutoFlg INT,
    HyoteiA DECIMAL,
    HyoteiB DECIMAL,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, SubjectCd)
);
CREATE TABLE M_SINDAN_BUNMATSU (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    Hyoka NVARCHAR(50),
    Bunmatsu TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, Hyoka)
);
CREATE TABLE M_SINDAN_KAN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    TestCd NVARCHAR(50),
    KantenCd INT,
    Hyoka NVARCHAR(50),
    Sindanbun TEXT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, TestCd, KantenCd, Hyoka)
);
CREATE TABLE M_SYOSETSU_GAKUTORE (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    Gengo INT,
    Status INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, TangenCd)
);
CREATE TABLE M_SYOSIKI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    SyoshikiMei TEXT,
    PRIMARY KEY (TeacherId, Nendo)
);
CREATE TABLE M_SYUUAN (
    TeacherId TEXT,
    Nendo INT,
    Date NVARCHAR(8)
);
CREATE TABLE M_SYUUAN_JIDO (
    TeacherId TEXT,
    Nendo INT,
    Date NVARCHAR(8)
);
CREATE TABLE M_SYUUAN_KOMA (
    TeacherId TEXT,
    Nendo INT,
    Monday NVARCHAR(8)
);
CREATE TABLE M_SYUUAN_KOMA_JIDO (
    TeacherId TEXT,
    Nendo INT,
    Monday NVARCHAR(8)
);
CREATE TABLE M_SYUUAN_SAVE (
    TeacherId TEXT,
    Nendo INT,
    Monday NVARCHAR(8)
);
CREATE TABLE M_SYUUAN_SAVE_JIDO (
    TeacherId TEXT,
    Nendo INT,
    Monday NVARCHAR(8)
);
CREATE TABLE M_TANGEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    TangenNm TEXT,
    TangenKbn INT,
    Sort INT,
    JisakuFlg INT,
    Gengo INT,
    Status INT,
    OmomiRitsu INT,
    Nerai TEXT,
    HyojiFlg INT,
    HozonFlg INT,
    HoryuFlg INT,
    TaidoFlg INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, TangenCd)
);
CREATE TABLE M_TANGEN_FUKU (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    TangenCd NVARCHAR(50),
    SyukeiCd INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, TangenCd)
);
CREATE TABLE M_TANGEN_HAI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    Haiten1 INT,
    Haiten2 INT,
    Haiten3 INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, TangenCd)
);
CREATE TABLE M_TANGEN_HOJO (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    KantenCd INT,
    RyoikiCd INT,
    RenNo INT,
    KantenNm TEXT,
    Komoku TEXT,
    Gengo INT,
    Sort INT,
    UseTest INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, SubjectCd, TangenCd, RenNo)
);
CREATE TABLE M_TANGEN_HYOKA (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    KantenCd INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd)
);
CREATE TABLE M_TANGEN_MINI (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    Gaki INT,
    MiniKbn INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    TangenNm TEXT,
    Sort INT,
    Gengo INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, MiniKbn, SubjectCd, TangenCd)
);
CREATE TABLE M_TANGEN_SYO (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    SubjectCd INT,
    TangenCd NVARCHAR(50),
    RenNo INT,
    KantenCd INT,
    RyoikiCd INT,
    Daisetsu TEXT,
    Cyusetsu TEXT,
    Syosetsu TEXT,
    Haiten INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, TangenCd, RenNo)
);
CREATE TABLE M_TOKUGAKU_YOSU_SAVE (
    SyoshikiMei NVARCHAR(50),
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    Komoku TEXT,
    HyojiFlg INT,
    KyokaSort INT,
    KomokuFontSize INT,
    KomokuMeyasu INT,
    HyokaFontSize INT,
    HyokaMeyasu INT,
    PRIMARY KEY (SyoshikiMei, Nen, Gaki, SubjectCd)
);
CREATE TABLE M_TOKUGAKU_YOSU_SUBJECT_SAVE (
    SyoshikiMei NVARCHAR(50),
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    SubjectNmDef TEXT,
    SubjectNm TEXT,
    Yobi1 TEXT,
    PRIMARY KEY (SyoshikiMei, Nen, Gaki, SubjectCd)
);
CREATE TABLE M_YOTEI (
    TeacherId TEXT,
    ClassId TEXT,
    Nendo INT,
    Nen INT,
    Date NVARCHAR(8),
    Yotei TEXT,
    KyujitsuFlg INT
);
CREATE TABLE D_DOTOKU_HOJOBO (
    JidoId TEXT,
    Nendo INT,
    Gaki INT,
    KyozaiCd TEXT,
    RenNo INT
);
CREATE TABLE D_DOTOKU_MEMO (
    JidoId TEXT,
    Nendo INT,
    KyozaiCd TEXT
);
CREATE TABLE D_JIDO (
    ClassId TEXT,
    JidoId TEXT
);
CREATE TABLE D_JIDO_CLASS (
    JidoId TEXT,
    ClassId TEXT,
    ClassIdJido TEXT
);
CREATE TABLE D_KYOKASHO_BUNRUI_KOMOKU (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    ClassId NVARCHAR(50),
    SubjectSeqNo INT,
    KyoukashoTangenCd NVARCHAR(50),
    BunkatuNo INT,
    BunruiId INT,
    SubjectCd INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId)
);
CREATE TABLE D_KYOKASHO_DOTOKU_NAIYO_KOMOKU (
    TeacherId NVARCHAR(50),
    Nendo INT,
    Nen INT,
    ClassId NVARCHAR(50),
    SubjectSeqNo INT,
    KyoukashoTangenCd NVARCHAR(50),
    BunkatuNo INT,
    DotokuId INT,
    SubjectCd INT,
    PRIMARY KEY (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, DotokuId)
);
CREATE TABLE D_KYOKASHO_MOVED (
    TeacherId NVARCHAR(50),
    Nendo INT,
    KyoukashoTangenCd NVARCHAR(50),
    Nen INT,
    ClassId NVARCHAR(50),
    SubjectSeqNo INT,
    OriginalSubjectSeqNo INT,
    PRIMARY KEY (TeacherId, KyoukashoTangenCd, Nen, ClassId)
);
CREATE TABLE D_KYOUKASHO_TANGEN (
    TeacherId NVARCHAR(50),
    Nendo INT,
    KyoukashoTangenCd NVARCHAR(50),
    TangenNm TEXT,
    Nen INT,
    ClassId NVARCHAR(50),
    SubjectSeqNo INT,
    SubjectCd INT,
    SubjectNm TEXT,
    JunkyoCd TEXT,
    Gaki INT,
    Sort INT,
    Jisuu DECIMAL,
    JisakuFlg INT,
    SakujoFlg INT,
    RenNo INT,
    Meate TEXT,
    Comment TEXT,
    BunkatuNo INT,
    BunkatuMoto TEXT,
    PRIMARY KEY (TeacherId, Nendo, KyoukashoTangenCd, ClassId, SubjectSeqNo, RenNo, BunkatuNo)
);
CREATE TABLE D_TOKUTEN_HOJO (
    JidoId TEXT,
    Nendo INT,
    SubjectCd INT,
    TangenCd TEXT,
    RenNo INT
);
CREATE TABLE D_TOKUTEN_SYO (
    JidoId TEXT,
    Nendo INT,
    TGKbn INT,
    TangenCd TEXT,
    KantenCd INT,
    RyoikiCd INT
);
CREATE TABLE S_DBUNREI (
    KomokuId INT,
    NEN INT,
    Point INT,
    Bunrei TEXT,
    Id INT
);
CREATE TABLE S_DOTOKU_KOUSEI (
    Nendo INT,
    DotokuCd TEXT,
    Gakisei INT,
    Gaki INT,
    RenNo INT,
    KyozaiCd TEXT
);
CREATE TABLE S_DOTOKU_NAIYO (
    Nendo INT,
    DotokuCd TEXT,
    ShitenCd INT,
    NaiyoCd INT,
    NaiyoNm TEXT
);
CREATE TABLE S_DOTOKU_SHITEN (
    Nendo INT,
    DotokuCd TEXT,
    ShitenCd INT,
    ShitenNm TEXT
);
CREATE TABLE S_DOTOKU_TANGEN (
    Nendo INT,
    DotokuCd TEXT,
    KyozaiCd TEXT,
    KyozaiNm TEXT,
    ShitenCd INT,
    NaiyoCd INT,
    Nerai TEXT,
    JisakuFlg INT
);
CREATE TABLE S_GAKUSYU_YOSU_DEFAULT (
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    KantenCd INT,
    RyoikiCd INT,
    KantenNm TEXT,
    Komoku TEXT,
    KantenFlg INT,
    HyojiFlg INT,
    KyokaSort INT,
    HyouteiFlg INT,
    KantenSort INT
);
CREATE TABLE S_GAKUSYU_YOSU_SUBJECT_DEFAULT (
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    SubjectNm TEXT,
    SubjectNmDef TEXT,
    Yobi1 TEXT,
    Yobi2 TEXT,
    Yobi3 TEXT
);
CREATE TABLE S_KANTEN (
    SubjectCd INT,
    KantenCd INT,
    KantenNm TEXT
);
CREATE TABLE S_SEIKATSU_YOSU_DEFAULT (
    Nen INT,
    Gaki INT,
    RenNo INT,
    Komoku TEXT,
    Yosu TEXT,
    HyojiFlg INT,
    Sort INT
);
CREATE TABLE S_TOKUGAKU_YOSU_DEFAULT (
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    Komoku TEXT,
    HyojiFlg INT,
    KyokaSort INT
);
CREATE TABLE S_TOKUGAKU_YOSU_SUBJECT_DEFAULT (
    Nen INT,
    Gaki INT,
    SubjectCd INT,
    SubjectNmDef TEXT,
    SubjectNm TEXT,
    Yobi1 TEXT
);
