-- WELNONO cashier module: schema and seed data (PostgreSQL stands in for the original SQL Server).
-- Loaded by start.sh and .ci/run; it drops and recreates every table, so a load gives a fresh database.
set client_min_messages = warning;
drop table if exists csh_tinstldgrdenom, csh_tinstldgrdet, csh_tinstldgrhdr, audittrail, account, glhead, operation,
  opertype, denomination, currency, cashier, menurights, menu, users, jobrole, branch cascade;

create table branch (brid varchar(10) primary key, brname varchar(60) not null, bnkname varchar(60) not null,
  cmpname varchar(60) not null, brcyid varchar(5) not null, busnsdt date not null, deflangid varchar(5) not null,
  prddesc varchar(60) not null);
create table jobrole (jobrole varchar(20) primary key, rolename varchar(60) not null);
create table users (usrid varchar(20) primary key, usrname varchar(60) not null,
  jobrole varchar(20) not null references jobrole, brid varchar(10) not null references branch);
-- mnutype M: the link is opened as it is; S: a screen, opened with ?ACR=&MID=&SCR=&MPT=
create table menu (mnuid varchar(20) not null, scrid varchar(20) not null, mnuname varchar(60) not null,
  link varchar(200) not null, mnutype char(1) not null, menupath varchar(200) not null, parentmnuid varchar(20),
  acronym varchar(20), scrtype varchar(5) not null default 'S', getitmode varchar(2) not null default '',
  primary key (mnuid, scrid));
-- the two business-activity screens share menu HM4 (their operation types switch to HM4_ABB or HM5)
create table menurights (jobrole varchar(20) references jobrole, mnuid varchar(20),
  accessrights varchar(30) not null, primary key (jobrole, mnuid));
-- usrid: the teller who works this cashier's drawer on the business-activity screens
create table cashier (cshrid varchar(10) primary key, cshrname varchar(60) not null, brid varchar(10) not null references branch,
  usrid varchar(20) references users);
create table currency (cyid varchar(5) primary key, cyname varchar(40) not null);
-- dentype N note, C coin
create table denomination (cyid varchar(5) references currency, denom numeric(12,2), dentype char(1) not null,
  primary key (cyid, denom));
-- cvtype is "MnuId,ScrId": the menu and screen the business-activity screen switches to
create table opertype (cvtype varchar(40) primary key, cvname varchar(60) not null);
-- txnoption: Receipt/Payment/Opening/Closing; isdenmreq Y/N; cvtype ties an operation to an operation type
create table operation (oprid varchar(10) primary key, oprname varchar(60) not null, mnuid varchar(20) not null,
  cvtype varchar(40), txnoption varchar(20) not null, isdenmreq char(1) not null default 'Y');
create table glhead (oprid varchar(10) references operation, slno int, glheadname varchar(40) not null,
  primary key (oprid, slno));
-- accttype V vault, C customer
create table account (acctid varchar(20) primary key, acctname varchar(60) not null, brid varchar(10) not null,
  cyid varchar(5) not null references currency, accttype char(1) not null, prdid varchar(10) not null,
  cusid varchar(10));
create table audittrail (auditid serial primary key, unqid varchar(100), kind varchar(20), usrid varchar(20),
  mnuid varchar(20), evdatetime varchar(60), action varchar(40), details text, loggedat timestamp not null default now());
-- recstatus D draft, U unauthorised, A authorised, R rejected
create table csh_tinstldgrhdr (insgrpid serial primary key, mnuid varchar(20) not null, oprid varchar(10) not null,
  brid varchar(10) not null, busndt date not null, cshrid varchar(10) not null, cyid varchar(5), acctid varchar(20),
  prdid varchar(10), cvtype varchar(40), tokenno varchar(20), chkforidh char(1), recstatus char(1) not null,
  makerid varchar(20) not null, makerdt timestamp not null, checkerid varchar(20), checkerdt timestamp,
  modifiedby varchar(20), modifieddt timestamp, boxml text, denomxml text, denomdet text, oprtndet text);
create table csh_tinstldgrdet (insgrpid int references csh_tinstldgrhdr on delete cascade, slno int,
  cyid varchar(5) not null, txnoption varchar(20), acctid varchar(20), glheadname varchar(40), amount numeric(18,2) not null,
  primary key (insgrpid, slno));
create table csh_tinstldgrdenom (insgrpid int references csh_tinstldgrhdr on delete cascade, cyid varchar(5),
  denom numeric(12,2), cnt int not null, primary key (insgrpid, cyid, denom));

