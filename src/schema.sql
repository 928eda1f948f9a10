-- The tables that the cash and bank reports read (PostgreSQL).
create table GradeBase (
    cGradeBaseType varchar(20) not null,
    cCode varchar(30) not null,
    cName varchar(100),
    bEnd boolean not null default true,            -- a leaf: an item with no children
    bCashBank boolean not null default false,      -- a cash or bank account
    iKeMuBalance numeric(18, 2) not null default 0, -- opening balance
    primary key (cGradeBaseType, cCode)
);

-- Vouchers; a transfer (现金银行转帐单) moves iMoney from cKeMuCode to cKeMuCode2.
create table CaiWuOrder (
    cVouchType varchar(20) not null,
    dDate date not null,
    cKeMuCode varchar(30) not null,
    cKeMuCode2 varchar(30),
    iMoney numeric(18, 2) not null
);
