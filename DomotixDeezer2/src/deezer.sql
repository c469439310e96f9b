-- deezer.mdb, the Deezer song library that cls_deezer_lib searches; the build makes it from this
-- text and ships it in deezer.zip, which the module unzips on first use.
create table tbl_song (id integer primary key, title varchar(100), artist varchar(100), album varchar(100));
insert into tbl_song values (11, 'Vent du nord', 'Les Marmottes', 'Sommets');
insert into tbl_song values (12, 'Minuit', 'Clara Nuit', 'Lune rousse');
insert into tbl_song values (13, 'Vagues', 'Trio Azur', 'Sur la plage');
insert into tbl_song values (14, 'Neige de mai', 'Les Marmottes', 'Sommets');
insert into tbl_song values (15, 'Étoile filante', 'Clara Nuit', 'Lune rousse');
insert into tbl_song values (16, 'Marée haute', 'Trio Azur', 'Sur la plage');
