-- Schema of the menu database BK35MENU (PostgreSQL): the users the menu export writes out.
CREATE TABLE ID_USER (
    UserID   varchar(20) PRIMARY KEY,
    UserName varchar(40) NOT NULL DEFAULT '',
    UserPwd  varchar(200) NOT NULL DEFAULT '',
    GrpID    varchar(10) NOT NULL DEFAULT ''
);
