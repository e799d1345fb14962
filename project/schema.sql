-- The project's tables, as the code reads and writes them, and the few rows the program needs
-- from the start. _Identify is each table's key, _SortKey its order, _Locked a row's lock.
CREATE TABLE "账户名称" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "账户名称" TEXT, "基本账户" TEXT, "账户币种" TEXT, "初始金额" DOUBLE DEFAULT 0, "当前金额" DOUBLE DEFAULT 0,
  "备注" TEXT, "创建时间" DATETIME, "更新时间" DATETIME);
CREATE TABLE "收入支出类型" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "收入支出类型" TEXT, "基本类型" TEXT, "备注" TEXT);
CREATE TABLE "流水账" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "发生日期" DATETIME, "流水账类型" INTEGER, "账户名称" TEXT, "收支基本类型" TEXT, "收入支出类型" TEXT,
  "收入" DOUBLE DEFAULT 0, "支出" DOUBLE DEFAULT 0, "往来关系" TEXT, "备注" TEXT, "记账时间" DATETIME, "更新时间" DATETIME);
CREATE TABLE "通讯录" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "节点编号" INTEGER, "父节点编号" INTEGER, "节点类型" TEXT, "节点索引" INTEGER, "节点名称" TEXT, "节点名称拼音" TEXT,
  "性别" TEXT, "民族" TEXT, "生日" DATETIME, "农历生日" DATETIME, "身份证号" TEXT, "手机" TEXT, "电话" TEXT, "电子邮件" TEXT,
  "家庭地址省" TEXT, "家庭地址市" TEXT, "家庭地址" TEXT, "家庭地址邮政编码" TEXT,
  "单位名" TEXT, "单位电话" TEXT, "单位地址" TEXT, "公司地址省" TEXT, "职务" TEXT, "备注" TEXT,
  "相关图片" BLOB, "全部字段内容" TEXT, "创建日期" DATETIME, "更新日期" DATETIME);
CREATE TABLE "备忘录" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "节点编号" INTEGER, "父节点编号" INTEGER, "节点类型" TEXT, "节点索引" INTEGER, "节点名称" TEXT, "节点名称拼音" TEXT,
  "备忘录文本内容" TEXT, "备忘录内容" BLOB, "全部字段内容" TEXT, "创建日期" DATETIME, "更新日期" DATETIME);
CREATE TABLE "表列宽设置" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "表名称" TEXT, "节点索引" INTEGER, "列名" TEXT, "列标题" TEXT, "显隐" BOOLEAN, "宽度" INTEGER);
CREATE TABLE "词典" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "类别" TEXT, "名称" TEXT);
CREATE TABLE "货币类型" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "货币名称" TEXT, "货币代码" TEXT, "汇率" DOUBLE, "创建时间" DATETIME, "更新时间" DATETIME);
CREATE TABLE "家庭成员" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "家庭成员" TEXT, "性别" TEXT, "生日" DATETIME, "备注" TEXT, "创建时间" DATETIME, "更新时间" DATETIME);
CREATE TABLE "往来关系" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "关系名" TEXT, "关系" TEXT, "手机" TEXT, "电话" TEXT, "传真" TEXT, "邮件" TEXT, "地址" TEXT,
  "创建时间" DATETIME, "更新时间" DATETIME);
CREATE TABLE "公司信息" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "单位名" TEXT, "单位电话" TEXT, "单位地址" TEXT, "创建日期" DATETIME, "更新日期" DATETIME);
CREATE TABLE "行政区域" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "省" TEXT, "县市" TEXT, "邮编" TEXT);
CREATE TABLE "民族表" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "序号" INTEGER, "民族名称" TEXT);
CREATE TABLE "数据库信息表" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "数据源名称" TEXT, "数据源类型" INTEGER, "数据库名" TEXT, "数据库用户名" TEXT, "数据库密码" TEXT, "数据库版本" TEXT,
  "数据库备份目录" TEXT, "用户名" TEXT, "用户密码" TEXT, "创建日期" DATETIME, "修改日期" DATETIME, "最后访问日期" DATETIME);
CREATE TABLE "系统表列表" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "表名称" TEXT, "表类型" TEXT, "数据源名" TEXT, "装载" BOOLEAN);
CREATE TABLE "收支汇总表" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "发生日期" DATETIME, "账户名称" TEXT, "收支基本类型" TEXT, "收入支出类型" TEXT, "金额" DOUBLE, "生成时间" DATETIME);
CREATE TABLE "通讯录搜索_搜索结果表" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "节点类型" TEXT, "节点编号" INTEGER, "节点名称" TEXT, "手机" TEXT, "电话" TEXT, "单位名" TEXT);
CREATE TABLE "备忘录搜索_搜索结果表" (_Identify INTEGER PRIMARY KEY AUTOINCREMENT, _SortKey REAL, _Locked BOOLEAN,
  "节点类型" TEXT, "节点编号" INTEGER, "节点名称" TEXT, "更新日期" DATETIME);

