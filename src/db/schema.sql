-- The site's database (MariaDB, loaded by scripts/db): the tables and stored procedures the
-- site's code uses. Measurement, alert, hourly and voltage rows come from the field collector.
-- Columns that the site's inserts without a column list leave out (identities, and the command
-- type that one form of the terminal_send insert omits) are INVISIBLE.

-- Communication hosts. MobileNo 20000000000 marks an ID handed out by sp_return_commid and not
-- yet saved, 10000000000 one that the configuration page has taken over for editing. The query
-- page finds a host's CommID in the second column of its rows.
create table commsetting (
	ID int not null auto_increment unique,
	CommID varchar(2) not null primary key,
	CommName varchar(50),
	MobileNo varchar(11),
	COMPortID varchar(10),
	CommSpeed int default 0,
	ReceiveCycle int default 0,
	Note varchar(100),
	TransType int,
	APN varchar(50),
	Dns1 varchar(20),
	Dns2 varchar(20),
	IP varchar(20)
);

-- Field terminals; MobileNo marks IDs being added as in commsetting.
create table terminalsetting (
	TermID varchar(4) not null primary key,
	TermName varchar(20),
	Type varchar(20),
	Manu varchar(50),
	InstallDate datetime,
	InstallAddr varchar(100),
	InstallLoca varchar(50),
	I_Anol int,
	I_Digi int,
	N_VoltAlert decimal(18,3),
	N_VoltClose decimal(18,3),
	CollCycle int,
	SendCycle int,
	SaveCycle int,
	Note varchar(100),
	MobileNo varchar(11),
	ServiceCentre varchar(11),
	CommID varchar(2),
	CommID_1 varchar(2),
	CommID_2 varchar(2),
	CommID_3 varchar(2),
	CommID_4 varchar(2),
	CommID_5 varchar(2),
	IsOpen boolean not null default 0,
	IsSendA boolean not null default 0,
	IsSendCA boolean not null default 0,
	OpenTime1 varchar(4),
	OpenTime2 varchar(4),
	OpenTime3 varchar(4),
	OpenTime4 varchar(4),
	OpenTime5 varchar(4),
	OpenDuration1 varchar(2),
	OpenDuration2 varchar(2),
	OpenDuration3 varchar(2),
	OpenDuration4 varchar(2),
	OpenDuration5 varchar(2),
	TransType int,
	RegionID int
);

-- Commands waiting to be sent to a terminal.
create table terminal_send (
	TermID varchar(4) not null,
	CommandType varchar(10) invisible
);

-- Meters (measuring points) on terminal ports; MeasureID is TermID followed by the data type.
create table metersetting (
	MeterID varchar(10),
	MeterName varchar(50),
	MeterType varchar(20),
	Manu varchar(50),
	InstallDate datetime,
	InstallLoca varchar(50),
	InstallAddr varchar(100),
	SignalType varchar(20),
	TermID varchar(4),
	MeasureID varchar(6) not null primary key,
	MeasureName varchar(50),
	DataType varchar(2),
	C_Unit varchar(10),
	N_Range double,
	N_Elevation decimal(18,3),
	N_Precision decimal(18,0),
	N_Decimal decimal(18,0),
	N_Scale decimal(18,8),
	N_Offset decimal(18,8),
	N_Max decimal(18,3),
	N_Min decimal(18,3),
	N_Ratio decimal(18,3),
	Note varchar(100),
	I_Type int,
	I_Open boolean not null default 0,
	PortID varchar(2),
	SendOutData smallint not null default 0,
	SendChangeData smallint not null default 0
);

-- Meter types with the defaults a new meter takes.
create table meterinfo (
	MeterID varchar(10) not null primary key,
	MeterName varchar(50),
	MeterType varchar(20),
	Manu varchar(50),
	SignalType varchar(20),
	DataType varchar(2),
	C_Unit varchar(10),
	N_Range double,
	N_Precision decimal(18,0),
	N_Decimal decimal(18,0),
	N_Scale decimal(18,8),
	N_Offset decimal(18,8),
	N_Max decimal(18,3),
	N_Min decimal(18,3),
	N_Ratio decimal(18,3)
);

