-- Tables of the library (free tables of the TO's dbfs folder): error log and watchdog.
create table if not exists error (data datetime, ora varchar(8), errore text, macchina varchar(100), tipolog varchar(1), utente varchar(30), programma varchar(100));
create table if not exists watchdog (titolo varchar(100), stato varchar(1), parametri varchar(254), updated integer default 0);
