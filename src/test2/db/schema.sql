-- Tables of the schedule web app (SQL Server), with the least seed data a user needs to start:
-- an authority, three members, three tasks and three work divisions.

CREATE TABLE Mf_Authority (
    Mf_Id int NOT NULL PRIMARY KEY,
    Mf_Value nvarchar(20) NULL
);

CREATE TABLE Mc_Member (
    Mc_Id int NOT NULL PRIMARY KEY,
    Mc_Name nvarchar(50) NULL,
    Mc_Status int NOT NULL DEFAULT 1,
    Mc_Authority int NULL
);

CREATE TABLE Ma_Task (
    Ma_Id int NOT NULL PRIMARY KEY,
    Ma_ShortTitle nvarchar(50) NULL,
    Ma_SubTitle nvarchar(100) NULL
);

CREATE TABLE Mz_Div (
    Mz_Id int NOT NULL,
    Mz_Div int NOT NULL,
    Mz_Name nvarchar(50) NULL,
    PRIMARY KEY (Mz_Div, Mz_Id)
);

CREATE TABLE Ta_Schedule (
    Ta_Account int NOT NULL,
    Ta_Id int NOT NULL,
    Ta_TaskId int NULL,
    Ta_Status int NULL,
    Ta_Date datetime NULL,
    Ta_MadeMemberId int NULL,
    Ta_MadeDate datetime NULL,
    Ta_UpdataMemberId int NULL,
    Ta_UpdateDate datetime NULL,
    Ta_Memo nvarchar(200) NULL,
    PRIMARY KEY (Ta_Account, Ta_Id)
);

CREATE TABLE Tb_ScheduleMember (
    Tb_ScheduleAccount int NOT NULL,
    Tb_ScheduleId int NOT NULL,
    Tb_memberId int NOT NULL,
    Tb_TiemFrom1 datetime NULL,
    Tb_TimeTo1 datetime NULL,
    Tb_TiemFrom2 datetime NULL,
    Tb_TimeTo2 datetime NULL,
    Tb_TiemFrom3 datetime NULL,
    Tb_TimeTo3 datetime NULL,
    Tb_Memo nvarchar(200) NULL,
    PRIMARY KEY (Tb_ScheduleAccount, Tb_ScheduleId, Tb_memberId)
);

CREATE TABLE Tc_ScheduleDetail (
    Tc_ScheduleAccount int NOT NULL,
    Tc_ScheduleId int NOT NULL,
    Tc_SubId int NOT NULL,
    Tc_MemberId int NULL,
    Tc_ActDiv int NULL,
    Tc_AtcText nvarchar(200) NULL,
    Tc_ActDec int NULL,
    PRIMARY KEY (Tc_ScheduleAccount, Tc_ScheduleId, Tc_SubId)
);

INSERT INTO Mf_Authority (Mf_Id, Mf_Value) VALUES (1, N'777');

INSERT INTO Mc_Member (Mc_Id, Mc_Name, Mc_Status, Mc_Authority) VALUES (1, N'山田 太郎', 1, 1);
INSERT INTO Mc_Member (Mc_Id, Mc_Name, Mc_Status, Mc_Authority) VALUES (2, N'佐藤 花子', 1, 1);
INSERT INTO Mc_Member (Mc_Id, Mc_Name, Mc_Status, Mc_Authority) VALUES (3, N'鈴木 一郎', 1, 1);

INSERT INTO Ma_Task (Ma_Id, Ma_ShortTitle, Ma_SubTitle) VALUES (1, N'会議', N'定例会議');
INSERT INTO Ma_Task (Ma_Id, Ma_ShortTitle, Ma_SubTitle) VALUES (2, N'出張', N'客先訪問');
INSERT INTO Ma_Task (Ma_Id, Ma_ShortTitle, Ma_SubTitle) VALUES (3, N'研修', N'社内研修');

INSERT INTO Mz_Div (Mz_Id, Mz_Div, Mz_Name) VALUES (1, 1, N'準備');
INSERT INTO Mz_Div (Mz_Id, Mz_Div, Mz_Name) VALUES (2, 1, N'作業');
INSERT INTO Mz_Div (Mz_Id, Mz_Div, Mz_Name) VALUES (3, 1, N'報告');
