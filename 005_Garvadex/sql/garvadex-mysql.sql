-- Garvadex MySQL database: the class editor's tables (005 MySQL/CClass.vb,
-- MySQL/Facultes/Scripts.vb, LanreZa), the craft menu tables (console command "m",
-- CServer.ExportBlackSmithMenu) and the forum tables that ForumClasses.vb uses, with the table
-- prefix phpbb_.

-- Classes: CClass's SELECT reads classuid, name, parentuid, desc, ArmorLvl by position.
CREATE TABLE classes (
    classuid int NOT NULL AUTO_INCREMENT PRIMARY KEY,
    name varchar(100) NOT NULL DEFAULT '',
    parentuid int NOT NULL DEFAULT 0,
    `desc` text,
    ArmorLvl int NOT NULL DEFAULT 0,
    countParent int NOT NULL DEFAULT 0
);

-- Skill values of a class, in tenths (CClass_Skill reads classuid, skilluid, value by position).
CREATE TABLE skillclass (
    classuid int NOT NULL,
    skilluid int NOT NULL,
    value int NOT NULL DEFAULT 0
);

-- Ability levels of a class (CFacultesValue reads facid, classid, lvl by position).
CREATE TABLE facclass (
    facid int NOT NULL,
    classid int NOT NULL,
    lvl int NOT NULL DEFAULT 0
);

-- Skills; id is the client's skill number, starting at 0. The code names this table Skill, and
-- table names are case-sensitive on Linux.
CREATE TABLE Skill (
    id int NOT NULL PRIMARY KEY,
    `key` varchar(50) NOT NULL DEFAULT '',
    title varchar(100) NOT NULL DEFAULT '',
    defname varchar(50) NOT NULL DEFAULT ''
);

-- Abilities: CFacultes reads SELECT * by position, so the columns keep this order. The id is
-- typed in by staff. enabled is never written by the code; False marks a retired ability.
CREATE TABLE facultes (
    id int NOT NULL PRIMARY KEY,
    name varchar(100) NOT NULL DEFAULT '',
    advrate float NOT NULL DEFAULT 0,
    `value` int NOT NULL DEFAULT 0,
    groupid int NOT NULL DEFAULT 0,
    maxlvl int NOT NULL DEFAULT 0,
    maxscripted int NOT NULL DEFAULT 0,
    `desc` text,
    enabled tinyint(1) NOT NULL DEFAULT 1
);

-- Ability groups: SELECT * read by position (groupid, groupname).
CREATE TABLE facultes_grp (
    groupid int NOT NULL AUTO_INCREMENT PRIMARY KEY,
    groupname varchar(100) NOT NULL DEFAULT ''
);

-- Craft menu, rebuilt by the console command "m".
CREATE TABLE craft_categories (
    id int NOT NULL AUTO_INCREMENT PRIMARY KEY,
    name varchar(100) NOT NULL DEFAULT '',
    skill varchar(50) NOT NULL DEFAULT ''
);

