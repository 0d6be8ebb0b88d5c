-- Tables of 担当マスタ保守 (KSMSE010), with the 所属コード names its screen looks up.
CREATE TABLE 名称マスタ (
    分類   varchar(20) NOT NULL,
    コード varchar(10) NOT NULL,
    名称   varchar(40),
    PRIMARY KEY (分類, コード)
);
INSERT INTO 名称マスタ VALUES ('所属コード', '100', '総務部');
INSERT INTO 名称マスタ VALUES ('所属コード', '200', '営業部');
INSERT INTO 名称マスタ VALUES ('所属コード', '300', '製造部');

CREATE TABLE 担当マスタ (
    所属コード varchar(10) NOT NULL,
    担当コード varchar(10) NOT NULL,
    担当名     varchar(40),
    PRIMARY KEY (所属コード, 担当コード)
);
