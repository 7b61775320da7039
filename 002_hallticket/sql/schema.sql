-- The database that hallclass reads, in PostgreSQL (served to SqlClient by stubs/sqlserver).
-- Every column is text: hallclass prints each value with ToString, and NULL stays NULL.
create table if not exists hallticket (
    regno text primary key, cname text, ackno text, feepart text, psname text, taxpart text,
    tdate text, formno text, tcsname text, testfee text, rcsname text, mode text, dateregd text,
    regmode text, strno text, regby text, sscentre text, tsid text, rcname text, taddress text,
    mailid text, pname text, tcname text, testplan text, testtype text, ccname text,
    samplelink text, hmessage text, fcd text, bcd text
);

-- Online accounts by SID.
create table if not exists onlineac (
    sid text primary key, username text, password text, profilestatus text
);

-- The ticket row of one registration number.
create or replace function f_hallticket(p_regno text) returns setof hallticket
    language sql stable as $$ select * from hallticket where regno = p_regno $$;

-- User name, password and profile status, in that order: hallclass reads them by position.
create or replace function sp_getonlineac(p_sid text)
    returns table (username text, password text, profilestatus text)
    language sql stable as $$ select username, password, profilestatus from onlineac where sid = p_sid $$;

-- The tickets to print, regno first.
create or replace function sp_getemails1() returns table (regno text, mailid text)
    language sql stable as $$ select regno, mailid from hallticket order by regno $$;