-- Terminal types (data logger types) with the defaults a new terminal takes.
create table dataloginfo (
	DLTypeID varchar(20) not null primary key,
	Manu varchar(50),
	I_Anol int,
	I_Digi int,
	N_VoltAlert decimal(18,3),
	N_VoltClose decimal(18,3),
	CollCycle int,
	SendCycle int,
	SaveCycle int
);

-- The meters (by data type) each terminal type carries.
create table datalogtemplet (
	DLTypeID varchar(20),
	MeterID varchar(10),
	DataType varchar(2)
);

-- Data types: ID is the two-digit type in MeasureID ('01' pressure); Class 0 for the operation
-- report, 1 for the flow report.
create table datatype_config (
	ID varchar(2) not null primary key,
	Name varchar(50),
	Class int
);

-- Measuring points as the analysis pages see them.
create table measuresetting (
	MeasureID varchar(6) not null primary key,
	MeasureName varchar(50),
	GroupID varchar(10),
	Address varchar(100),
	GPS_X int not null default 0,
	GPS_Y int not null default 0,
	OrderID int
);

create table measuregroup (
	GroupID int not null auto_increment primary key invisible,
	GroupName varchar(50),
	Note varchar(200)
);

-- Readings (I_Tag 0 normal, 1 over, 2 under the limits; I_Sign 1 unconfirmed).
create table measuredata (
	MeasureID varchar(6) not null,
	MeasureName varchar(50),
	I_DataType varchar(2),
	CollDateTime datetime not null,
	N_Num decimal(18,3),
	I_Tag int,
	I_Sign int not null default 0,
	primary key (MeasureID, CollDateTime)
);

-- Out-of-limit alerts.
create table measureoutalert (
	MeasureID varchar(6) not null,
	MeasureName varchar(50),
	CollDateTime datetime not null,
	N_Num decimal(18,3),
	I_Tag int,
	I_Sign int not null default 1
);

-- Sudden-change alerts.
create table measurebreakalert (
	MeasureID varchar(6) not null,
	MeasureName varchar(50),
	CollStartTime datetime,
	N_StartNum decimal(18,3),
	CollEndTime datetime not null,
	N_EndNum decimal(18,3),
	N_Ratio decimal(18,3),
	I_Tag int,
	I_Sign int not null default 1
);

-- Terminal supply voltage (MeasureID is TermID followed by '05').
create table measurevoltage (
	MeasureID varchar(6) not null,
	MeasureName varchar(50),
	CollDateTime datetime not null,
	N_Voltage decimal(18,3),
	I_Tag int
);

-- Hourly averages.
create table hour_analyse (
	MeasureID varchar(6) not null,
	CollDateTime datetime not null,
	N_Avg decimal(18,3),
	N_Max decimal(18,3),
	N_Min decimal(18,3),
	I_DataType varchar(2)
);

-- Daily pressure statistics: samples, samples within limits (HG), pass rate (HGL), average (AP).
create table avgpressure_stat (
	ID int not null auto_increment primary key invisible,
	MeasureID varchar(6) not null,
	CollDate datetime not null,
	N_Count int,
	N_HG int,
	N_HGL decimal(18,3),
	N_AP decimal(18,3),
	N_Max decimal(18,3),
	N_Min decimal(18,3),
	I_Tag int
);

-- Pressure alert levels.
create table alert_config (
	DataType varchar(2) not null,
	Level_ID int not null,
	Num decimal(18,3)
);

-- Site settings by name.
create table app_data_config (
	C_EName varchar(50) not null primary key,
	C_CName varchar(50),
	C_Value varchar(100)
);

-- Modules of the menu (I_Class 1..3 the menu row, I_Tag 1 in use).
create table app_module_config (
	ID int not null primary key,
	C_Name varchar(50),
	I_Tag int,
	I_Class int,
	I_Index int
);

create table dc_userinfo (
	UserName varchar(50),
	Account varchar(50) not null primary key,
	PWS varchar(50)
);

-- The modules each account may use.
create table dc_mapping (
	Account varchar(50) not null,
	ID int not null
);

-- Districts with their map image.
create table region (
	ID int not null primary key,
	Name varchar(50),
	SRC varchar(200)
);

-- Place names by their initials.
create table address (
	ACRO_CHN varchar(50),
	NORM_CHN varchar(100)
);

-- Stored procedures. Error outputs are empty (or 0) on success.
delimiter //

-- Data logger (terminal) types.
create procedure sp_Query_DataLog_Type()
	select DLTypeID from dataloginfo order by DLTypeID//

