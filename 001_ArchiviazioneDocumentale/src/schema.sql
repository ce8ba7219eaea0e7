-- Tables of the document archive: arc_doc in the TO's dbfs folder, usr_prefs in the operator's folder.
create table if not exists arc_doc (tipo varchar(10), codice varchar(20), nome_file varchar(254), utente varchar(30), macchina varchar(100), data_creaz datetime, data_last datetime, nome_orig varchar(254), note_doc text, no_delete integer, no_import integer, no_modify integer, nome_app varchar(254), modello varchar(254));
create table if not exists usr_prefs (arcdocpath varchar(254));
