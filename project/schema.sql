-- Project database schema (stands in for the Jet file data\fsdata.mdb): SQLite DDL of every table the parts use, plus the
-- settings rows the code expects. Types: TEXT, INTEGER, REAL, BOOLEAN (-1 = True, 0 = False, Jet's way), DATETIME (TEXT
-- 'yyyy-MM-dd' or 'yyyy-MM-dd HH:mm:ss').
-- Key: in each table the column declared INTEGER PRIMARY KEY AUTOINCREMENT is the row key the data layer updates and
-- deletes by; it is an auto-number (new rows get max + 1 on AddNew). It is _Identifier, except in zjwl1 and pjlyjl where
-- it is 内码 itself: nothing in the code sets their 内码, yet their child rows (zjwl2, pjrk) take it right after AddNew.
-- DEFAULT values are the new rows' defaults (DataColumn.DefaultValue): booleans start False, as Jet's Yes/No columns did;
-- the code's SQL "已开否=0 and 作废=0" relies on it.

-- Non-tax receipts (header, lines): 内码 = max + 1 from 008:DataRowAdding.
CREATE TABLE fssr1 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 内码 INTEGER, 编号 TEXT, 日期 DATETIME, 交款人 TEXT,
  分组一 TEXT, 分组二 TEXT, 单位编码 TEXT, 检验码 TEXT, 复核人 TEXT, 经办人 TEXT, 经办人分组 TEXT, 金额合计 REAL,
  备注 TEXT, 备注信息 TEXT, 作废 BOOLEAN DEFAULT 0, 审核 BOOLEAN DEFAULT 0, 审核日期 DATETIME);
CREATE TABLE fssr2 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 内码 INTEGER, 项目编码 TEXT, 项目名称 TEXT, 单位 TEXT,
  数量 REAL, 标准 TEXT, 金额 REAL);
-- Fund-transfer vouchers (header, lines).
CREATE TABLE zjwl1 (内码 INTEGER PRIMARY KEY AUTOINCREMENT, 编号 TEXT, 日期 DATETIME, 付款人 TEXT, 复核人 TEXT, 经办人 TEXT,
  合计 REAL, 备注 TEXT, 作废 BOOLEAN DEFAULT 0, 审核 BOOLEAN DEFAULT 0, 审核日期 DATETIME);
CREATE TABLE zjwl2 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 内码 INTEGER, 收款项目 TEXT, 金额 REAL, 备注 TEXT);
-- Bill stock: batches (类别编号 '01' non-tax, '02' fund transfer) and their bill numbers.
CREATE TABLE pjlyjl (内码 INTEGER PRIMARY KEY AUTOINCREMENT, 类别编号 TEXT, 类别名称 TEXT, 入库日期 DATETIME, 起始号 TEXT,
  终止号 TEXT, 备注 TEXT, 入库张数 INTEGER, 开票张数 INTEGER, 正常张数 INTEGER, 作废张数 INTEGER, 未开张数 INTEGER,
  正常金额 REAL, 作废金额 REAL, 开票总金额 REAL);
CREATE TABLE pjrk (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 内码 INTEGER, 票据号 TEXT, 已开否 BOOLEAN DEFAULT 0,
  开具单位 TEXT, 开票日期 DATETIME, 金额 REAL, 作废 BOOLEAN DEFAULT 0, 作废日期 DATETIME, 备注说明 TEXT);
CREATE TABLE pjlx (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 票据代码 TEXT, 票据名称 TEXT);
-- Receipt templates (header, lines), related on 模板编号.
CREATE TABLE fsmb1 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 模板编号 INTEGER, 模板名称 TEXT, 默认 BOOLEAN DEFAULT 0,
  _Locked BOOLEAN DEFAULT 0);
CREATE TABLE fsmb2 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 模板编号 INTEGER, 项目编码 TEXT, 项目名称 TEXT,
  单位 TEXT, 标准 TEXT);