INSERT INTO "通讯录" ("节点编号", "父节点编号", "节点类型", "节点索引", "节点名称") VALUES (0, -1, '0', 0, '所有联系人'), (1, -1, '0', 1, '最近访问的联系人');
INSERT INTO "备忘录" ("节点编号", "父节点编号", "节点类型", "节点索引", "节点名称") VALUES (0, -1, '0', 0, '所有备忘录'), (1, -1, '0', 1, '最近访问的备忘录');
INSERT INTO "词典" ("类别", "名称", _SortKey) VALUES ('基本账户', '现金', 1), ('基本账户', '银行存款', 2), ('基本账户', '信用卡', 3), ('基本账户', '投资账户', 4);
INSERT INTO "货币类型" ("货币名称", "货币代码", "汇率", _SortKey) VALUES ('人民币', 'CNY', 1, 1);
INSERT INTO "表列宽设置" ("表名称", "节点索引", "列名", "列标题", "显隐", "宽度", _SortKey) VALUES
  ('账户名称', 0, '账户名称', '账户名称', 1, 120, 1), ('账户名称', 0, '基本账户', '基本账户', 1, 90, 2), ('账户名称', 0, '账户币种', '币种', 1, 60, 3),
  ('账户名称', 0, '初始金额', '初始金额', 1, 100, 4), ('账户名称', 0, '当前金额', '当前金额', 1, 100, 5), ('账户名称', 0, '备注', '备注', 1, 120, 6),
  ('通讯录', 1, '节点名称', '姓名', 1, 100, 7), ('通讯录', 1, '手机', '手机', 1, 100, 8), ('通讯录', 1, '电话', '电话', 1, 100, 9),
  ('通讯录', 1, '单位名', '单位', 1, 140, 10), ('通讯录', 1, '电子邮件', '电子邮件', 1, 140, 11), ('通讯录', 1, '备注', '备注', 0, 100, 12),
  ('备忘录', 2, '节点名称', '标题', 1, 160, 13), ('备忘录', 2, '备忘录文本内容', '内容', 1, 300, 14), ('备忘录', 2, '更新日期', '更新日期', 1, 140, 15),
  ('往来关系', 3, '关系名', '名称', 1, 100, 16), ('往来关系', 3, '关系', '关系', 1, 60, 17), ('往来关系', 3, '手机', '手机', 1, 100, 18),
  ('往来关系', 3, '电话', '电话', 1, 100, 19), ('往来关系', 3, '创建时间', '创建时间', 1, 150, 20), ('往来关系', 3, '更新时间', '更新时间', 1, 150, 21),
  ('货币类型', 4, '货币名称', '货币名称', 1, 100, 22), ('货币类型', 4, '货币代码', '货币代码', 1, 80, 23), ('货币类型', 4, '汇率', '汇率', 1, 80, 24),
  ('家庭成员', 5, '家庭成员', '家庭成员', 1, 100, 25), ('家庭成员', 5, '性别', '性别', 1, 50, 26), ('家庭成员', 5, '生日', '生日', 1, 120, 27),
  ('家庭成员', 5, '备注', '备注', 1, 150, 28);
INSERT INTO "民族表" ("序号", "民族名称") VALUES
  (1, '汉族'), (2, '蒙古族'), (3, '回族'), (4, '藏族'), (5, '维吾尔族'), (6, '苗族'), (7, '彝族'), (8, '壮族'),
  (9, '布依族'), (10, '朝鲜族'), (11, '满族'), (12, '侗族'), (13, '瑶族'), (14, '白族'), (15, '土家族'), (16, '哈尼族'),
  (17, '哈萨克族'), (18, '傣族'), (19, '黎族'), (20, '傈僳族'), (21, '佤族'), (22, '畲族'), (23, '高山族'), (24, '拉祜族'),
  (25, '水族'), (26, '东乡族'), (27, '纳西族'), (28, '景颇族'), (29, '柯尔克孜族'), (30, '土族'), (31, '达斡尔族'), (32, '仫佬族'),
  (33, '羌族'), (34, '布朗族'), (35, '撒拉族'), (36, '毛南族'), (37, '仡佬族'), (38, '锡伯族'), (39, '阿昌族'), (40, '普米族'),
  (41, '塔吉克族'), (42, '怒族'), (43, '乌孜别克族'), (44, '俄罗斯族'), (45, '鄂温克族'), (46, '德昂族'), (47, '保安族'), (48, '裕固族'),
  (49, '京族'), (50, '塔塔尔族'), (51, '独龙族'), (52, '鄂伦春族'), (53, '赫哲族'), (54, '门巴族'), (55, '珞巴族'), (56, '基诺族');
INSERT INTO "行政区域" ("省", "县市", "邮编") VALUES
  ('北京市', '北京市', '100000'), ('天津市', '天津市', '300000'), ('河北省', '石家庄市', '050000'), ('山西省', '太原市', '030000'),
  ('内蒙古自治区', '呼和浩特市', '010000'), ('辽宁省', '沈阳市', '110000'), ('吉林省', '长春市', '130000'), ('黑龙江省', '哈尔滨市', '150000'),
  ('上海市', '上海市', '200000'), ('江苏省', '南京市', '210000'), ('浙江省', '杭州市', '310000'), ('安徽省', '合肥市', '230000'),
  ('福建省', '福州市', '350000'), ('江西省', '南昌市', '330000'), ('山东省', '济南市', '250000'), ('河南省', '郑州市', '450000'),
  ('湖北省', '武汉市', '430000'), ('湖南省', '长沙市', '410000'), ('广东省', '广州市', '510000'), ('广西壮族自治区', '南宁市', '530000'),
  ('海南省', '海口市', '570000'), ('重庆市', '重庆市', '400000'), ('四川省', '成都市', '610000'), ('贵州省', '贵阳市', '550000'),
  ('云南省', '昆明市', '650000'), ('西藏自治区', '拉萨市', '850000'), ('陕西省', '西安市', '710000'), ('甘肃省', '兰州市', '730000'),
  ('青海省', '西宁市', '810000'), ('宁夏回族自治区', '银川市', '750000'), ('新疆维吾尔自治区', '乌鲁木齐市', '830000');
