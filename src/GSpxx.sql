-- The shared product database of the remote server (MariaDB, lower_case_table_names=1, utf8mb4).
-- Loading it again keeps the data.
create table if not exists SPXX (
  CZID decimal(18,0) not null primary key,
  SPMC varchar(24), SPTM varchar(13) not null default '', SPLB varchar(6), SPLBID int,
  SPJM varchar(10), SCCS varchar(13), GGXH varchar(13), SPDW varchar(13), CZY decimal(18,0));
create or replace view VW_SPXX as
  select CZID as 操作ID, SPMC as 商品名称, SPTM as 商品条码, SPLB as 所属类别, SPJM as 商品简码,
         SCCS as 生产厂商, GGXH as 规格型号, SPDW as 商品单位, CZY as 操作员 from SPXX;
create table if not exists DICT_SPLB (SPLBID int not null primary key, SPLB varchar(6));
create or replace view VW_GSPLB_GSPXX as select SPLBID, SPLB from DICT_SPLB;
create or replace view VW_SPXX_SPLB as
  select S.CZID, S.SPMC, S.SPTM, S.SPLBID, D.SPLB from SPXX S join DICT_SPLB D on D.SPLBID = S.SPLBID;
create or replace view VW_GSPXX_LBTJ as
  select D.SPLBID, D.SPLB, count(S.CZID) as SPSL from DICT_SPLB D left join SPXX S on S.SPLBID = D.SPLBID
  group by D.SPLBID, D.SPLB;
create table if not exists SPXXCOUNT (SPTM varchar(50) not null primary key, NOCOUNTS int not null default 0);
create or replace view VW_GSPXX_CLICK as
  select S.SPLB, S.SPTM, S.SPMC, C.NOCOUNTS from SPXX S join SPXXCOUNT C on C.SPTM = S.SPTM;
create table if not exists LOCALSPTM (SPTM varchar(50) not null, VV_ID decimal(18,0));
create table if not exists DBAUTODEAL (ID int not null auto_increment primary key, DEALTYPE varchar(10), AUTOSQL text);
create table if not exists PDXX (SPTM varchar(50), PDSL int, PDDATE datetime, CZY decimal(18,0),
  CO_ID decimal(18,0), VV_ID decimal(18,0));
create table if not exists mycolumns (TABLENAME varchar(50), COLNAME varchar(50), CAPTION varchar(50), WIDTH int);
create or replace function getdate() returns datetime return now();
-- counts each barcode that clients sent and SPXX lacks, once per row, then empties LOCALSPTM
delimiter //
create or replace procedure SP_DEAL_ALL()
begin
  insert into SPXXCOUNT (SPTM, NOCOUNTS)
    select SPTM, count(*) from LOCALSPTM where SPTM not in (select SPTM from SPXX) group by SPTM
    on duplicate key update NOCOUNTS = NOCOUNTS + values(NOCOUNTS);
  delete from LOCALSPTM;
end//
delimiter ;
-- the category dictionary's first entries
insert ignore into DICT_SPLB values (10,'饮料'),(1001,'果汁'),(100101,'苹果汁'),(1002,'水'),(20,'食品');