-- Lists: units (dwzd), measure units, fee items, receipt abstracts, payers, agents, entry defaults (lrcz: 临时列名
-- DWBM/JYM/FHR/JBR, 备注 '默认值' marks the default), the batch-print lines.
CREATE TABLE dwzd (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 单位编码 TEXT, 单位名称 TEXT, 备注 TEXT);
CREATE TABLE jldw (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 计量单位 TEXT);
CREATE TABLE sfxm (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 项目编码 TEXT, 项目名称 TEXT, 单位 TEXT, 标准 TEXT,
  备注 TEXT);
CREATE TABLE skxm (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 项目编码 TEXT, 项目名称 TEXT, 单位 TEXT, 标准 TEXT,
  收款项目 TEXT, 备注 TEXT);
CREATE TABLE jkrwh (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 分组一 TEXT, 分组二 TEXT, 缴款人 TEXT, 备注 TEXT);
CREATE TABLE jbrxx (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 分组 TEXT, 姓名 TEXT, 性别 TEXT);
CREATE TABLE lrcz (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 临时列名 TEXT, 临时项目 TEXT, 备注 TEXT);
CREATE TABLE temp_print (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 项目编码 TEXT, 项目名称 TEXT, 单位 TEXT, 数量 REAL,
  标准 TEXT, 金额 REAL);
-- Settings and statistics.
CREATE TABLE lsconf (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, f_vkey TEXT, F_VAL TEXT, F_note TEXT);
CREATE TABLE tjxx (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT, je REAL, sl INTEGER);
CREATE TABLE print_conf (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, F_num TEXT, F_X REAL, F_Y REAL, F_P TEXT);
CREATE TABLE config (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, item TEXT, value TEXT);
-- Part 001 (fee receipts): function tree, receipt list, receipts, payers (students), fee-item reference list.
CREATE TABLE 软件功能 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 分组 TEXT, 功能 TEXT, 打开窗口 TEXT, sort INTEGER);
CREATE TABLE sj1 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 票据号 TEXT, 学生姓名 TEXT, 收费项目 TEXT, 数量 REAL,
  单价 REAL, 金额 REAL, 备注 TEXT);
CREATE TABLE pj1 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 姓名 TEXT, 日期 DATETIME, 备注 TEXT);
CREATE TABLE pj2 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 收费项目 TEXT, 数量 REAL, 单价 REAL, 金额 REAL, 备注 TEXT);
CREATE TABLE 交款人 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 年级 TEXT, 班级 TEXT, 缴款人 TEXT, 备注 TEXT);
CREATE TABLE 参照表 (_Identifier INTEGER PRIMARY KEY AUTOINCREMENT, 收费项目 TEXT, 单价 REAL, 备注 TEXT);

-- lsconf: Y/N switches read by entry, save and 参数配置 (003:InitializeConfig adds init_rowfs, init_rowzj, rjmc, version).
INSERT INTO lsconf (f_vkey, F_VAL, F_note) VALUES
 ('jsje', 'Y', '自动计算非税票据金额'),
 ('fsmbzj', 'N', '非税单据增加时采用默认模板'),
 ('lyrtjms', 'N', '领用人(经办人)统计模式'),
 ('lyrtjms_CS', 'N', '领用人统计模式锁定'),
 ('jkrtjms', 'N', '交款人统计模式'),
 ('jkrtjms_CS', 'N', '交款人统计模式锁定'),
 ('Printer', '', '打印机'),
 ('direct_Print', 'N', '直接打印'),
 ('DWMC', '', '注册单位名称'),
 ('ZCM', '', '注册码'),
 ('jqm', '', '机器码');
-- tjxx: the statistics bar of main; 003:Timer_compute fills je/sl.
INSERT INTO tjxx (name, je, sl) VALUES
 ('fs_total_d', 0, 0), ('fs_total_d_zc', 0, 0), ('fs_total_d_zf', 0, 0),
 ('wl_total_d', 0, 0), ('wl_total_d_zc', 0, 0), ('wl_total_d_zf', 0, 0),
 ('fs_total_m', 0, 0), ('fs_total_m_zc', 0, 0), ('fs_total_m_zf', 0, 0),
 ('wl_total_m', 0, 0), ('wl_total_m_zc', 0, 0), ('wl_total_m_zf', 0, 0),
 ('fs_rsl', 0, 0), ('wl_rsl', 0, 0);