-- Reserves CommNum free host IDs as rows marked 20000000000; NewID lists them, each followed by
-- a comma, or holds a message without a trailing comma when there are not enough.
create procedure sp_return_commid(in CommNum int, out NewID varchar(30))
begin
	declare n int default 1;
	declare found int default 0;
	set NewID = '';
	while found < CommNum and n <= 99 do
		if not exists (select * from commsetting where CommID = lpad(n, 2, '0')) then
			insert into commsetting (CommID, MobileNo) values (lpad(n, 2, '0'), '20000000000');
			set NewID = concat(NewID, lpad(n, 2, '0'), ',');
			set found = found + 1;
		end if;
		set n = n + 1;
	end while;
	if found < CommNum then
		set NewID = '通讯主机编号已用完';
	end if;
end//

-- Reserves LogNum free terminal IDs as sp_return_commid does for hosts.
create procedure sp_return_termid(in LogNum int, out NewID varchar(50))
begin
	declare n int default 1;
	declare found int default 0;
	set NewID = '';
	while found < LogNum and n <= 9999 do
		if not exists (select * from terminalsetting where TermID = lpad(n, 4, '0')) then
			insert into terminalsetting (TermID, MobileNo) values (lpad(n, 4, '0'), '20000000000');
			set NewID = concat(NewID, lpad(n, 4, '0'), ',');
			set found = found + 1;
		end if;
		set n = n + 1;
	end while;
	if found < LogNum then
		set NewID = '终端编号已用完';
	end if;
end//

-- Deletes a host (reserved or saved): Err 1 when there is none, 2 when terminals still use it.
create procedure sp_Del_CommID_at_Adding(in strCommID varchar(30), out Err int)
begin
	if not exists (select * from commsetting where CommID = strCommID) then
		set Err = 1;
	elseif exists (select * from terminalsetting where CommID = strCommID) then
		set Err = 2;
	else
		delete from commsetting where CommID = strCommID;
		set Err = 0;
	end if;
end//

create procedure sp_Del_CommID_at_Adding_for_v3(in strCommID varchar(30), out Err int)
	call sp_Del_CommID_at_Adding(strCommID, Err)//

-- Deletes a terminal (reserved or saved) with its meters: Err 1 when there is none.
create procedure sp_Del_TermID_at_Adding(in strTermID varchar(30), out Err int)
begin
	if not exists (select * from terminalsetting where TermID = strTermID) then
		set Err = 1;
	else
		delete from metersetting where TermID = strTermID;
		delete from terminalsetting where TermID = strTermID;
		set Err = 0;
	end if;
end//

-- Saves a host: the reserved row takes the values, or a new row is made.
create procedure sp_AddNewComm(in newCommName varchar(50), in newMobileNo varchar(11),
	in newCOMPortID varchar(10), in newCommSpeed int, in newReceiveCycle int,
	in newNote varchar(100), in newCommID varchar(2), out ErrMessage varchar(30))
	call sp_AddNewComm_for_v3(newCommName, newMobileNo, newCOMPortID, newCommSpeed,
		newReceiveCycle, newNote, newCommID, 0, null, null, null, null, ErrMessage)//

create procedure sp_AddNewComm_for_v3(in newCommName varchar(50), in newMobileNo varchar(11),
	in newCOMPortID varchar(10), in newCommSpeed int, in newReceiveCycle int,
	in newNote varchar(100), in newCommID varchar(2), in newTransType int, in newAPN varchar(50),
	in newDns1 varchar(20), in newDns2 varchar(20), in newIP varchar(20), out ErrMessage varchar(30))
begin
	set ErrMessage = '';
	if exists (select * from commsetting where MobileNo = newMobileNo and CommID <> newCommID) then
		set ErrMessage = '移动通讯号已被使用';
	else
		if not exists (select * from commsetting where CommID = newCommID) then
			insert into commsetting (CommID) values (newCommID);
		end if;
		update commsetting set CommName = newCommName, MobileNo = newMobileNo,
			COMPortID = newCOMPortID, CommSpeed = newCommSpeed, ReceiveCycle = newReceiveCycle,
			Note = newNote, TransType = newTransType, APN = newAPN, Dns1 = newDns1, Dns2 = newDns2,
			IP = newIP
		where CommID = newCommID;
	end if;
