-- MT0224 発注検討表２: schema and messages. Dates are yyyyMMdd integers.
SET client_min_messages = warning;
DROP TABLE IF EXISTS MSG, SYSTM, SNAME, TENPO, BUMON, SIIRE, MAKER, TANTO, SYOHN, URIAGE, TANA, ZAIDATA, TANAKAN;

CREATE TABLE MSG (MSGNO integer PRIMARY KEY, MSG varchar(200) NOT NULL);
CREATE TABLE SYSTM (KAISYA integer PRIMARY KEY, HAJIME integer NOT NULL DEFAULT 4, SIME integer NOT NULL DEFAULT 0);
CREATE TABLE SNAME (KAISYA integer, MAIN integer, SUB bigint, NAME varchar(40) NOT NULL DEFAULT '',
  VALUE1 numeric(13,2) NOT NULL DEFAULT 0, PRIMARY KEY (KAISYA, MAIN, SUB));
CREATE TABLE TENPO (TENPO integer PRIMARY KEY, NAME varchar(40) NOT NULL DEFAULT '');
CREATE TABLE BUMON (BUMON integer PRIMARY KEY, NAME varchar(40) NOT NULL DEFAULT '');
CREATE TABLE SIIRE (SIIRE integer PRIMARY KEY, NAME varchar(40) NOT NULL DEFAULT '');
CREATE TABLE MAKER (MAKER integer PRIMARY KEY, NAME varchar(40) NOT NULL DEFAULT '');
CREATE TABLE TANTO (TANTO integer PRIMARY KEY, NAME varchar(40) NOT NULL DEFAULT '', LEVEL integer NOT NULL DEFAULT 0);
CREATE TABLE SYOHN (SYOHN bigint PRIMARY KEY, NAME varchar(60) NOT NULL DEFAULT '',
  DAIBUNRI integer NOT NULL DEFAULT 0, BUNRI integer NOT NULL DEFAULT 0, BUMON integer NOT NULL DEFAULT 0,
  SIIRE integer NOT NULL DEFAULT 0, MAKER integer NOT NULL DEFAULT 0, CLASS integer NOT NULL DEFAULT 0,
  HINBAN varchar(15) NOT NULL DEFAULT '', COLOR integer NOT NULL DEFAULT 0, SIZE integer NOT NULL DEFAULT 0,
  KISETU integer NOT NULL DEFAULT 0, GENKA integer NOT NULL DEFAULT 0, BAIKA integer NOT NULL DEFAULT 0);
CREATE TABLE URIAGE (TENPO integer NOT NULL, URIDATE integer NOT NULL, SYOHN bigint NOT NULL,
  KOSU numeric(11,2) NOT NULL DEFAULT 0, TANTO integer NOT NULL DEFAULT 0, TOKUI integer NOT NULL DEFAULT 0,
  REJI integer NOT NULL DEFAULT 0);
CREATE TABLE TANA (TENPO integer NOT NULL, TANADATE integer NOT NULL, SYOHN bigint NOT NULL,
  KOSU numeric(11,2) NOT NULL DEFAULT 0);
-- KBN: 7 purchase, 8 transfer in, 9 transfer out (stored negative), 10 adjustment
CREATE TABLE ZAIDATA (TENPO integer NOT NULL, ZDATE integer NOT NULL, SYOHN bigint NOT NULL,
  KBN integer NOT NULL, KOSU numeric(11,2) NOT NULL DEFAULT 0);
-- work rows per terminal (TNTENPO, TNMTNO)
CREATE TABLE TANAKAN (KAISYA integer NOT NULL, TNTENPO integer NOT NULL, TNMTNO integer NOT NULL,
  TENPO integer NOT NULL, SYOHN bigint NOT NULL);

INSERT INTO SYSTM (KAISYA, HAJIME, SIME) VALUES (1, 4, 0);

INSERT INTO MSG (MSGNO, MSG) VALUES
 (15, '該当するデータがありません。条件を指定し直してください。'),
 (17, '入力エラーがあります。内容を確認してください。'),
 (20, 'ファイルの書き込みでエラーが発生しました。'),
 (21, 'ファイル名が正しくありません。拡張子を確認してください。'),
 (22, 'ファイルの書出しを中止しました。'),
 (23, 'ＰＤＦファイルの作成を中止しました。'),
 (24, '印字しています。しばらくお待ちください。'),
 (25, '印字が終了しました。'),
 (26, 'ＣＳＶファイルを作成しています。'),
 (27, 'ＣＳＶファイルの作成が終了しました。'),
 (28, 'ＰＤＦファイル名を指定してください。'),
 (29, 'ＰＤＦファイルを作成しています。'),
 (37, 'データを集計しています。しばらくお待ちください。'),
 (90, '画面定義ファイルが読めません。ファイルを確認してください。');
