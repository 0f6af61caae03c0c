-- Tables of the inventory and accounts database that the stock ledger and the GL link read and
-- write, with the columns their SQL uses. Safe to load again.
create table if not exists branch (
  brancode integer primary key,
  brandesc text
);
create table if not exists icitemctrl (
  ctrlcode text primary key,
  purccode text, conscode text, salecode text, commcode text
);
create table if not exists icitems (
  itemcode text primary key,
  itemdesc text,
  ctrlcode text,
  propcostrate numeric(18,4),
  iscancel integer
);
create table if not exists icloca (
  brancode integer,
  locacode integer,
  locadesc text,
  primary key (brancode, locacode)
);
create table if not exists ictran (
  brancode integer,
  vochtype text,
  vochno text,
  vochdate date,
  tranno integer,
  itemcode text,
  locacode integer,
  trantype text,
  acctcode text,
  drcrsign integer,
  stcktran integer,
  qty numeric(18,4),
  qtydsp numeric(18,4),
  amount numeric(18,2),
  netamnt numeric(18,2),
  commamnt numeric(18,2),
  costrate numeric(18,4),
  costamnt numeric(18,2),
  calccost integer,
  costdate text,
  iscancel integer
);
create table if not exists glmast (
  brancode integer,
  vochtype text,
  vochno text,
  vochdate date,
  refno text, pctrcode text, prtyname text, corrcode text,
  cartcode text, cartamnt numeric(18,2),
  plumbcode text, plumbchgs numeric(18,2),
  cardcode text, cardchgs numeric(18,2),
  adjcode text, adjamnt numeric(18,2),
  cashcode text, collcash numeric(18,2),
  cheqcode text, collcheq numeric(18,2),
  cardcd text, collcard numeric(18,2),
  spercode text,
  commcode2 text, commamnt2 numeric(18,2),
  iscancel integer
);
create table if not exists gltran (
  brancode integer,
  vochtype text,
  vochno text,
  vochdate date,
  tranno integer,
  acctcode text,
  amount numeric(18,2),
  iscancel integer
);
create table if not exists gltranlink (
  brancode integer,
  vochtype text,
  vochno text,
  vochdate date,
  tranno integer,
  dracctcode text, cracctcode text,
  dramount numeric(18,2), cramount numeric(18,2),
  drremarks text, crremarks text,
  drremarksm text, crremarksm text,
  refno text, pctrcode text,
  iscancel integer
);
create table if not exists HRTran (
  brancode integer,
  vochtype text,
  vochno text,
  vochdate date,
  empcode text, corrcode text,
  advamnt numeric(18,2), loanamnt numeric(18,2), netpay numeric(18,2),
  remarks text, bremarks text, cheqno text,
  iscancel integer
);
