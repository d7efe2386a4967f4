-- The SQL Server database of the service (002 WcfCods, through Mydb and DbHelper): the tables its SQL
-- reads and writes, the fielddesc rows of the tables head office sends to stores, and the
-- procedures, function and triggers the code expects. Batches are separated by lines GO; each is
-- written in the forms the SQL Server stand-in runs. Make a database from it (README, "Database and settings"):
--   mono SqlServerStandIn.exe --load <datafolder> <dbname> Schema.sql
-- Column lists: 014's row classes for card, sc0, cst0, cst1, csta0, csta1, xs, xsfk, xsstate, xscard
-- (card adds mid, ywid, bzcs, sycs, which 002 names); the SQL of 002 for the others.
CREATE TABLE card (
  no1 varchar(50),
  id varchar(50),
  mc varchar(100),
  xb varchar(50),
  nl varchar(50),
  sr varchar(10),
  dz varchar(100),
  dh varchar(50),
  sfz varchar(50),
  kl varchar(50),
  gs varchar(50),
  zf varchar(50),
  bzje decimal(18,2) DEFAULT 0,
  syje decimal(18,2) DEFAULT 0,
  yxrq1 varchar(10),
  yxrq2 varchar(10),
  rq varchar(10),
  xz varchar(50),
  zkl decimal(18,2) DEFAULT 0,
  xfje decimal(18,2) DEFAULT 0,
  jffs varchar(50),
  jfje decimal(18,2) DEFAULT 0,
  jfds decimal(18,2) DEFAULT 0,
  ljjeql decimal(18,2) DEFAULT 0,
  ljje decimal(18,2) DEFAULT 0,
  ljjfql decimal(18,2) DEFAULT 0,
  ljjf decimal(18,2) DEFAULT 0,
  iffh varchar(50),
  fhje decimal(18,2) DEFAULT 0,
  tje decimal(18,2) DEFAULT 0,
  tjf decimal(18,2) DEFAULT 0,
  qccs decimal(18,2) DEFAULT 0,
  mark varchar(50),
  ifyc varchar(50),
  ifdel varchar(50),
  onlyid varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50),
  mid varchar(50),
  ywid varchar(50),
  bzcs decimal(18,2) DEFAULT 0,
  sycs decimal(18,2) DEFAULT 0
)
GO

CREATE TABLE gmpara (
  id varchar(100),
  para1 varchar(200),
  para2 varchar(200),
  para3 varchar(200),
  para4 varchar(200),
  para5 varchar(200)
)
GO

CREATE TABLE bccard (
  no1 varchar(50),
  ny varchar(10),
  sx varchar(10),
  id varchar(50),
  mc varchar(100),
  xz varchar(10),
  syje decimal(18,2),
  bcje decimal(18,2),
  bchje decimal(18,2),
  ctime varchar(8),
  blr varchar(50),
  czy varchar(50),
  cs int,
  ifdel varchar(10),
  ifdelyy varchar(100),
  onlyid varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(10),
  mid varchar(50),
  serverdate varchar(10),
  servertime varchar(8),
  bindingmode varchar(10),
  bindingstring varchar(200)
)
GO

CREATE TABLE vipjfdh (
  ny varchar(10),
  meonlyid varchar(50),
  mid varchar(50),
  no1 varchar(50),
  ctype varchar(10),
  skj varchar(50),
  sky varchar(50),
  spno varchar(50),
  longmc varchar(100),
  lsj decimal(18,2),
  dssl decimal(18,2),
  vipid varchar(50),
  needjf decimal(18,2),
  alluse decimal(18,2),
  usesl decimal(18,2),
  usejf decimal(18,2),
  onlyid varchar(50),
  viptjfq decimal(18,2),
  vipjfq decimal(18,2),
  viptjeq decimal(18,2),
  vipbzjeq decimal(18,2),
  vipjeq decimal(18,2),
  vipbzcsq decimal(18,2),
  vipcsq decimal(18,2)
)
GO

CREATE TABLE xsvipsub_m (
  mode varchar(10),
  tag varchar(10),
  ywgroupid varchar(50),
  vipid varchar(50),
  bz varchar(10),
  sc varchar(50),
  ny varchar(10),
  ctime varchar(8),
  lsh varchar(50),
  jqh varchar(50),
  sky varchar(50),
  viptype varchar(50),
  ywlistid varchar(50),
  je decimal(18,2),
  je1 decimal(18,2),
  onlyid varchar(50)
)
GO

CREATE TABLE vip_pq_lists (
  id varchar(50),
  pid varchar(50),
  state varchar(10)
)
GO

CREATE TABLE yw_group (
  id varchar(50),
  ywtype varchar(10),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8)
)
GO

CREATE TABLE yw_lists (
  pid varchar(50),
  tag varchar(10),
  indexrow int,
  type varchar(50),
  salemode varchar(50),
  valuemain varchar(200),
  ywitemid varchar(50),
  qyid varchar(50),
  qyvalue varchar(200),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8)
)
GO

CREATE TABLE yw_lists_qy (
  ywgroupid varchar(50),
  ywtype varchar(10),
  qyid varchar(50),
  ywitemid varchar(50),
  tag varchar(10),
  valuemain varchar(200)
)
GO

CREATE TABLE vip_lw_lists (
  ywgroupid varchar(50),
  ywtype varchar(10)
)
GO

CREATE TABLE vip_xz_lists (
  ywgroupid varchar(50),
  ywtype varchar(10)
)
GO

CREATE TABLE spgroupmx (
  parentid varchar(50),
  parentbz varchar(50),
  id varchar(50),
  spno varchar(50),
  jg decimal(18,2),
  ishaveson varchar(10),
  other1 varchar(200),
  other2 varchar(200),
  otherje2 decimal(18,2),
  onlyid varchar(50),
  rowindex int,
  chgdate varchar(10),
  chgtime varchar(8)
)
GO

CREATE TABLE spgroupmx2 (
  id varchar(50),
  pid varchar(50),
  spno varchar(50),
  jg decimal(18,2),
  parentbz varchar(50),
  chgdate varchar(10),
  chgtime varchar(8)
)
GO

