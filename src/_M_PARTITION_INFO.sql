-- Management table of the partition settings: one row per partitioned (parent) table.
-- Run once in every database whose partitioned tables the program keeps supplied:
--   psql -h <host> -U <user> -d <database> -f src/_M_PARTITION_INFO.sql
CREATE TABLE _m_partition_info (
    oid            bigint,          -- pg_class.oid of the partitioned table
    table_name     varchar(128),    -- its name, kept in upper case
    start_value    varchar(64),     -- first key value (a date for Month / Year, a number for Number)
    interval_type  varchar(16),     -- Month, Year or Number
    interval_num   numeric,         -- width of one partition
    delflg         integer,
    ymd_insert     timestamp,
    tanto_insert   varchar(64),
    ymd_update     timestamp,
    tanto_update   varchar(64),
    pg_update      varchar(64),     -- the program that wrote the row
    create_ok_flg  integer,         -- 1 once partitions were created directly in the database
    create_ymd     timestamp,
    create_count   integer          -- partitions created so far
);
