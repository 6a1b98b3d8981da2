-- The table of the PostgreSQL data provider. Safe to run again.
CREATE TABLE IF NOT EXISTS SimpleFeedback (
    ItemId serial PRIMARY KEY,
    ModuleId integer NOT NULL,
    Field1 varchar(2000)
);