end//

-- Saves a new terminal of a host with the defaults of its type (dataloginfo).
create procedure sp_Add_New_Term(in newTermID varchar(4), in newTermName varchar(20),
	in newTermType varchar(20), in newDate datetime, in newAddr varchar(100),
	in newMobileNo varchar(11), in newCommID varchar(2), out ErrMessage varchar(30))
begin
	set ErrMessage = '';
	if not exists (select * from terminalsetting where TermID = newTermID) then
		insert into terminalsetting (TermID) values (newTermID);
	end if;
	update terminalsetting t left join dataloginfo d on d.DLTypeID = newTermType
	set t.TermName = newTermName, t.Type = newTermType, t.InstallDate = newDate,
		t.InstallAddr = newAddr, t.MobileNo = newMobileNo, t.CommID = newCommID, t.Manu = d.Manu,
		t.I_Anol = d.I_Anol, t.I_Digi = d.I_Digi, t.N_VoltAlert = d.N_VoltAlert,
		t.N_VoltClose = d.N_VoltClose, t.CollCycle = d.CollCycle, t.SendCycle = d.SendCycle,
		t.SaveCycle = d.SaveCycle
	where t.TermID = newTermID;
end//

-- Reads one terminal into the outputs.
create procedure sp_Query_Term(in NewTermID varchar(4), out qTermName varchar(20),
	out qTermType varchar(20), out qManu varchar(50), out qDate datetime, out qAddr varchar(100),
	out qLoca varchar(50), out q_I_Anol int, out q_I_Digi int, out q_N_VoltAlert decimal(18,3),
	out q_N_VoltClose decimal(18,3), out qCollCycle int, out qSendCycle int, out qSaveCycle int,
	out qNote varchar(100), out qMobileNo varchar(11), out qCommID varchar(2),
	out qComm_1 varchar(2), out qComm_2 varchar(2), out qComm_3 varchar(2), out qComm_4 varchar(2),
	out qComm_5 varchar(2), out qOpen boolean, out qSendA boolean, out qSendCA boolean,
	out qDuration_1 varchar(2), out qDuration_2 varchar(2), out qDuration_3 varchar(2),
	out qDuration_4 varchar(2), out qDuration_5 varchar(2), out qOpen_1 varchar(4),
	out qOpen_2 varchar(4), out qOpen_3 varchar(4), out qOpen_4 varchar(4), out qOpen_5 varchar(4),
	out qServiceCentre varchar(11), out ErrMessage varchar(30))
begin
	set ErrMessage = '终端不存在';
	select TermName, Type, Manu, InstallDate, InstallAddr, InstallLoca, I_Anol, I_Digi,
		N_VoltAlert, N_VoltClose, CollCycle, SendCycle, SaveCycle, Note, MobileNo, CommID,
		CommID_1, CommID_2, CommID_3, CommID_4, CommID_5, IsOpen, IsSendA, IsSendCA,
		OpenDuration1, OpenDuration2, OpenDuration3, OpenDuration4, OpenDuration5,
		OpenTime1, OpenTime2, OpenTime3, OpenTime4, OpenTime5, ServiceCentre, ''
	into qTermName, qTermType, qManu, qDate, qAddr, qLoca, q_I_Anol, q_I_Digi, q_N_VoltAlert,
		q_N_VoltClose, qCollCycle, qSendCycle, qSaveCycle, qNote, qMobileNo, qCommID, qComm_1,
		qComm_2, qComm_3, qComm_4, qComm_5, qOpen, qSendA, qSendCA, qDuration_1, qDuration_2,
		qDuration_3, qDuration_4, qDuration_5, qOpen_1, qOpen_2, qOpen_3, qOpen_4, qOpen_5,
		qServiceCentre, ErrMessage
	from terminalsetting where TermID = NewTermID;
end//

