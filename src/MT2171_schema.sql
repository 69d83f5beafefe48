-- MT2171 顧客別売上一覧表: PostgreSQL schema (stands in for the suite's Oracle schema).
-- psql -d mt2171 -f src/MT2171_schema.sql

CREATE TABLE MSGMF (
    MSGNO   INTEGER      NOT NULL PRIMARY KEY,
    MSG     VARCHAR(200) NOT NULL
);

CREATE TABLE SYSTM (
    KAISYA  INTEGER NOT NULL PRIMARY KEY,
    HAJIME  INTEGER NOT NULL,            -- 期首 (month)
    SIME    INTEGER NOT NULL             -- 締日 (0 or past the month end: month end)
);

CREATE TABLE TENPO (
    KAISYA  INTEGER      NOT NULL,
    TENPO   INTEGER      NOT NULL,
    NAME    VARCHAR(40)  NOT NULL,
    PRIMARY KEY (KAISYA, TENPO)
);

CREATE TABLE KMF (
    KAISYA  INTEGER      NOT NULL,
    KYAKU   BIGINT       NOT NULL,
    NAME    VARCHAR(40)  NOT NULL,
    TENPO   INTEGER      NOT NULL,       -- home store
    CHIKU   INTEGER      NOT NULL DEFAULT 0,
    ZIPCD   INTEGER      NOT NULL DEFAULT 0,
    RANK    INTEGER      NOT NULL DEFAULT 0,
    BIRTH   INTEGER      NOT NULL DEFAULT 0,  -- yyyymmdd
    PRIMARY KEY (KAISYA, KYAKU)
);

CREATE TABLE ZIPMF (
    ZIPCD   INTEGER      NOT NULL PRIMARY KEY,
    NM1     VARCHAR(40)  NOT NULL,
    NM2     VARCHAR(40)  NOT NULL
);

CREATE TABLE EIGYO (
    KAISYA  INTEGER      NOT NULL,
    TENPO   INTEGER      NOT NULL,
    YMD     INTEGER      NOT NULL,       -- yyyymmdd
    TENKINM VARCHAR(20)  NOT NULL,       -- weather
    PRIMARY KEY (KAISYA, TENPO, YMD)
);

CREATE TABLE TANTO (
    KAISYA  INTEGER      NOT NULL,
    TANTO   BIGINT       NOT NULL,
    NAME    VARCHAR(40)  NOT NULL,
    PRIMARY KEY (KAISYA, TANTO)
);

CREATE TABLE URTZM (
    KAISYA  INTEGER        NOT NULL,
    YMD     INTEGER        NOT NULL,     -- yyyymmdd
    TENPO   INTEGER        NOT NULL,
    KYAKU   BIGINT         NOT NULL,
    SYOHN   BIGINT         NOT NULL,     -- product
    BUNRI   INTEGER        NOT NULL,     -- classification
    BUMON   INTEGER        NOT NULL,     -- department
    MEISAI  INTEGER        NOT NULL,     -- detail kind
    KOSU    NUMERIC(12, 2) NOT NULL,
    URKEI   NUMERIC(14, 0) NOT NULL
);
CREATE INDEX URTZM_IDX_1 ON URTZM (KAISYA, YMD, TENPO, KYAKU);

INSERT INTO MSGMF (MSGNO, MSG) VALUES
    (15, 'データがありませんでした。'),
    (17, '入力状態に誤りが有ります。'),
    (20, 'エラーが発生しました。'),
    (21, 'キャンセルされました。'),
    (22, 'CSVファイルをオープンできませんでした。'),
    (23, 'PDFファイルをオープンできませんでした。'),
    (24, '印刷中です。'),
    (25, '印刷処理を終了しました。'),
    (26, 'CSVファイルを書き込みます。'),
    (27, 'CSVファイルを書き込みました。'),
    (28, 'PDFファイルを作成します。'),
    (29, 'PDFファイルを書き込みます。'),
    (37, 'データ取得中です。'),
    (87, '郵便番号が登録されていません'),
    (90, '画面定義ファイルを読み込めませんでした。');
