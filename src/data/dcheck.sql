-- Schema and seed of data/dcheck.mdb (read through the Jet stand-in in stubs/Jet).
CREATE TABLE 管理データ (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  サイト名 TEXT,
  URL TEXT,
  使用フラグ INTEGER,
  削除フラグ INTEGER
);
CREATE TABLE 設定データ (
  ID INTEGER PRIMARY KEY,
  インストールフラグ INTEGER,
  アプリケーションフラグ INTEGER,
  プロセスフラグ INTEGER,
  プリンタフォントフラグ INTEGER
);
INSERT INTO 設定データ VALUES (1, 1, 1, 1, 1);
