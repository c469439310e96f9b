-- tv_prog.mdb, the programme guide: cls_guidetv_generator loads the XMLTV guide into it and
-- cls_program_manager reads it. The OleDb stand-in (stubs/OleDb) makes the database from this text.
create table tbl_channel (chan_name varchar(50), chan_image blob);
create table tbl_program (prog_num integer primary key autoincrement, prog_day datetime, prog_time_start datetime,
  prog_time_stop datetime, prog_title varchar(90), prog_duration integer, prog_category varchar(50), prog_year varchar(10),
  prog_summary text, prog_channel varchar(50), prog_actors varchar(254), prog_director varchar(99), prog_age_limit varchar(10),
  prog_image blob);
