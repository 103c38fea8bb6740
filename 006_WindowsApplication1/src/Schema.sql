-- Schema of the translation database of TORTERIO_Translate (006).
-- Make a SQLite database:  sqlite3 TORTERIO_Translate.db < Schema.sql
-- Lang: one row per language. Knowhow: one row per text (WB_NR) and language (LA_NR).
CREATE TABLE Lang (
    LA_NR   INTEGER NOT NULL PRIMARY KEY,
    LA_Kurz VARCHAR(5) NOT NULL,
    LA_Lang VARCHAR(50) NOT NULL
);

CREATE TABLE Knowhow (
    WB_NR   INTEGER NOT NULL,
    WB_Text VARCHAR(255),
    LA_NR   INTEGER NOT NULL REFERENCES Lang (LA_NR),
    PRIMARY KEY (WB_NR, LA_NR)
);