CREATE TABLE craft_subcategory (
    id int NOT NULL AUTO_INCREMENT PRIMARY KEY,
    catid int NOT NULL DEFAULT 0,
    name varchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE craft_items (
    id int NOT NULL AUTO_INCREMENT PRIMARY KEY,
    craft_subcategory int NOT NULL DEFAULT 0,
    itemname varchar(100) NOT NULL DEFAULT '',
    itemdefname varchar(100) NOT NULL DEFAULT '',
    skill varchar(50) NOT NULL DEFAULT '',
    skillvalue int NOT NULL DEFAULT 0
);

-- Forum (phpBB-style board). Times are seconds since 1970-01-01. CForumUsers.AddUser writes
-- user_id itself (MAX + 1). user_level stays tinyint(4): a tinyint(1) would come back as
-- Boolean, and GetUser reads it as SByte.
CREATE TABLE phpbb_users (
    user_id mediumint(8) NOT NULL PRIMARY KEY,
    username varchar(25) NOT NULL DEFAULT '',
    user_regdate int NOT NULL DEFAULT 0,
    user_password varchar(32) NOT NULL DEFAULT '',
    user_email varchar(255) NOT NULL DEFAULT '',
    user_icq varchar(15) NOT NULL DEFAULT '',
    user_website varchar(100) NOT NULL DEFAULT '',
    user_occ varchar(100) NOT NULL DEFAULT '',
    user_from varchar(100) NOT NULL DEFAULT '',
    user_interests varchar(255) NOT NULL DEFAULT '',
    user_sig text,
    user_sig_bbcode_uid char(10) NOT NULL DEFAULT '',
    user_avatar varchar(100) NOT NULL DEFAULT '',
    user_avatar_type tinyint(4) NOT NULL DEFAULT 0,
    user_viewemail tinyint(1) NOT NULL DEFAULT 0,
    user_aim varchar(255) NOT NULL DEFAULT '',
    user_yim varchar(255) NOT NULL DEFAULT '',
    user_msnm varchar(255) NOT NULL DEFAULT '',
    user_attachsig tinyint(1) NOT NULL DEFAULT 0,
    user_allowsmile tinyint(1) NOT NULL DEFAULT 1,
    user_allowhtml tinyint(1) NOT NULL DEFAULT 1,
    user_allowbbcode tinyint(1) NOT NULL DEFAULT 1,
    user_allow_viewonline tinyint(1) NOT NULL DEFAULT 1,
    user_notify tinyint(1) NOT NULL DEFAULT 0,
    user_notify_pm tinyint(1) NOT NULL DEFAULT 1,
    user_popup_pm tinyint(1) NOT NULL DEFAULT 1,
    user_timezone decimal(5,2) NOT NULL DEFAULT 0,
    user_dateformat varchar(14) NOT NULL DEFAULT '',
    user_lang varchar(255) NOT NULL DEFAULT '',
    user_style tinyint(4) NOT NULL DEFAULT 0,
    user_level tinyint(4) NOT NULL DEFAULT 0,
    user_allow_pm tinyint(1) NOT NULL DEFAULT 1,
    user_active tinyint(1) NOT NULL DEFAULT 1,
    user_actkey varchar(32) NOT NULL DEFAULT '',
    user_posts mediumint(8) unsigned NOT NULL DEFAULT 0,
    user_rank int NOT NULL DEFAULT 0
);

-- A board is installed with its guest account; AddUser numbers new users from MAX(user_id) + 1.
INSERT INTO phpbb_users (user_id, username, user_active) VALUES (-1, 'Anonymous', 0);

CREATE TABLE phpbb_groups (
    group_id mediumint(8) NOT NULL AUTO_INCREMENT PRIMARY KEY,
    group_name varchar(40) NOT NULL DEFAULT '',
    group_description varchar(255) NOT NULL DEFAULT '',
    group_single_user tinyint(1) NOT NULL DEFAULT 1,
    group_moderator mediumint(8) NOT NULL DEFAULT 0
);

CREATE TABLE phpbb_user_group (
    group_id mediumint(8) NOT NULL DEFAULT 0,
    user_id mediumint(8) NOT NULL DEFAULT 0,
    user_pending tinyint(1) NOT NULL DEFAULT 0
);

CREATE TABLE phpbb_topics (
    topic_id mediumint(8) unsigned NOT NULL AUTO_INCREMENT PRIMARY KEY,
    forum_id smallint(5) unsigned NOT NULL DEFAULT 0,
    topic_title varchar(60) NOT NULL DEFAULT '',
    topic_poster mediumint(8) NOT NULL DEFAULT 0,
    topic_time int NOT NULL DEFAULT 0,
    topic_views mediumint(8) unsigned NOT NULL DEFAULT 0,
    topic_replies mediumint(8) unsigned NOT NULL DEFAULT 0,
    topic_first_post_id mediumint(8) unsigned NOT NULL DEFAULT 0,
    topic_last_post_id mediumint(8) unsigned NOT NULL DEFAULT 0
);

CREATE TABLE phpbb_posts (
    post_id mediumint(8) unsigned NOT NULL AUTO_INCREMENT PRIMARY KEY,
    topic_id mediumint(8) unsigned NOT NULL DEFAULT 0,
    forum_id smallint(5) unsigned NOT NULL DEFAULT 0,
    poster_id mediumint(8) NOT NULL DEFAULT 0,
    post_time int NOT NULL DEFAULT 0,
    poster_ip char(8) NOT NULL DEFAULT '',
    post_username varchar(25) NOT NULL DEFAULT '',
    post_edit_time int
);
