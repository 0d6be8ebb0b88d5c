-- Tables the GalriVik library reads and writes: properties, sequence numbers, the log.
CREATE TABLE プロパティマスタ (
    システムID   varchar(20)  NOT NULL,
    EXE名        varchar(50)  NOT NULL,
    プロパティ名 varchar(50)  NOT NULL,
    値           varchar(200),
    PRIMARY KEY (システムID, EXE名, プロパティ名)
);

CREATE TABLE 連番管理マスタ (
    連番種別     varchar(20) NOT NULL,
    採番年月日   varchar(8)  NOT NULL,
    連番         numeric(10),
    桁数         numeric(2),
    最小値       numeric(10),
    最大値       numeric(10),
    フォーマット varchar(50),
    PRIMARY KEY (連番種別, 採番年月日)
);
INSERT INTO 連番管理マスタ VALUES ('セッション番号', '00000000', NULL, 6, 1, 999999, '[YMD][SEQ]');
INSERT INTO 連番管理マスタ VALUES ('ログSEQ', '00000000', NULL, 8, 1, 99999999, '[YMD][SEQ]');

CREATE TABLE ログ (
    ログ連番          text PRIMARY KEY,
    会社コード        text,
    システムID        text,
    プログラムID      text,
    プログラムVER     text,
    メッセージ        text,
    OSVER             text,
    OSUSER            text,
    コンピュータ名    text,
    フレームワークVER text,
    コールスタック    text,
    エラーソース      text,
    エラーメッセージ  text,
    ログレベル        text,
    SQL文             text,
    ログ日時          text
);
