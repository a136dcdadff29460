-- Schema and demo data of the UTS_Core stand-in's SQLite database. UtsDb runs this script when
-- the database file is missing. The demo user's FTP settings point at the README's local server.
create table users (UserId integer primary key, UserName text unique, Password text,
  FtpHost text, FtpPort integer, FtpUser text, FtpPwd text);
create table production_lines (ID integer primary key, Name text unique);
create table projects (ProjectIndex integer primary key, Name text unique);
create table stations (StationID integer primary key, ProjectIndex integer, Name text,
  ArtworkOrder integer, PacketFile text);
create table customer_orders (OrderID integer primary key, Customer text, Status integer);
create table internal_orders (OrderID integer primary key, WorkOrder text);
create table sn_rules (ProjectIndex integer, StationID integer, OrderID integer, SnStart text, SnEnd text);

insert into users values (1, 'demo', 'demo', '127.0.0.1', 2121, 'uts', 'uts');
insert into production_lines (Name) values ('Q1'), ('Q2'), ('Q3');
insert into projects values (1, 'BLV-12'), (2, 'KX-7');
insert into stations values (1, 1, 'A1', 1, 'Packets/BLV-12_A1.pkt'), (2, 1, 'A2', 0, ''),
  (3, 2, 'B1', 0, '');
insert into customer_orders values (101, 'ACME', 0), (102, 'ACME', 0), (201, 'Globex', 0);
insert into internal_orders values (101, 'WO-101'), (102, 'WO-102'), (201, 'WO-201');
insert into sn_rules values (1, 1, 101, 'S1', 'S5'), (1, 2, 102, 'S1', 'S5'), (2, 3, 201, 'S1', 'S5');
