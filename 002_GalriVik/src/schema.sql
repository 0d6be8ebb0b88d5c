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
    ログ連番          varchar(20) PRIMARY KEY,
    会社コード        varchar(20),
    システムID        varchar(20),
    プログラムID      varchar(50),
    プログラムVER     varchar(20),
    メッセージ        text,
    OSVER             varchar(100),
    OSUSER            varchar(50),
    コンピュータ名    varchar(50),
    フレームワークVER varchar(50),
    コールスタック    text,
    エラーソース      text,
    エラーメッセージ  text,
    ログレベル        varchar(20),
    SQL文             text,
    ログ日時          varchar(20)
);
