-- picture_thumb.mdb, the photo thumbnails of cls_vignette (in the photo preferences folder). The
-- OleDb stand-in (stubs/OleDb) makes the database from this text.
create table tbl_thumb (pict_path varchar(255), pict_thumb blob);