CREATE TABLE sc0 (
  no1 varchar(50),
  spno varchar(50),
  dm varchar(50),
  flno varchar(50),
  flno2 varchar(50),
  mc varchar(100),
  longmc varchar(100),
  spgg varchar(50),
  dw varchar(50),
  jhj decimal(18,2),
  dxj decimal(18,2),
  pfj decimal(18,2),
  lsj decimal(18,2),
  hyj decimal(18,2),
  hcj decimal(18,2),
  psj decimal(18,2),
  js decimal(18,2),
  bzdw varchar(50),
  bzq decimal(18,2),
  mrcs varchar(50),
  jjldq decimal(18,2),
  mlldq decimal(18,2),
  jjlpj decimal(18,2),
  mllpj decimal(18,2),
  jjltb decimal(18,2),
  mlltb decimal(18,2),
  bz varchar(50),
  maxkc decimal(18,2),
  minkc decimal(18,2),
  maxdssl decimal(18,2),
  mindssl decimal(18,2),
  maxkcsl decimal(18,2),
  minkcsl decimal(18,2),
  sl decimal(18,2),
  kcsl decimal(18,2),
  dssl decimal(18,2),
  jxsl decimal(18,2),
  kcjx decimal(18,2),
  bf varchar(50),
  sl1 decimal(18,2),
  dj1 decimal(18,2),
  sl2 decimal(18,2),
  dj2 decimal(18,2),
  sl3 decimal(18,2),
  dj3 decimal(18,2),
  jxxs decimal(18,2),
  jxth decimal(18,2),
  thzs decimal(18,2),
  lcid varchar(50),
  bmid varchar(50),
  gz varchar(50),
  pjjhj decimal(18,2),
  tbcb decimal(18,2),
  maxjhj decimal(18,2),
  minjhj decimal(18,2),
  maxlsj decimal(18,2),
  minlsj decimal(18,2),
  maxhyj decimal(18,2),
  minhyj decimal(18,2),
  firstxs varchar(10),
  prevxs varchar(10),
  lastxs varchar(10),
  firstjh varchar(10),
  prevjh varchar(10),
  lastjh varchar(10),
  spzbj varchar(50),
  spsx varchar(50),
  ifly varchar(50),
  iftj varchar(50),
  ifth varchar(50),
  ifcx varchar(50),
  ifhzxs varchar(50),
  ifkd varchar(50),
  kdl decimal(18,2),
  ifdcdz varchar(50),
  ifjczk varchar(50),
  zkc decimal(18,2),
  ifxs varchar(50),
  ifzy varchar(50),
  ifsx varchar(50),
  ifzz varchar(50),
  ifyc varchar(50),
  ifxjkxs varchar(50),
  ifjf varchar(50),
  ifcxjf varchar(50),
  ifdb varchar(50),
  bz1 decimal(18,2),
  je1 decimal(18,2),
  bz2 decimal(18,2),
  je2 decimal(18,2),
  ifdbcx varchar(50),
  ifjjcx varchar(50),
  bzbz1 varchar(50),
  bzbz2 varchar(50),
  ifdjw varchar(50),
  onlyid varchar(50),
  ifdel varchar(50),
  ifdz varchar(50),
  zkccb varchar(50),
  ifzs varchar(50),
  ifglkc varchar(50),
  ifdsljj varchar(50),
  ifjexs varchar(50),
  ifzdje varchar(50),
  ifzdjg varchar(50),
  cd varchar(50),
  pp varchar(50),
  fdl decimal(18,2),
  fdje decimal(18,2),
  tcl decimal(18,2),
  ifycl varchar(50),
  iftt varchar(50),
  chgmode varchar(50),
  chgtime varchar(8),
  chgdate varchar(10)
)
GO

CREATE TABLE zsp0 (
  no1 varchar(50),
  spno varchar(50),
  longmc varchar(100),
  bz varchar(50),
  spgg varchar(50),
  dw varchar(50),
  jhj decimal(18,2),
  lsj decimal(18,2),
  dssl decimal(18,2),
  mrcs varchar(50),
  flno varchar(50),
  flno2 varchar(50),
  gz varchar(50)
)
GO

CREATE TABLE zck0 (
  kno varchar(50),
  spno varchar(50),
  longmc varchar(100),
  bz varchar(50),
  spgg varchar(50),
  dw varchar(50),
  jhj decimal(18,2),
  lsj decimal(18,2),
  dssl decimal(18,2),
  mrcs varchar(50),
  flno varchar(50),
  flno2 varchar(50),
  gz varchar(50)
)
GO

CREATE TABLE cst0 (
  no1 varchar(50),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8),
  id varchar(50),
  spz varchar(50),
  cxmode varchar(50),
  selectspz varchar(50),
  selectrow varchar(50),
  tabletype varchar(50),
  isonce varchar(50),
  repeat varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50),
  onlyid varchar(50)
)
GO

CREATE TABLE cst1 (
  no1 varchar(50),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8),
  id varchar(50),
  spz varchar(50),
  idsp varchar(50),
  sl decimal(18,2),
  je decimal(18,2),
  otherje decimal(18,2),
  cb varchar(50),
  typename varchar(100),
  lw varchar(50),
  xg decimal(18,2),
  selectnum decimal(18,2),
  isonce varchar(50),
  rowisonce varchar(50),
  ifbs varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50),
  onlyid varchar(50)
)
GO

CREATE TABLE csta0 (
  subject varchar(100),
  no1 varchar(50),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8),
  id varchar(50),
  spz varchar(50),
  cxmode varchar(50),
  je decimal(18,2),
  dj decimal(18,2),
  tjtype varchar(50),
  selectspz decimal(18,2),
  selectrow decimal(18,2),
  tabletype varchar(50),
  isonce varchar(50),
  repeat varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50),
  onlyid varchar(50)
)
GO

CREATE TABLE csta1 (
  no1 varchar(50),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8),
  id varchar(50),
  spz varchar(50),
  idsp varchar(50),
  sl decimal(18,2),
  je decimal(18,2),
  cb varchar(50),
  typename varchar(100),
  lw varchar(50),
  xg decimal(18,2),
  selectnum decimal(18,2),
  isonce varchar(50),
  rowisonce varchar(50),
  ifbs varchar(50),
  otherje decimal(18,2),
  ifmustselect varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50),
  onlyid varchar(50)
)
GO

CREATE TABLE delv2 (
  ny varchar(10),
  ctime varchar(8),
  tablename varchar(50),
  delwhere varchar(200),
  onlyid varchar(50)
)
GO

CREATE TABLE allowpdinst (
  no1 varchar(50),
  ny1 varchar(10),
  ny2 varchar(10),
  time1 varchar(8),
  time2 varchar(8)
)
GO

CREATE TABLE pdinst (
  ny varchar(10),
  bz varchar(10),
  no1 varchar(50),
  skj varchar(50),
  sky varchar(50),
  spno varchar(50),
  pdsl decimal(18,2)
)
GO

CREATE TABLE spwshsl (
  bz varchar(10),
  no1 varchar(50),
  spno varchar(50),
  sl decimal(18,2)
)
GO

CREATE TABLE kargo_log (
  card_id varchar(100),
  md varchar(50),
  skj varchar(50),
  sky varchar(50),
  skj_ny varchar(50),
  merchant_id varchar(50),
  terminal_id varchar(50),
  trans_id varchar(50),
  amount decimal(18,2),
  ctime varchar(8),
  clientinfo varchar(100),
  je decimal(18,2)
)
GO