-- config: part 001's registration, receipt number and printer.
INSERT INTO config (item, value) VALUES ('DWMC', ''), ('ZCM', ''), ('maxpjh', '0'), ('print1', '');
-- print_conf: print positions (mm) of the non-tax receipt (01xx: forms fssr_DY, 打印参数设置) and of the voucher
-- (02xx: zjwl_DY); each row has the boxes <F_num>X and <F_num>Y, F_P = '1' ticks the box chb<F_num>.
-- Fields: 0101=年 0102=月 0103=日 0104=交款人 0105=单位编码 0106=检验码 0107=票据号 0108=项目编码 0109=项目名称 0110=单位 0111=数量 0112=标准
-- 0113=金额 0114=金额合计大写 0115=金额合计 0116=经办人 0117=复核人 0118=备注 0119=交款人分组 0120=开票单位 0201=年 0202=月 0203=日 0204=付款人 0205=票据号
-- 0206=收款项目 0207=金额 0208=备注 0209=合计大写 0210=合计 0211=经办人 0212=复核人 0213=收款单位 0214=付款方式 0215=用途 0216=开票单位
INSERT INTO print_conf (F_num, F_X, F_Y, F_P) VALUES
 ('0101', 30, 20, '0'), ('0102', 45, 20, '0'), ('0103', 55, 20, '0'), ('0104', 30, 30, '0'), ('0105', 100, 30, '0'), ('0106', 150, 30, '0'),
 ('0107', 150, 20, '0'), ('0108', 10, 45, '0'), ('0109', 35, 45, '0'), ('0110', 80, 45, '0'), ('0111', 100, 45, '0'), ('0112', 120, 45, '0'),
 ('0113', 150, 45, '0'), ('0114', 40, 90, '0'), ('0115', 150, 90, '0'), ('0116', 30, 100, '0'), ('0117', 90, 100, '0'), ('0118', 30, 95, '0'),
 ('0119', 100, 20, '0'), ('0120', 130, 100, '1'), ('0201', 30, 20, '0'), ('0202', 45, 20, '0'), ('0203', 55, 20, '0'), ('0204', 30, 30, '0'),
 ('0205', 150, 30, '1'), ('0206', 30, 45, '0'), ('0207', 150, 45, '0'), ('0208', 100, 45, '0'), ('0209', 40, 90, '0'), ('0210', 150, 90, '0'),
 ('0211', 30, 100, '0'), ('0212', 90, 100, '0'), ('0213', 130, 100, '0'), ('0214', 30, 60, '0'), ('0215', 100, 60, '0'), ('0216', 150, 100, '1');
-- 软件功能: part 001's function tree (分组 | 功能, sorted by sort); a node opens the form named in 打开窗口.
INSERT INTO 软件功能 (分组, 功能, 打开窗口, sort) VALUES
 ('收费管理', '收费票据', '收费票据', 1), ('收费管理', '收据', '收据', 2),
 ('基础资料', '学生信息维护', '学生信息维护', 3), ('基础资料', '维护收费项目', '维护收费项目', 4),
 ('系统设置', '打印参数设置', '打印参数设置', 5), ('系统设置', '收据打印模板设置', '', 6),
 ('系统设置', '软件注册', '软件注册', 7);
-- The default receipt template (fsmbzj = 'Y' takes its lines) and the lists' first entries.
INSERT INTO fsmb1 (模板编号, 模板名称, 默认, _Locked) VALUES (1, '默认模板', -1, -1);
INSERT INTO fsmb2 (模板编号, 项目编码, 项目名称, 单位, 标准) VALUES (1, '001', '资料费', '份', '10 元/份');
INSERT INTO pjlx (票据代码, 票据名称) VALUES ('01', '非税收入票据'), ('02', '资金往来结算票据');
INSERT INTO jldw (计量单位) VALUES ('份'), ('人'), ('次'), ('件');
INSERT INTO lrcz (临时列名, 临时项目, 备注) VALUES ('DWBM', '000001', '默认值');
-- pj1: the one header row of 收据 and 收费票据 (their 姓名 boxes are bound to it; 001 writes Rows[0]).
INSERT INTO pj1 DEFAULT VALUES;
