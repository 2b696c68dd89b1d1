-- Tables of the "mate" database that MT1055 reads (PostgreSQL stands in for the suite's server),
-- with the fixed rows the program needs: its messages and the system row of company 1. Loading it
-- again keeps the data that is there.

CREATE TABLE IF NOT EXISTS msg (
    msg_no  integer PRIMARY KEY,
    msg     text    NOT NULL
);

-- System master: first month of the business year and closing day, per company.
CREATE TABLE IF NOT EXISTS systm (
    kaisya  integer PRIMARY KEY,
    hajime  integer NOT NULL,
    sime    integer NOT NULL
);

-- Name master: names by main and sub code; main 22 holds the district names (sub = district code).
CREATE TABLE IF NOT EXISTS sname (
    kaisya  integer NOT NULL,
    main    integer NOT NULL,
    sub     bigint  NOT NULL,
    nm      text    NOT NULL DEFAULT '',
    nm2     text    NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, main, sub)
);

-- Customer master: home store, district, rank and last sale date (yyyymmdd, 0 = none).
CREATE TABLE IF NOT EXISTS kmf (
    kaisya   integer NOT NULL,
    kyaku_cd bigint  NOT NULL,
    kyaku_nm text    NOT NULL DEFAULT '',
    zip      text    NOT NULL DEFAULT '',
    addr1    text    NOT NULL DEFAULT '',
    addr2    text    NOT NULL DEFAULT '',
    addr3    text    NOT NULL DEFAULT '',
    tel      text    NOT NULL DEFAULT '',
    k_tenpo  integer NOT NULL DEFAULT 0,
    chiku_cd integer NOT NULL DEFAULT 0,
    rank     integer NOT NULL DEFAULT 0,
    udate    integer NOT NULL DEFAULT 0,
    PRIMARY KEY (kaisya, kyaku_cd)
);

INSERT INTO msg (msg_no, msg) VALUES
    (15, '該当するデータがありません。'),
    (17, '再入力してください。'),
    (20, 'エラーが発生しました。'),
    (21, '処理を中止しました。'),
    (22, 'ファイルにアクセスできません。'),
    (23, 'ファイルにアクセスできません。'),
    (26, 'ＣＳＶファイルを書き出しています。'),
    (27, 'ＣＳＶファイルを書き出しました。'),
    (28, 'ＰＤＦファイルを書き出しています。'),
    (29, 'ＰＤＦファイルを書き出しました。'),
    (37, '検索しています。'),
    (90, '画面定義ファイルが読めません。')
ON CONFLICT DO NOTHING;

INSERT INTO systm (kaisya, hajime, sime) VALUES (1, 4, 31) ON CONFLICT DO NOTHING;