-- Changes a terminal's settings.
create procedure sp_Modify_Term(in NewTermID varchar(4), in qTermName varchar(20),
	in qTermType varchar(20), in qManu varchar(50), in qDate datetime, in qAddr varchar(100),
	in qLoca varchar(50), in q_I_Anol int, in q_I_Digi int, in q_N_VoltAlert decimal(18,3),
	in q_N_VoltClose decimal(18,3), in qCollCycle int, in qSendCycle int, in qSaveCycle int,
	in qNote varchar(100), in qMobileNo varchar(11), in qCommID varchar(2),
	in qComm_1 varchar(2), in qComm_2 varchar(2), in qComm_3 varchar(2), in qComm_4 varchar(2),
	in qComm_5 varchar(2), in qOpen boolean, in qSendA boolean, in qSendCA boolean,
	in qDuration_1 varchar(2), in qDuration_2 varchar(2), in qDuration_3 varchar(2),
	in qDuration_4 varchar(2), in qDuration_5 varchar(2), in qOpen_1 varchar(4),
	in qOpen_2 varchar(4), in qOpen_3 varchar(4), in qOpen_4 varchar(4), in qOpen_5 varchar(4),
	in qServiceCentre varchar(11), out ErrMessage varchar(30))
begin
	set ErrMessage = '';
	if not exists (select * from terminalsetting where TermID = NewTermID) then
		set ErrMessage = '终端不存在';
	else
		update terminalsetting set TermName = qTermName, Type = qTermType, Manu = qManu,
			InstallDate = qDate, InstallAddr = qAddr, InstallLoca = qLoca, I_Anol = q_I_Anol,
			I_Digi = q_I_Digi, N_VoltAlert = q_N_VoltAlert, N_VoltClose = q_N_VoltClose,
			CollCycle = qCollCycle, SendCycle = qSendCycle, SaveCycle = qSaveCycle, Note = qNote,
			MobileNo = qMobileNo, CommID = qCommID, CommID_1 = qComm_1, CommID_2 = qComm_2,
			CommID_3 = qComm_3, CommID_4 = qComm_4, CommID_5 = qComm_5, IsOpen = qOpen,
			IsSendA = qSendA, IsSendCA = qSendCA, OpenDuration1 = qDuration_1,
			OpenDuration2 = qDuration_2, OpenDuration3 = qDuration_3, OpenDuration4 = qDuration_4,
			OpenDuration5 = qDuration_5, OpenTime1 = qOpen_1, OpenTime2 = qOpen_2,
			OpenTime3 = qOpen_3, OpenTime4 = qOpen_4, OpenTime5 = qOpen_5,
			ServiceCentre = qServiceCentre
		where TermID = NewTermID;
	end if;
end//

-- Saves a terminal (reserved or new) from the configuration page.
create procedure sp_Add_New_Term_for_v3(in NewTermID varchar(4), in qTermName varchar(20),
	in qTermType varchar(20), in qManu varchar(50), in qDate datetime, in qAddr varchar(100),
	in qLoca varchar(50), in q_I_Anol int, in q_I_Digi int, in q_N_VoltAlert decimal(18,3),
	in q_N_VoltClose decimal(18,3), in qCollCycle int, in qSendCycle int, in qSaveCycle int,
	in qNote varchar(100), in qMobileNo varchar(11), in qCommID varchar(2), in qComm_1 varchar(2),
	in qOpen boolean, in qSendA boolean, in qSendCA boolean, in qOpen_1 varchar(4),
	in qOpen_2 varchar(4), in qOpen_3 varchar(4), in qOpen_4 varchar(4), in qOpen_5 varchar(4),
	in qServiceCentre varchar(11), in qTransType int, in qRegionid int, out ErrMessage varchar(30))
begin
	if not exists (select * from terminalsetting where TermID = NewTermID) then
		insert into terminalsetting (TermID) values (NewTermID);
	end if;
	update terminalsetting set IsSendA = qSendA, IsSendCA = qSendCA where TermID = NewTermID;
	call sp_Modify_Term_for_v3(NewTermID, qTermName, qTermType, qManu, qDate, qAddr, qLoca,
		q_I_Anol, q_I_Digi, q_N_VoltAlert, q_N_VoltClose, qCollCycle, qSendCycle, qSaveCycle,
		qMobileNo, qCommID, qComm_1, qOpen, qOpen_1, qOpen_2, qOpen_3, qOpen_4, qOpen_5,
		qServiceCentre, qTransType, qRegionid, ErrMessage);
	update terminalsetting set Note = qNote where TermID = NewTermID;
end//