CREATE TABLE ad_vouchers (
  voucher_id varchar(50),
  je decimal(18,2),
  ny1 varchar(10),
  ny2 varchar(10),
  state varchar(10),
  fkje decimal(18,2),
  no1 varchar(50),
  skj varchar(50),
  sky varchar(50),
  xsny varchar(10),
  lsh varchar(50),
  onlyid varchar(50),
  xs_tag varchar(200),
  userid varchar(50)
)
GO

CREATE TABLE xs (
  sc varchar(50),
  yy varchar(50),
  ym varchar(50),
  ny varchar(10),
  bz varchar(50),
  jqh varchar(50),
  sky varchar(50),
  lsh varchar(50),
  ctime varchar(8),
  xh varchar(50),
  yyy varchar(50),
  wl varchar(50),
  ifcs varchar(50),
  vip varchar(50),
  vipsx varchar(50),
  fph varchar(50),
  zksm varchar(100),
  zkje decimal(18,2),
  dcsm1 varchar(100),
  dcje1 decimal(18,2),
  dcsm2 varchar(100),
  dcje2 decimal(18,2),
  qle decimal(18,2),
  flno varchar(50),
  spno varchar(50),
  mc varchar(100),
  longmc varchar(100),
  spgg varchar(50),
  dw varchar(50),
  jhj decimal(18,2),
  dxj decimal(18,2),
  pfj decimal(18,2),
  lsj decimal(18,2),
  hyj decimal(18,2),
  hcj decimal(18,2),
  mrcs varchar(50),
  tm varchar(50),
  sl decimal(18,2),
  kcsl decimal(18,2),
  dssl decimal(18,2),
  bf varchar(50),
  lcid varchar(50),
  bmid varchar(50),
  gz varchar(50),
  pjjhj decimal(18,2),
  tbcb decimal(18,2),
  xjxc decimal(18,2),
  spzbj varchar(50),
  spsx varchar(50),
  ifkd varchar(50),
  kdl decimal(18,2),
  ifzy varchar(50),
  ifsx varchar(50),
  ifzz varchar(50),
  ifyc varchar(50),
  bzbz1 varchar(50),
  bzbz2 varchar(50),
  onlyid varchar(50),
  ifdel varchar(50),
  xssl decimal(18,2),
  xsdj decimal(18,2),
  xsje decimal(18,2),
  jgms varchar(50),
  dj decimal(18,2),
  xjxccb decimal(18,2),
  cd varchar(50),
  pp varchar(50),
  fdl decimal(18,2),
  fdje decimal(18,2),
  tcl decimal(18,2),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50)
)
GO

CREATE TABLE xsfk (
  sc varchar(50),
  yy varchar(50),
  ym varchar(50),
  ny varchar(10),
  jqh varchar(50),
  sky varchar(50),
  lsh varchar(50),
  ctime varchar(8),
  fkid varchar(50),
  fkfs varchar(50),
  fkxx varchar(50),
  fkje decimal(18,2),
  zqje decimal(18,2),
  wl varchar(50),
  ifcs varchar(50),
  vipsx varchar(50),
  vip varchar(50),
  ifyc varchar(50),
  ifdel varchar(50),
  onlyid varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50)
)
GO

CREATE TABLE xsstate (
  ny varchar(10),
  sc varchar(50),
  skj varchar(50),
  sky varchar(50),
  id varchar(50),
  ms varchar(100),
  indexid varchar(50),
  globalcx varchar(50),
  cxmode varchar(50),
  cxlx varchar(50),
  zkl decimal(18,2),
  zkje decimal(18,2),
  oldlsj decimal(18,2),
  newlsj decimal(18,2),
  oldje decimal(18,2),
  je decimal(18,2),
  newje decimal(18,2),
  oldsl decimal(18,2),
  sl decimal(18,2),
  newsl decimal(18,2),
  oldvalue decimal(18,2),
  value decimal(18,2),
  newvalue decimal(18,2),
  showtext varchar(100),
  parentonlyid varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmod varchar(50),
  onlyid varchar(50)
)
GO

CREATE TABLE xscard (
  vipsx varchar(50),
  vip varchar(50),
  bz varchar(50),
  sc varchar(50),
  ny varchar(10),
  ctime varchar(8),
  lsh varchar(50),
  jqh varchar(50),
  sky varchar(50),
  xfje decimal(18,2),
  onlyid varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(50),
  jfje decimal(18,2)
)
GO

CREATE TABLE skyworktime (
  ny varchar(10),
  ctime varchar(8),
  sc varchar(50),
  jqh varchar(50),
  sky varchar(50),
  skymc varchar(100),
  chgdate varchar(10),
  chgtime varchar(8),
  chgmode varchar(10),
  onlyid varchar(50),
  note varchar(100),
  serverdate varchar(10),
  servertime varchar(8)
)
GO

CREATE TABLE xsskjend (
  xsny varchar(10),
  xsonlyid varchar(50),
  ctime varchar(8),
  ask varchar(10),
  askid varchar(50),
  jqh varchar(50),
  sky varchar(50),
  chgdate varchar(10),
  chgtime varchar(8),
  onlyid varchar(50)
)
GO

CREATE TABLE fielddesc (
  table_name varchar(50),
  field_name varchar(50),
  type varchar(20),
  length int,
  numlength int,
  numws int
)
GO

