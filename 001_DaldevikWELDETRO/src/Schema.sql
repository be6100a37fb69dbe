-- The tables that the SQL in Data (Globals.vb) uses, with the columns that SQL names; the
-- positional inserts into weldetro_status_info and web_audit2 fix those two tables' column order.
-- Loaded into the stand-in database (stubs/start-db.sh: MariaDB with sql_mode=ORACLE, which takes
-- Informix's "select unique" and nvl()). Informix's "current" (the time now) is unknown to MariaDB:
-- each table whose SQL writes it has a column "current" that is current_timestamp, virtual and
-- invisible (so positional inserts skip it), and the column written from it defaults to the time now.
drop table if exists weldetro_perp, loc_master, web_order_detail2, weldetro_status_info, web_audit2, zip_code;

create table weldetro_perp (
    locnum integer not null,
    sku varchar(20) not null,
    on_hand integer not null,
    primary key (locnum, sku)
);

create table loc_master (
    locnum integer not null primary key,
    zip varchar(10) not null
);

create table web_order_detail2 (
    order_num varchar(20) not null,
    order_group integer not null,
    row_id integer not null,
    sku varchar(20) not null,
    item_status varchar(20) not null,
    order_fulfill integer
);

create table weldetro_status_info (
    order_num varchar(20) not null,
    order_group integer not null,
    locnum integer not null,
    stat varchar(20) not null,
    change_dtim timestamp not null default current_timestamp,
    processed integer not null default 0,
    current timestamp as (current_timestamp) virtual invisible
);

create table web_audit2 (
    order_num varchar(20) not null,
    row_id integer not null,
    sku varchar(20) not null,
    locnum integer not null,
    action_app varchar(20) not null,
    item_status varchar(20) not null,
    audit_dtim timestamp not null default current_timestamp,
    processed integer not null default 0,
    current timestamp as (current_timestamp) virtual invisible
);

create table zip_code (
    zip varchar(10) not null primary key,
    latitude double not null,
    longitude double not null
);
