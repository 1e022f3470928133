-- The tables that ModLov's lists read: key column first, display column (name) second.
create table if not exists common (grp varchar(20) not null, code varchar(20) not null, name varchar(100) not null, upcode varchar(20) not null default '', primary key (grp, code));
create table if not exists def_date (grp varchar(20) not null, pdate date not null, name varchar(100) not null, upcode varchar(20) not null default '', primary key (grp, pdate));
create table if not exists company (cid varchar(20) primary key, name varchar(100) not null);
create table if not exists users (cid varchar(20) not null, uid varchar(20) not null, name varchar(100) not null, primary key (cid, uid));
create table if not exists btype (jid varchar(20) primary key, name varchar(100) not null, buykid varchar(20) not null default '');