-- Structure that a store builds through SyncTable/SyncIndex for the tables of ParaSetup.Ini
-- [SC_DB] Tables (type varchar or numeric; length for varchar, numlength and numws for numeric).
INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('sc0', 'no1', 'varchar', 50, 0, 0),
  ('sc0', 'spno', 'varchar', 50, 0, 0),
  ('sc0', 'dm', 'varchar', 50, 0, 0),
  ('sc0', 'flno', 'varchar', 50, 0, 0),
  ('sc0', 'flno2', 'varchar', 50, 0, 0),
  ('sc0', 'mc', 'varchar', 100, 0, 0),
  ('sc0', 'longmc', 'varchar', 100, 0, 0),
  ('sc0', 'spgg', 'varchar', 50, 0, 0),
  ('sc0', 'dw', 'varchar', 50, 0, 0),
  ('sc0', 'jhj', 'numeric', 0, 18, 2),
  ('sc0', 'dxj', 'numeric', 0, 18, 2),
  ('sc0', 'pfj', 'numeric', 0, 18, 2),
  ('sc0', 'lsj', 'numeric', 0, 18, 2),
  ('sc0', 'hyj', 'numeric', 0, 18, 2),
  ('sc0', 'hcj', 'numeric', 0, 18, 2),
  ('sc0', 'psj', 'numeric', 0, 18, 2),
  ('sc0', 'js', 'numeric', 0, 18, 2),
  ('sc0', 'bzdw', 'varchar', 50, 0, 0),
  ('sc0', 'bzq', 'numeric', 0, 18, 2),
  ('sc0', 'mrcs', 'varchar', 50, 0, 0),
  ('sc0', 'jjldq', 'numeric', 0, 18, 2),
  ('sc0', 'mlldq', 'numeric', 0, 18, 2),
  ('sc0', 'jjlpj', 'numeric', 0, 18, 2),
  ('sc0', 'mllpj', 'numeric', 0, 18, 2),
  ('sc0', 'jjltb', 'numeric', 0, 18, 2),
  ('sc0', 'mlltb', 'numeric', 0, 18, 2),
  ('sc0', 'bz', 'varchar', 50, 0, 0),
  ('sc0', 'maxkc', 'numeric', 0, 18, 2),
  ('sc0', 'minkc', 'numeric', 0, 18, 2),
  ('sc0', 'maxdssl', 'numeric', 0, 18, 2),
  ('sc0', 'mindssl', 'numeric', 0, 18, 2),
  ('sc0', 'maxkcsl', 'numeric', 0, 18, 2),
  ('sc0', 'minkcsl', 'numeric', 0, 18, 2),
  ('sc0', 'sl', 'numeric', 0, 18, 2),
  ('sc0', 'kcsl', 'numeric', 0, 18, 2),
  ('sc0', 'dssl', 'numeric', 0, 18, 2),
  ('sc0', 'jxsl', 'numeric', 0, 18, 2),
  ('sc0', 'kcjx', 'numeric', 0, 18, 2),
  ('sc0', 'bf', 'varchar', 50, 0, 0),
  ('sc0', 'sl1', 'numeric', 0, 18, 2),
  ('sc0', 'dj1', 'numeric', 0, 18, 2),
  ('sc0', 'sl2', 'numeric', 0, 18, 2),
  ('sc0', 'dj2', 'numeric', 0, 18, 2),
  ('sc0', 'sl3', 'numeric', 0, 18, 2),
  ('sc0', 'dj3', 'numeric', 0, 18, 2),
  ('sc0', 'jxxs', 'numeric', 0, 18, 2),
  ('sc0', 'jxth', 'numeric', 0, 18, 2),
  ('sc0', 'thzs', 'numeric', 0, 18, 2),
  ('sc0', 'lcid', 'varchar', 50, 0, 0),
  ('sc0', 'bmid', 'varchar', 50, 0, 0),
  ('sc0', 'gz', 'varchar', 50, 0, 0),
  ('sc0', 'pjjhj', 'numeric', 0, 18, 2),
  ('sc0', 'tbcb', 'numeric', 0, 18, 2),
  ('sc0', 'maxjhj', 'numeric', 0, 18, 2),
  ('sc0', 'minjhj', 'numeric', 0, 18, 2),
  ('sc0', 'maxlsj', 'numeric', 0, 18, 2),
  ('sc0', 'minlsj', 'numeric', 0, 18, 2),
  ('sc0', 'maxhyj', 'numeric', 0, 18, 2),
  ('sc0', 'minhyj', 'numeric', 0, 18, 2),
  ('sc0', 'firstxs', 'varchar', 10, 0, 0),
  ('sc0', 'prevxs', 'varchar', 10, 0, 0),
  ('sc0', 'lastxs', 'varchar', 10, 0, 0),
  ('sc0', 'firstjh', 'varchar', 10, 0, 0),
  ('sc0', 'prevjh', 'varchar', 10, 0, 0),
  ('sc0', 'lastjh', 'varchar', 10, 0, 0),
  ('sc0', 'spzbj', 'varchar', 50, 0, 0),
  ('sc0', 'spsx', 'varchar', 50, 0, 0),
  ('sc0', 'ifly', 'varchar', 50, 0, 0),
  ('sc0', 'iftj', 'varchar', 50, 0, 0),
  ('sc0', 'ifth', 'varchar', 50, 0, 0),
  ('sc0', 'ifcx', 'varchar', 50, 0, 0),
  ('sc0', 'ifhzxs', 'varchar', 50, 0, 0),
  ('sc0', 'ifkd', 'varchar', 50, 0, 0),
  ('sc0', 'kdl', 'numeric', 0, 18, 2),
  ('sc0', 'ifdcdz', 'varchar', 50, 0, 0),
  ('sc0', 'ifjczk', 'varchar', 50, 0, 0),
  ('sc0', 'zkc', 'numeric', 0, 18, 2),
  ('sc0', 'ifxs', 'varchar', 50, 0, 0),
  ('sc0', 'ifzy', 'varchar', 50, 0, 0),
  ('sc0', 'ifsx', 'varchar', 50, 0, 0),
  ('sc0', 'ifzz', 'varchar', 50, 0, 0),
  ('sc0', 'ifyc', 'varchar', 50, 0, 0),
  ('sc0', 'ifxjkxs', 'varchar', 50, 0, 0),
  ('sc0', 'ifjf', 'varchar', 50, 0, 0),
  ('sc0', 'ifcxjf', 'varchar', 50, 0, 0),
  ('sc0', 'ifdb', 'varchar', 50, 0, 0),
  ('sc0', 'bz1', 'numeric', 0, 18, 2),
  ('sc0', 'je1', 'numeric', 0, 18, 2),
  ('sc0', 'bz2', 'numeric', 0, 18, 2),
  ('sc0', 'je2', 'numeric', 0, 18, 2),
  ('sc0', 'ifdbcx', 'varchar', 50, 0, 0),
  ('sc0', 'ifjjcx', 'varchar', 50, 0, 0),
  ('sc0', 'bzbz1', 'varchar', 50, 0, 0),
  ('sc0', 'bzbz2', 'varchar', 50, 0, 0),
  ('sc0', 'ifdjw', 'varchar', 50, 0, 0),
  ('sc0', 'onlyid', 'varchar', 50, 0, 0),
  ('sc0', 'ifdel', 'varchar', 50, 0, 0),
  ('sc0', 'ifdz', 'varchar', 50, 0, 0),
  ('sc0', 'zkccb', 'varchar', 50, 0, 0),
  ('sc0', 'ifzs', 'varchar', 50, 0, 0),
  ('sc0', 'ifglkc', 'varchar', 50, 0, 0),
  ('sc0', 'ifdsljj', 'varchar', 50, 0, 0),
  ('sc0', 'ifjexs', 'varchar', 50, 0, 0),
  ('sc0', 'ifzdje', 'varchar', 50, 0, 0),
  ('sc0', 'ifzdjg', 'varchar', 50, 0, 0),
  ('sc0', 'cd', 'varchar', 50, 0, 0),
  ('sc0', 'pp', 'varchar', 50, 0, 0),
  ('sc0', 'fdl', 'numeric', 0, 18, 2),
  ('sc0', 'fdje', 'numeric', 0, 18, 2),
  ('sc0', 'tcl', 'numeric', 0, 18, 2),
  ('sc0', 'ifycl', 'varchar', 50, 0, 0),
  ('sc0', 'iftt', 'varchar', 50, 0, 0),
  ('sc0', 'chgmode', 'varchar', 50, 0, 0),
  ('sc0', 'chgtime', 'varchar', 8, 0, 0),
  ('sc0', 'chgdate', 'varchar', 10, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('cst0', 'no1', 'varchar', 50, 0, 0),
  ('cst0', 'ny1', 'varchar', 10, 0, 0),
  ('cst0', 'ny2', 'varchar', 10, 0, 0),
  ('cst0', 'time1', 'varchar', 8, 0, 0),
  ('cst0', 'time2', 'varchar', 8, 0, 0),
  ('cst0', 'id', 'varchar', 50, 0, 0),
  ('cst0', 'spz', 'varchar', 50, 0, 0),
  ('cst0', 'cxmode', 'varchar', 50, 0, 0),
  ('cst0', 'selectspz', 'varchar', 50, 0, 0),
  ('cst0', 'selectrow', 'varchar', 50, 0, 0),
  ('cst0', 'tabletype', 'varchar', 50, 0, 0),
  ('cst0', 'isonce', 'varchar', 50, 0, 0),
  ('cst0', 'repeat', 'varchar', 50, 0, 0),
  ('cst0', 'chgdate', 'varchar', 10, 0, 0),
  ('cst0', 'chgtime', 'varchar', 8, 0, 0),
  ('cst0', 'chgmode', 'varchar', 50, 0, 0),
  ('cst0', 'onlyid', 'varchar', 50, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('cst1', 'no1', 'varchar', 50, 0, 0),
  ('cst1', 'ny1', 'varchar', 10, 0, 0),
  ('cst1', 'ny2', 'varchar', 10, 0, 0),
  ('cst1', 'time1', 'varchar', 8, 0, 0),
  ('cst1', 'time2', 'varchar', 8, 0, 0),
  ('cst1', 'id', 'varchar', 50, 0, 0),
  ('cst1', 'spz', 'varchar', 50, 0, 0),
  ('cst1', 'idsp', 'varchar', 50, 0, 0),
  ('cst1', 'sl', 'numeric', 0, 18, 2),
  ('cst1', 'je', 'numeric', 0, 18, 2),
  ('cst1', 'otherje', 'numeric', 0, 18, 2),
  ('cst1', 'cb', 'varchar', 50, 0, 0),
  ('cst1', 'typename', 'varchar', 100, 0, 0),
  ('cst1', 'lw', 'varchar', 50, 0, 0),
  ('cst1', 'xg', 'numeric', 0, 18, 2),
  ('cst1', 'selectnum', 'numeric', 0, 18, 2),
  ('cst1', 'isonce', 'varchar', 50, 0, 0),
  ('cst1', 'rowisonce', 'varchar', 50, 0, 0),
  ('cst1', 'ifbs', 'varchar', 50, 0, 0),
  ('cst1', 'chgdate', 'varchar', 10, 0, 0),
  ('cst1', 'chgtime', 'varchar', 8, 0, 0),
  ('cst1', 'chgmode', 'varchar', 50, 0, 0),
  ('cst1', 'onlyid', 'varchar', 50, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('csta0', 'subject', 'varchar', 100, 0, 0),
  ('csta0', 'no1', 'varchar', 50, 0, 0),
  ('csta0', 'ny1', 'varchar', 10, 0, 0),
  ('csta0', 'ny2', 'varchar', 10, 0, 0),
  ('csta0', 'time1', 'varchar', 8, 0, 0),
  ('csta0', 'time2', 'varchar', 8, 0, 0),
  ('csta0', 'id', 'varchar', 50, 0, 0),
  ('csta0', 'spz', 'varchar', 50, 0, 0),
  ('csta0', 'cxmode', 'varchar', 50, 0, 0),
  ('csta0', 'je', 'numeric', 0, 18, 2),
  ('csta0', 'dj', 'numeric', 0, 18, 2),
  ('csta0', 'tjtype', 'varchar', 50, 0, 0),
  ('csta0', 'selectspz', 'numeric', 0, 18, 2),
  ('csta0', 'selectrow', 'numeric', 0, 18, 2),
  ('csta0', 'tabletype', 'varchar', 50, 0, 0),
  ('csta0', 'isonce', 'varchar', 50, 0, 0),
  ('csta0', 'repeat', 'varchar', 50, 0, 0),
  ('csta0', 'chgdate', 'varchar', 10, 0, 0),
  ('csta0', 'chgtime', 'varchar', 8, 0, 0),
  ('csta0', 'chgmode', 'varchar', 50, 0, 0),
  ('csta0', 'onlyid', 'varchar', 50, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('csta1', 'no1', 'varchar', 50, 0, 0),
  ('csta1', 'ny1', 'varchar', 10, 0, 0),
  ('csta1', 'ny2', 'varchar', 10, 0, 0),
  ('csta1', 'time1', 'varchar', 8, 0, 0),
  ('csta1', 'time2', 'varchar', 8, 0, 0),
  ('csta1', 'id', 'varchar', 50, 0, 0),
  ('csta1', 'spz', 'varchar', 50, 0, 0),
  ('csta1', 'idsp', 'varchar', 50, 0, 0),
  ('csta1', 'sl', 'numeric', 0, 18, 2),
  ('csta1', 'je', 'numeric', 0, 18, 2),
  ('csta1', 'cb', 'varchar', 50, 0, 0),
  ('csta1', 'typename', 'varchar', 100, 0, 0),
  ('csta1', 'lw', 'varchar', 50, 0, 0),
  ('csta1', 'xg', 'numeric', 0, 18, 2),
  ('csta1', 'selectnum', 'numeric', 0, 18, 2),
  ('csta1', 'isonce', 'varchar', 50, 0, 0),
  ('csta1', 'rowisonce', 'varchar', 50, 0, 0),
  ('csta1', 'ifbs', 'varchar', 50, 0, 0),
  ('csta1', 'otherje', 'numeric', 0, 18, 2),
  ('csta1', 'ifmustselect', 'varchar', 50, 0, 0),
  ('csta1', 'chgdate', 'varchar', 10, 0, 0),
  ('csta1', 'chgtime', 'varchar', 8, 0, 0),
  ('csta1', 'chgmode', 'varchar', 50, 0, 0),
  ('csta1', 'onlyid', 'varchar', 50, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('spgroupmx', 'parentid', 'varchar', 50, 0, 0),
  ('spgroupmx', 'parentbz', 'varchar', 50, 0, 0),
  ('spgroupmx', 'id', 'varchar', 50, 0, 0),
  ('spgroupmx', 'spno', 'varchar', 50, 0, 0),
  ('spgroupmx', 'jg', 'numeric', 0, 18, 2),
  ('spgroupmx', 'ishaveson', 'varchar', 10, 0, 0),
  ('spgroupmx', 'other1', 'varchar', 200, 0, 0),
  ('spgroupmx', 'other2', 'varchar', 200, 0, 0),
  ('spgroupmx', 'otherje2', 'numeric', 0, 18, 2),
  ('spgroupmx', 'onlyid', 'varchar', 50, 0, 0),
  ('spgroupmx', 'rowindex', 'int', 0, 10, 0),
  ('spgroupmx', 'chgdate', 'varchar', 10, 0, 0),
  ('spgroupmx', 'chgtime', 'varchar', 8, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('spgroupmx2', 'id', 'varchar', 50, 0, 0),
  ('spgroupmx2', 'pid', 'varchar', 50, 0, 0),
  ('spgroupmx2', 'spno', 'varchar', 50, 0, 0),
  ('spgroupmx2', 'jg', 'numeric', 0, 18, 2),
  ('spgroupmx2', 'parentbz', 'varchar', 50, 0, 0),
  ('spgroupmx2', 'chgdate', 'varchar', 10, 0, 0),
  ('spgroupmx2', 'chgtime', 'varchar', 8, 0, 0)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('card', 'no1', 'varchar', 50, 0, 0),
  ('card', 'id', 'varchar', 50, 0, 0),
  ('card', 'mc', 'varchar', 100, 0, 0),
  ('card', 'xb', 'varchar', 50, 0, 0),
  ('card', 'nl', 'varchar', 50, 0, 0),
  ('card', 'sr', 'varchar', 10, 0, 0),
  ('card', 'dz', 'varchar', 100, 0, 0),
  ('card', 'dh', 'varchar', 50, 0, 0),
  ('card', 'sfz', 'varchar', 50, 0, 0),
  ('card', 'kl', 'varchar', 50, 0, 0),
  ('card', 'gs', 'varchar', 50, 0, 0),
  ('card', 'zf', 'varchar', 50, 0, 0),
  ('card', 'bzje', 'numeric', 0, 18, 2),
  ('card', 'syje', 'numeric', 0, 18, 2),
  ('card', 'yxrq1', 'varchar', 10, 0, 0),
  ('card', 'yxrq2', 'varchar', 10, 0, 0),
  ('card', 'rq', 'varchar', 10, 0, 0),
  ('card', 'xz', 'varchar', 50, 0, 0),
  ('card', 'zkl', 'numeric', 0, 18, 2),
  ('card', 'xfje', 'numeric', 0, 18, 2),
  ('card', 'jffs', 'varchar', 50, 0, 0),
  ('card', 'jfje', 'numeric', 0, 18, 2),
  ('card', 'jfds', 'numeric', 0, 18, 2),
  ('card', 'ljjeql', 'numeric', 0, 18, 2),
  ('card', 'ljje', 'numeric', 0, 18, 2),
  ('card', 'ljjfql', 'numeric', 0, 18, 2),
  ('card', 'ljjf', 'numeric', 0, 18, 2),
  ('card', 'iffh', 'varchar', 50, 0, 0),
  ('card', 'fhje', 'numeric', 0, 18, 2),
  ('card', 'tje', 'numeric', 0, 18, 2),
  ('card', 'tjf', 'numeric', 0, 18, 2),
  ('card', 'qccs', 'numeric', 0, 18, 2),
  ('card', 'mark', 'varchar', 50, 0, 0),
  ('card', 'ifyc', 'varchar', 50, 0, 0),
  ('card', 'ifdel', 'varchar', 50, 0, 0),
  ('card', 'onlyid', 'varchar', 50, 0, 0),
  ('card', 'chgdate', 'varchar', 10, 0, 0),
  ('card', 'chgtime', 'varchar', 8, 0, 0),
  ('card', 'chgmode', 'varchar', 50, 0, 0),
  ('card', 'mid', 'varchar', 50, 0, 0),
  ('card', 'ywid', 'varchar', 50, 0, 0),
  ('card', 'bzcs', 'numeric', 0, 18, 2),
  ('card', 'sycs', 'numeric', 0, 18, 2)
GO

INSERT INTO fielddesc (table_name, field_name, type, length, numlength, numws) VALUES
  ('delv2', 'ny', 'varchar', 10, 0, 0),
  ('delv2', 'ctime', 'varchar', 8, 0, 0),
  ('delv2', 'tablename', 'varchar', 50, 0, 0),
  ('delv2', 'delwhere', 'varchar', 200, 0, 0),
  ('delv2', 'onlyid', 'varchar', 50, 0, 0)
GO

CREATE INDEX ix_card_id ON card (id)
GO
CREATE INDEX ix_sc0_key ON sc0 (no1, spno)
GO
CREATE INDEX ix_cst0_key ON cst0 (no1, id, spz)
GO
CREATE INDEX ix_cst1_key ON cst1 (onlyid)
GO
CREATE INDEX ix_csta0_key ON csta0 (no1, id, spz)
GO
CREATE INDEX ix_csta1_key ON csta1 (onlyid)
GO
CREATE INDEX ix_spgroupmx_key ON spgroupmx (onlyid)
GO
CREATE INDEX ix_spgroupmx2_key ON spgroupmx2 (pid, id)
GO
CREATE INDEX ix_delv2_key ON delv2 (onlyid)
GO
CREATE INDEX ix_bccard_key ON bccard (ny, id, onlyid)
GO
CREATE INDEX ix_xs_key ON xs (ny, onlyid)
GO
CREATE INDEX ix_xsfk_key ON xsfk (ny, onlyid)
GO
CREATE INDEX ix_xsstate_key ON xsstate (ny, onlyid)
GO
CREATE INDEX ix_xscard_key ON xscard (ny, onlyid)
GO
-- A recharge (VipFill, VipFillV2), an uploaded IC-card recharge (AcceptXs) and a points exchange
-- for money or times insert a bccard row and read the card's balance back: the row moves it.
-- xz JE: stored value (bzje, syje), CS: times (bzcs, sycs), JF: points (jfds); bcje is the change.
-- The row also takes the server's date and time, which the negative-recharge check reads.
CREATE TRIGGER bccard_moves_card AFTER INSERT ON bccard
BEGIN
  UPDATE card SET bzje = ifnull(bzje, 0) + NEW.bcje, syje = ifnull(syje, 0) + NEW.bcje WHERE id = NEW.id AND NEW.xz = 'JE';
  UPDATE card SET bzcs = ifnull(bzcs, 0) + NEW.bcje, sycs = ifnull(sycs, 0) + NEW.bcje WHERE id = NEW.id AND NEW.xz = 'CS';
  UPDATE card SET jfds = ifnull(jfds, 0) + NEW.bcje WHERE id = NEW.id AND NEW.xz = 'JF';
  UPDATE bccard SET serverdate = date('now', 'localtime'), servertime = time('now', 'localtime') WHERE rowid = NEW.rowid AND ifnull(serverdate, '') = '';
END
GO
-- A points exchange (VipSubJfDh) inserts one vipjfdh row per item and reads the card back: the row
-- takes the points (usejf) off the card, and for the money (JE) or times (CS) items writes the
-- bccard row that adds usesl to the card.
CREATE TRIGGER vipjfdh_moves_card AFTER INSERT ON vipjfdh
BEGIN
  UPDATE card SET tjf = ifnull(tjf, 0) + NEW.usejf, jfds = ifnull(jfds, 0) - NEW.usejf, jfje = ifnull(jfje, 0) - NEW.usesl * NEW.lsj WHERE id = NEW.vipid;
  INSERT INTO bccard (no1, ny, sx, id, mc, xz, syje, bcje, bchje, ctime, blr, czy, cs, ifdelyy, onlyid, mid)
    SELECT NEW.no1, NEW.ny, '99', card.id, card.mc, NEW.ctype,
           CASE NEW.ctype WHEN 'JE' THEN ifnull(card.syje, 0) ELSE ifnull(card.sycs, 0) END, NEW.usesl,
           CASE NEW.ctype WHEN 'JE' THEN ifnull(card.syje, 0) ELSE ifnull(card.sycs, 0) END + NEW.usesl,
           time('now', 'localtime'), NEW.skj, NEW.sky, 99, '积分兑换', NEW.meonlyid, NEW.mid
    FROM card WHERE card.id = NEW.vipid AND NEW.ctype IN ('JE', 'CS');
END
GO
-- A consumption (VipJzSub) inserts one xsvipsub_m row per item and reads the card back: an item
-- whose balance it reports (tag Z or ?) moves the card by its type, viptype before its '.':
-- 积分 points (jfds + je, jfje + je1); 支付, 现金卡, 代金 stored value (syje - je); 领用, 计次, 套餐 times (sycs - je).
CREATE TRIGGER xsvipsub_m_moves_card AFTER INSERT ON xsvipsub_m WHEN NEW.tag IN ('Z', '?')
BEGIN
  UPDATE card SET jfds = ifnull(jfds, 0) + NEW.je, jfje = ifnull(jfje, 0) + NEW.je1 WHERE id = NEW.vipid AND substr(NEW.viptype || '.', 1, instr(NEW.viptype || '.', '.') - 1) = '积分';
  UPDATE card SET syje = ifnull(syje, 0) - NEW.je WHERE id = NEW.vipid AND substr(NEW.viptype || '.', 1, instr(NEW.viptype || '.', '.') - 1) IN ('支付', '现金卡', '代金');
  UPDATE card SET sycs = ifnull(sycs, 0) - NEW.je WHERE id = NEW.vipid AND substr(NEW.viptype || '.', 1, instr(NEW.viptype || '.', '.') - 1) IN ('领用', '计次', '套餐');
END
GO
-- The n-th field of @s split at @sep (n = 1 or 2, as VipJfDh reads a "from;to" time span); @def
-- when the field is not there. Like the triggers, the expression is in SQLite's words (instr,
-- substr): the stand-in expands a call inline and runs it on SQLite.
CREATE FUNCTION dbo.getstring(@s varchar(200), @n int, @sep varchar(10), @def varchar(200)) RETURNS varchar(200) AS BEGIN RETURN (CASE WHEN @n = 1 THEN (CASE WHEN instr(@s, @sep) > 0 THEN substr(@s, 1, instr(@s, @sep) - 1) ELSE @s END) WHEN @n = 2 AND instr(@s, @sep) > 0 THEN (CASE WHEN instr(substr(@s, instr(@s, @sep) + 1), @sep) > 0 THEN substr(substr(@s, instr(@s, @sep) + 1), 1, instr(substr(@s, instr(@s, @sep) + 1), @sep) - 1) ELSE substr(@s, instr(@s, @sep) + 1) END) ELSE @def END) END
GO
-- VipJzSub: a used ticket (pid, id) of vip_pq_lists is taken off the list.
CREATE PROCEDURE Vip_Sub_PQ @sPid varchar(50), @sId varchar(50), @sSc varchar(4), @sSkj varchar(4), @sSky varchar(4), @slsh varchar(10)
AS
BEGIN
  DELETE FROM vip_pq_lists WHERE pid = @sPid AND id = @sId;
  RETURN 0;
END
GO
-- GetSeekZVip scan mode vouchers_get: a voucher's state. OK with the voucher as a result set, or
-- ERR text alone.
CREATE PROCEDURE AD_Get_info @svoucher_id varchar(50), @sFirst_Fans_id varchar(50) = '', @sNo1 varchar(10) = '', @sSkj varchar(10) = '', @sSky varchar(10) = '', @sMode varchar(20) = '', @nje decimal(18,2) = 0, @sDate varchar(10) = '', @sTime varchar(8) = '', @sUserId varchar(50) = '', @sInfo varchar(200) = '', @sReturn varchar(200) OUTPUT
AS
BEGIN
  DECLARE @n int;
  SET @n = (select count(*) from ad_vouchers where voucher_id = @svoucher_id);
  IF @n = 0 SET @sReturn = 'ERR:券号不存在';
  IF @n = 0 RETURN 1;
  SET @n = (select count(*) from ad_vouchers where voucher_id = @svoucher_id and state = 'N' and ny1 <= @sDate and ny2 >= @sDate);
  IF @n = 0 SET @sReturn = 'ERR:券已使用或不在有效期';
  IF @n = 0 RETURN 1;
  SET @sReturn = 'OK';
  SELECT voucher_id, je, ny1, ny2, state FROM ad_vouchers WHERE voucher_id = @svoucher_id;
  RETURN 0;
END
GO
-- GetSeekZVip scan mode VOU_PAY: the sale pays with the voucher.
CREATE PROCEDURE vouchers_Pay @svoucher_id varchar(50), @nfkje decimal(18,2) = 0, @sNo1 varchar(10) = '', @sSkj varchar(10) = '', @sSky varchar(10) = '', @sXsny varchar(10) = '', @slsh varchar(50) = '', @sonlyid varchar(50) = '', @sxs_tag varchar(200) = '', @sMode varchar(20) = '', @sUserId varchar(50) = '', @sInfo varchar(200) = '', @sReturn varchar(200) OUTPUT
AS
BEGIN
  DECLARE @n int;
  SET @n = (select count(*) from ad_vouchers where voucher_id = @svoucher_id and state = 'N');
  IF @n = 0 SET @sReturn = 'ERR:券号不存在或已使用';
  IF @n = 0 RETURN 1;
  UPDATE ad_vouchers SET state = 'Y', fkje = @nfkje, no1 = @sNo1, skj = @sSkj, sky = @sSky, xsny = @sXsny, lsh = @slsh, onlyid = @sonlyid, xs_tag = @sxs_tag, userid = @sUserId WHERE voucher_id = @svoucher_id;
  SET @sReturn = 'OK';
  RETURN 0;
END
GO
-- GetSeekZVip scan mode VOU_PAY_PL: the sale pays with every voucher of a comma-separated list,
-- or with none when one of them is used already.
CREATE PROCEDURE vouchers_Pay_PL @svoucher_id_List varchar(4000), @sNo1 varchar(10) = '', @sSkj varchar(10) = '', @sSky varchar(10) = '', @sXsny varchar(10) = '', @slsh varchar(50) = '', @sxs_tag varchar(200) = '', @sMode varchar(20) = '', @sUserId varchar(50) = '', @sInfo varchar(200) = '', @sReturn varchar(200) OUTPUT
AS
BEGIN
  DECLARE @n int;
  SET @n = (select count(*) from ad_vouchers where state <> 'N' and ',' + @svoucher_id_List + ',' like '%,' + voucher_id + ',%');
  IF @n > 0 SET @sReturn = 'ERR:券已使用';
  IF @n > 0 RETURN 1;
  SET @n = (select count(*) from ad_vouchers where ',' + @svoucher_id_List + ',' like '%,' + voucher_id + ',%');
  IF @n = 0 SET @sReturn = 'ERR:券号不存在';
  IF @n = 0 RETURN 1;
  UPDATE ad_vouchers SET state = 'Y', no1 = @sNo1, skj = @sSkj, sky = @sSky, xsny = @sXsny, lsh = @slsh, xs_tag = @sxs_tag, userid = @sUserId WHERE ',' + @svoucher_id_List + ',' like '%,' + voucher_id + ',%';
  SET @sReturn = 'OK';
  RETURN 0;
END
GO
-- GetSeekZVip scan mode AD_CANC_USE: a used voucher is free again.
CREATE PROCEDURE AD_Canc_Use @svoucher_id varchar(50), @sNo1 varchar(10) = '', @sSkj varchar(10) = '', @sSky varchar(10) = '', @sMode varchar(20) = '', @sDate varchar(10) = '', @sTime varchar(8) = '', @sUserId varchar(50) = '', @sInfo varchar(200) = '', @sReturn varchar(200) OUTPUT
AS
BEGIN
  DECLARE @n int;
  SET @n = (select count(*) from ad_vouchers where voucher_id = @svoucher_id and state = 'Y');
  IF @n = 0 SET @sReturn = 'ERR:券号不存在或未使用';
  IF @n = 0 RETURN 1;
  UPDATE ad_vouchers SET state = 'N' WHERE voucher_id = @svoucher_id;
  SET @sReturn = 'OK';
  RETURN 0;
END
GO
-- GetSeekZVip scan mode AD_CANC_USE_PL: the used vouchers of a comma-separated list are free again.
CREATE PROCEDURE AD_Canc_Use_PL @svoucher_id_List varchar(4000), @sNo1 varchar(10) = '', @sSkj varchar(10) = '', @sSky varchar(10) = '', @sMode varchar(20) = '', @sDate varchar(10) = '', @sTime varchar(8) = '', @sUserId varchar(50) = '', @sInfo varchar(200) = '', @sReturn varchar(200) OUTPUT
AS
BEGIN
  DECLARE @n int;
  SET @n = (select count(*) from ad_vouchers where state = 'Y' and ',' + @svoucher_id_List + ',' like '%,' + voucher_id + ',%');
  IF @n = 0 SET @sReturn = 'ERR:券号不存在或未使用';
  IF @n = 0 RETURN 1;
  UPDATE ad_vouchers SET state = 'N' WHERE state = 'Y' and ',' + @svoucher_id_List + ',' like '%,' + voucher_id + ',%';
  SET @sReturn = 'OK';
  RETURN 0;
END
GO
-- GetPdInstSpxx: the item number (spno) whose number or barcode (bz) is @sValue, in the goods of
-- head office (@sBz A: zsp0), of store @sno1 (S: sc0) or of warehouse @sno1 (K: zck0).
CREATE PROCEDURE GetMySpnoPos @iWs int = 0, @sIFbc varchar(1) = '', @sValue varchar(50), @sBz varchar(1), @sno1 varchar(4), @sReturn varchar(50) OUTPUT, @sReturnBz varchar(50) OUTPUT, @sReturnTab varchar(50) OUTPUT, @sReturnTm varchar(50) OUTPUT
AS
BEGIN
  SET @sReturn = '';
  SET @sReturnBz = @sBz;
  SET @sReturnTab = '';
  SET @sReturnTm = '';
  IF @sBz = 'A' SELECT @sReturn = spno, @sReturnTm = bz, @sReturnTab = 'zsp0' FROM zsp0 WHERE no1 = 'ALL_' AND (spno = @sValue OR bz = @sValue);
  IF @sBz = 'S' SELECT @sReturn = spno, @sReturnTm = bz, @sReturnTab = 'sc0' FROM sc0 WHERE no1 = @sno1 AND (spno = @sValue OR bz = @sValue);
  IF @sBz = 'K' SELECT @sReturn = spno, @sReturnTm = bz, @sReturnTab = 'zck0' FROM zck0 WHERE kno = @sno1 AND (spno = @sValue OR bz = @sValue);
  RETURN 0;
END
GO
-- GetPdInstSpxx: the item's quantity still unaudited or on the way (spwshsl); 0 when none.
CREATE PROCEDURE GetSpWshSl @sBz varchar(1), @sScNo varchar(4), @sSpno varchar(50), @nSl decimal(18,2) OUTPUT
AS
BEGIN
  SET @nSl = (select isnull(sum(sl), 0) from spwshsl where bz = @sBz and no1 = @sScNo and spno = @sSpno);
  RETURN 0;
END
GO
-- GetPdInstSpxx: one counted item of a stock-take.
CREATE PROCEDURE PdInstOneSp @sNy varchar(10), @sBz varchar(3), @sScNo varchar(4), @sSkj varchar(10), @sSky varchar(10), @sSpno varchar(50), @nPdsl decimal(18,2)
AS
BEGIN
  INSERT INTO pdinst (ny, bz, no1, skj, sky, spno, pdsl) VALUES (@sNy, @sBz, @sScNo, @sSkj, @sSky, @sSpno, @nPdsl);
  RETURN 0;
END
GO