-- Changes a terminal from the configuration page.
create procedure sp_Modify_Term_for_v3(in NewTermID varchar(4), in qTermName varchar(20),
	in qTermType varchar(20), in qManu varchar(50), in qDate datetime, in qAddr varchar(100),
	in qLoca varchar(50), in q_I_Anol int, in q_I_Digi int, in q_N_VoltAlert decimal(18,3),
	in q_N_VoltClose decimal(18,3), in qCollCycle int, in qSendCycle int, in qSaveCycle int,
	in qMobileNo varchar(11), in qCommID varchar(2), in qComm_1 varchar(2), in qOpen boolean,
	in qOpen_1 varchar(4), in qOpen_2 varchar(4), in qOpen_3 varchar(4), in qOpen_4 varchar(4),
	in qOpen_5 varchar(4), in qServiceCentre varchar(11), in qTransType int, in qRegionid int,
	out ErrMessage varchar(30))
begin
	set ErrMessage = '';
	if not exists (select * from terminalsetting where TermID = NewTermID) then
		set ErrMessage = '终端不存在';
	elseif exists (select * from terminalsetting where MobileNo = qMobileNo and TermID <> NewTermID) then
		set ErrMessage = '移动通讯号已被使用';
	else
		update terminalsetting set TermName = qTermName, Type = qTermType, Manu = qManu,
			InstallDate = qDate, InstallAddr = qAddr, InstallLoca = qLoca, I_Anol = q_I_Anol,
			I_Digi = q_I_Digi, N_VoltAlert = q_N_VoltAlert, N_VoltClose = q_N_VoltClose,
			CollCycle = qCollCycle, SendCycle = qSendCycle, SaveCycle = qSaveCycle,
			MobileNo = qMobileNo, CommID = qCommID, CommID_1 = qComm_1, IsOpen = qOpen,
			OpenTime1 = qOpen_1, OpenTime2 = qOpen_2, OpenTime3 = qOpen_3, OpenTime4 = qOpen_4,
			OpenTime5 = qOpen_5, ServiceCentre = qServiceCentre, TransType = qTransType,
			RegionID = qRegionid
		where TermID = NewTermID;
	end if;
end//

-- Changes a meter's settings; the two report switches stay as they are when not given.
create procedure sp_Modify_Meter(in measureid varchar(6), in measurename varchar(50),
	in unit varchar(10), in `range` double, in elevation decimal(18,3), in `precision` decimal(18,0),
	in `decimal` decimal(18,0), in scale decimal(18,8), in `offset` decimal(18,8),
	in `max` decimal(18,3), in `min` decimal(18,3), in SendOutData smallint,
	in SendChangeData smallint, in ratio decimal(18,3), in note varchar(100), in type int,
	in `open` tinyint, out ErrMessage varchar(100))
begin
	set ErrMessage = '';
	if not exists (select * from metersetting m where m.MeasureID = measureid) then
		set ErrMessage = '检测量不存在';
	else
		update metersetting m set m.MeasureName = measurename, m.C_Unit = unit,
			m.N_Range = `range`, m.N_Elevation = elevation, m.N_Precision = `precision`,
			m.N_Decimal = `decimal`, m.N_Scale = scale, m.N_Offset = `offset`, m.N_Max = `max`,
			m.N_Min = `min`, m.N_Ratio = ratio, m.Note = note, m.I_Type = type, m.I_Open = `open`,
			m.SendOutData = coalesce(SendOutData, m.SendOutData),
			m.SendChangeData = coalesce(SendChangeData, m.SendChangeData)
		where m.MeasureID = measureid;
	end if;
end//

-- Moves a meter to another port of its terminal (and renames it).
create procedure sp_Modify_Meter_portID(in measureid varchar(6), in measurename varchar(50),
	in portid varchar(2), out ErrMessage varchar(100))
begin
	call sp_Modify_Meter_portID_for_v3(measureid, portid, ErrMessage);
	if ErrMessage = '' then
		update metersetting m set m.MeasureName = measurename where m.MeasureID = measureid;
	end if;
end//

-- Moves a meter to another port of its terminal.
create procedure sp_Modify_Meter_portID_for_v3(in measureid varchar(6), in portid varchar(2),
	out ErrMessage varchar(100))
begin
	set ErrMessage = '';
	if not exists (select * from metersetting m where m.MeasureID = measureid) then
		set ErrMessage = '检测量不存在';
	else
		update metersetting m set m.PortID = portid where m.MeasureID = measureid;
	end if;
end//

delimiter ;
