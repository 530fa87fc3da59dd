-- The rows a fresh site needs (loaded by scripts/db after schema.sql).

-- The administrator (password admin); module rows and rights follow below.
insert into dc_userinfo (UserName, Account, PWS) values ('管理员', 'admin', 'admin');

-- Settings: standard pressure (MPa), pressure unit, map refresh (seconds), alerts listed per
-- point, SMS service centre for new terminals.
insert into app_data_config (C_EName, C_CName, C_Value) values
	('StandardPressure', '标准压力', '0.28'),
	('PressureUnit', '压力单位', 'MPa'),
	('RefreshInterval', '刷新间隔', '60'),
	('AlertInfoSize', '报警条数', '10'),
	('ServiceCentre', '短信中心号码', '13800100500');

-- Data types: class 0 in the operation report, 1 in the local state list.
insert into datatype_config (ID, Name, Class) values ('01', '压力', 0), ('02', '流量', 1);

-- One terminal type with its defaults.
insert into dataloginfo (DLTypeID, Manu, I_Anol, I_Digi, N_VoltAlert, N_VoltClose, CollCycle, SendCycle, SaveCycle)
	values ('DL01', '', 4, 4, 11.5, 10.5, 5, 60, 15);

insert into region (ID, Name, SRC) values (1, '市区', 'shmap.gif');

-- 模块（top.aspx 的菜单；i_class 0 不在菜单中）
insert into app_module_config(id,c_name,i_tag,i_class,i_index) values
(1,'实时数据',1,1,1),
(2,'运行报表',1,1,2),
(3,'运行日报',1,1,3),
(4,'历史状态',1,1,4),
(5,'压力曲线',1,1,5),
(6,'阈值查询',1,1,6),
(7,'关联测点',1,1,7),
(8,'异常数据',1,1,8),
(9,'平均压力',1,1,9),
(10,'统计分析',1,1,10),
(11,'流量报表',1,1,11),
(12,'实时地图',1,2,1),
(13,'测点布局',1,2,2),
(14,'测点分组',1,2,3),
(15,'测点维护',1,3,1),
(16,'用户权限',1,3,2),
(17,'系统配置',1,3,3),
(18,'终端设置',1,3,4),
(19,'设备查询',1,3,5),
(20,'报警确认',1,0,0);
-- 管理员拥有全部模块
insert into dc_mapping(account,ID) values ('admin',1),('admin',2),('admin',3),('admin',4),('admin',5),('admin',6),('admin',7),('admin',8),('admin',9),('admin',10),('admin',11),('admin',12),('admin',13),('admin',14),('admin',15),('admin',16),('admin',17),('admin',18),('admin',19),('admin',20);