insert into branch values ('BR01', 'Main Branch', 'Welnono Bank', 'Welnono Bank Ltd', 'INR', '2026-12-15', 'EN', 'Teller Cash');
insert into jobrole values ('TELLER', 'Teller: enters and authorises cash transactions'), ('AUDITOR', 'Auditor: no cashier screens');
insert into users values ('MAKER1', 'Meera Maker', 'TELLER', 'BR01'), ('CHECKER1', 'Chetan Checker', 'TELLER', 'BR01'),
  ('AUDIT1', 'Anil Auditor', 'AUDITOR', 'BR01');
insert into menu values
  ('HM0', 'SCR0', 'Main Menu', '/UI_login.aspx', 'M', 'Home', null, null, 'M', ''),
  ('HM1', 'SCR1', 'Cashier', '/UI_login.aspx', 'M', 'Home>Cashier', 'HM0', null, 'M', ''),
  ('HM6', 'CSHOPN', 'Cash Opening', '/UL_CashOpening_Add.aspx', 'S', 'Home>Cashier>Cash Opening', 'HM1', 'CSHOPN', 'S', ''),
  ('HM7', 'CSHCLS', 'Cash Closure', '/UL_CashClosure_Add.aspx', 'S', 'Home>Cashier>Cash Closure', 'HM1', 'CSHCLS', 'S', ''),
  ('HM4', 'CSHBA', 'Cash Business Activity', '/UL_CSHBusinessAct_Add.aspx', 'S', 'Home>Cashier>Cash Business Activity', 'HM1', 'CSHBA', 'S', ''),
  ('HM4_ABB', 'CSHRCP', 'Cash Receipt', '/UL_CSHBusinessAct_Add.aspx', 'S', 'Home>Cashier>Cash Receipt', 'HM1', 'CSHRCP', 'S', ''),
  ('HM5', 'CSHPAY', 'Cash Payment', '/UL_CSHBusinessAct_Add.aspx', 'S', 'Home>Cashier>Cash Payment', 'HM1', 'CSHPAY', 'S', ''),
  ('HM4', 'CSHBAC', 'Cash Business Activity (2)', '/UL_CSHBusinessAct_Add_can.aspx', 'S', 'Home>Cashier>Cash Business Activity (2)', 'HM1', 'CSHBAC', 'S', '');
insert into menurights select distinct 'TELLER', mnuid, 'NMVDFCARZLPGHU' from menu;
insert into menurights values ('AUDITOR', 'HM0', 'V');
insert into cashier select 'C' || lpad(n::text, 2, '0'), 'Cashier ' || n, 'BR01', case n when 1 then 'MAKER1' when 2 then 'CHECKER1' end
  from generate_series(1, 20) n;
insert into currency values ('INR', 'Indian Rupee'), ('USD', 'US Dollar');
insert into denomination values ('INR', 500, 'N'), ('INR', 100, 'N'), ('INR', 10, 'N'), ('INR', 1, 'C'),
  ('USD', 100, 'N'), ('USD', 20, 'N'), ('USD', 1, 'N'), ('USD', 0.25, 'C');
insert into opertype values ('HM4_ABB,CSHRCP', 'Cash Receipt'), ('HM5,CSHPAY', 'Cash Payment');
insert into operation values ('OPN', 'Cash Opening', 'HM6', null, 'Opening', 'Y'),
  ('CLS', 'Cash Closure', 'HM7', null, 'Closing', 'Y'),
  ('RCP', 'Cash Deposit', 'HM4_ABB', 'HM4_ABB,CSHRCP', 'Receipt', 'Y'),
  ('PAY', 'Cash Withdrawal', 'HM5', 'HM5,CSHPAY', 'Payment', 'Y');
insert into glhead values ('OPN', 1, 'Cash_In_Hand'), ('OPN', 2, 'Vault_Transfer'),
  ('CLS', 1, 'Cash_In_Hand'), ('CLS', 2, 'Vault_Return'),
  ('RCP', 1, 'Principal'), ('RCP', 2, 'Charges'), ('PAY', 1, 'Principal'), ('PAY', 2, 'Charges');
insert into account values ('VLT-INR', 'Vault INR', 'BR01', 'INR', 'V', 'VAULT', null),
  ('VLT-USD', 'Vault USD', 'BR01', 'USD', 'V', 'VAULT', null),
  ('SB1001', 'Ravi Kumar', 'BR01', 'INR', 'C', 'SB', 'CUS1'), ('SB1002', 'Sara Iyer', 'BR01', 'INR', 'C', 'SB', 'CUS2'),
  ('CA2001', 'Globe Traders', 'BR01', 'USD', 'C', 'CA', 'CUS3');
