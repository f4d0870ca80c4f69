-- Stand-in for the ZenlaRia station database (SQL Server), PostgreSQL 15 version.
-- Written from the client's calls (see db-calls.md): tables, views, functions and the
-- procedures (as PG functions of the same name) the client uses, except the command-protocol
-- objects, which are in protocol.sql. Loaded after compat.sql (getdate() etc.).
-- Identifiers are unquoted (PG folds them); result columns are spelled as the client reads them.

-- ---------------------------------------------------------------- station, users, organisation
CREATE TABLE tbl_PCN (
    ID          int PRIMARY KEY,
    NAME        varchar(200),
    DEF         varchar(200),
    DIR         varchar(200),
    PHONE       varchar(50),
    FAX         varchar(50),
    ADDRESS     varchar(300),
    DRAROVEXENA int NOT NULL DEFAULT 0,      -- >0 = event forwarding on
    IP          varchar(100),
    PORT        int,
    IP1         varchar(100),
    PORT1       int
);

CREATE TABLE tbl_ORG (
    ID   serial PRIMARY KEY,
    PCN  int NOT NULL,
    NAME varchar(200)
);

CREATE TABLE tbl_USER_SH (
    ID    serial PRIMARY KEY,
    EMAIL varchar(200) NOT NULL,
    PWD   varchar(200) NOT NULL,
    TOKEN varchar(64),
    ENA   int DEFAULT 0,                      -- 0 not confirmed, 1 confirmed, 3 reset confirmed
    PCN   int DEFAULT 0                       -- 0 = no station
);
CREATE UNIQUE INDEX ix_user_sh_email ON tbl_USER_SH (EMAIL);
CREATE INDEX ix_user_sh_token ON tbl_USER_SH (TOKEN);

-- ---------------------------------------------------------------- modules
CREATE TABLE tbl_SPR_ADT_NAME (               -- module type names (ADTNAME / DEVNAME)
    ADT  int PRIMARY KEY,
    NAME varchar(100) NOT NULL
);

CREATE TABLE tbl_MODUL (
    ID        serial PRIMARY KEY,
    PCN       int NOT NULL,
    NUM       int NOT NULL,                   -- module number within the station
    IMEI      varchar(20) NOT NULL,
    ADT       int NOT NULL DEFAULT 0,         -- module type, 0 = not reported yet
    ONLINE    int NOT NULL DEFAULT 0,         -- 1 online / 0 offline
    CON       int NOT NULL DEFAULT 0,         -- 1 = module has reported to the server
    LTE       int NOT NULL DEFAULT 1,         -- 0 2G, 1 no GSM, 2/3 4G, 4 ETH, 5 Wi-Fi
    WSIM      int NOT NULL DEFAULT 0,         -- installed SIMs, bit 0 SIM1, bit 1 SIM2
    SIM       int NOT NULL DEFAULT 0,         -- active SIM
    DT        timestamp,                      -- last contact
    PROVIDER  varchar(50) NOT NULL DEFAULT '',
    SMS       varchar(50) NOT NULL DEFAULT '',
    INTERNET  int NOT NULL DEFAULT 0,
    VER       varchar(20) NOT NULL DEFAULT '',
    RESERVE   int NOT NULL DEFAULT 0,         -- reserve channel: 0 none, 3 ETH, 4 WiFi
    DT_CREATE timestamp NOT NULL DEFAULT localtimestamp,
    DT_DELETE timestamp                       -- deleted modules keep their number
);
CREATE UNIQUE INDEX ux_modul_num ON tbl_MODUL (PCN, NUM);
CREATE UNIQUE INDEX ux_modul_imei ON tbl_MODUL (PCN, IMEI) WHERE DT_DELETE IS NULL;

-- ---------------------------------------------------------------- object cards
CREATE TABLE tbl_CARD (
    ID          serial PRIMARY KEY,
    NUM         int,
    NAME        varchar(200) NOT NULL DEFAULT '',
    ADDRESS     varchar(300) NOT NULL DEFAULT '',
    DEF         varchar(300),
    PCN         int NOT NULL,
    MODUL       int NOT NULL,
    WORKSTATION int,
    AGREEMENT   int,
    FLAG        int NOT NULL DEFAULT 1,       -- byte 0: user interface on; byte 1: mobile alarm button
    ORG         int,
    DT_CREATE   timestamp NOT NULL DEFAULT localtimestamp
);
CREATE INDEX ix_card_modul ON tbl_CARD (MODUL);

CREATE TABLE tbl_SECTION (
    ID        serial PRIMARY KEY,
    CARD      int NOT NULL,
    NUM       int NOT NULL,                   -- partition number 1..8
    NAME      varchar(100) NOT NULL DEFAULT '',
    PWD       varchar(50),
    STATE     int,
    DEF       varchar(200),
    FLAG      int,
    DT_DELETE timestamp
);
CREATE INDEX ix_section_card ON tbl_SECTION (CARD);

CREATE TABLE tbl_ZONE (                       -- one row per zone number per section
    ID       serial PRIMARY KEY,
    CARD     int NOT NULL,
    SECTION  int NOT NULL,
    NUM      int NOT NULL,
    TYPE     int,
    KIND     int,
    DEF      varchar(200) NOT NULL DEFAULT '',
    FLAG     int,
    DELAYIN  int,
    DELAYOUT int
);
CREATE UNIQUE INDEX ux_zone_section_num ON tbl_ZONE (SECTION, NUM);
CREATE INDEX ix_zone_card ON tbl_ZONE (CARD, NUM);

-- ---------------------------------------------------------------- contacts (абоненты)
CREATE TABLE tbl_RESP (
    ID      serial PRIMARY KEY,
    PCN     int NOT NULL,
    FIO     varchar(150) NOT NULL,
    PREFIX  varchar(10) NOT NULL DEFAULT '+7',
    PHONE   varchar(20) NOT NULL,
    ADDRESS varchar(300) NOT NULL DEFAULT '',
    FLAG    int NOT NULL DEFAULT 0
);
CREATE UNIQUE INDEX ux_resp_phone ON tbl_RESP (PCN, PREFIX, PHONE);

CREATE TABLE tbl_CARD_RESP (                  -- a contact linked to a card
    ID   serial PRIMARY KEY,
    CARD int NOT NULL,
    RESP int NOT NULL,
    NUM  int NOT NULL DEFAULT 0               -- user number on the panel, 0 = none yet
);
CREATE UNIQUE INDEX ux_card_resp ON tbl_CARD_RESP (CARD, RESP);

CREATE TABLE tbl_CARD_RESP_OPT (              -- options of a link; OPT 2 = partition access
    CARD_RESP int NOT NULL,
    OPT       int NOT NULL,
    Z1 int, Z2 int, Z3 int, Z4 int, Z5 int, Z6 int, Z7 int, Z8 int,
    PRIMARY KEY (CARD_RESP, OPT)
);

-- ---------------------------------------------------------------- events
CREATE TABLE tbl_SPR_EVENTTYPE (
    ID   int PRIMARY KEY,                     -- 0 info, 1 alarm, 2 disarm/restore, 3 arm, 4 fault
    NAME varchar(50) NOT NULL
);

CREATE TABLE tbl_EVENT_TEMPLATE (
    ID          serial PRIMARY KEY,
    PCN         int NOT NULL DEFAULT 0,       -- 0 = common to every station
    ACOD        varchar(10) NOT NULL,         -- "E130", "R130", ...
    E_DISC      varchar(200) NOT NULL,
    EVENTTYPEID int NOT NULL DEFAULT 0
);

CREATE TABLE tbl_EVENT (
    ID       serial PRIMARY KEY,
    MODUL    int NOT NULL,
    DT       timestamp NOT NULL DEFAULT localtimestamp,
    EVENTCOD varchar(10) NOT NULL,
    SECTION  int,
    ZONE     int,
    CHANNEL  int,                             -- 0 SIM1, 1 SIM2, 3 ETH, 4 WiFi
    "user"   int
);
CREATE INDEX ix_event_modul ON tbl_EVENT (MODUL, ID);

-- forwarding server connection log (status bar / DraroVex window)
CREATE TABLE tbl_SH_LOG (
    ID     serial PRIMARY KEY,
    PCN    int NOT NULL,
    IP     varchar(100),
    PORT   int,
    STATUS int,                               -- 1 connected, 0 error
    DT     timestamp NOT NULL DEFAULT localtimestamp
);
CREATE INDEX ix_sh_log_pcn ON tbl_SH_LOG (PCN, ID);

-- ---------------------------------------------------------------- SIM channels and rotation
CREATE TABLE tbl_SIM_SESSION (                -- connection periods per channel
    ID      serial PRIMARY KEY,
    MODUL   int NOT NULL,
    CHANNEL int NOT NULL,                     -- 0 SIM1, 1 SIM2, 3 ETH, 4 WiFi
    STARTS  timestamp NOT NULL,
    ENDS    timestamp                         -- NULL = still open
);
CREATE INDEX ix_sim_session_modul ON tbl_SIM_SESSION (MODUL, STARTS);

CREATE TABLE tbl_SIM_ROTATE_CFG (
    PCN         int PRIMARY KEY,
    ENABLED     int NOT NULL DEFAULT 0,
    PERIOD_DAYS int NOT NULL DEFAULT 7,
    MODE        int NOT NULL DEFAULT 1,       -- 1 without reboot, 2 with reboot
    DT_CHANGE   timestamp DEFAULT localtimestamp
);

CREATE TABLE tbl_SIM_ROTATE_LEASE (           -- rotation service heartbeat
    PCN     int PRIMARY KEY,
    OWNER   varchar(100) NOT NULL,
    DT_BEAT timestamp
);

CREATE TABLE tbl_SIM_ROTATE_BUSY (            -- module being rotated right now
    MODUL    int PRIMARY KEY,
    DT_START timestamp NOT NULL,
    DT_BEAT  timestamp NOT NULL
);

CREATE TABLE tbl_SIM_ROTATE_LOG (
    ID         serial PRIMARY KEY,
    MODUL      int NOT NULL,
    EVENT      int NOT NULL,                  -- 1 start, 2 switched, 3 failed, 4 reserve, 5 reset, 6 not held, 7 aborted
    SIM        int NOT NULL,                  -- 0 SIM1, 1 SIM2, 3 ETH, 4 WiFi
    STATE      int,                           -- 1 alive, 2 unstable, 3 dead, 4 unreachable
    DT         timestamp NOT NULL DEFAULT localtimestamp,
    ATTEMPTS   int,
    HOLD_SEC   int,
    ATTACH_SEC int,
    RECONNECTS int
);
CREATE INDEX ix_sim_rotate_log_modul ON tbl_SIM_ROTATE_LOG (MODUL, ID);

CREATE VIEW vw_SIM_MODUL_SESSIONS AS
SELECT S.MODUL, S.CHANNEL, S.STARTS, S.ENDS
  FROM tbl_SIM_SESSION S;

-- one row per module: latest known state of each channel from the rotation journal
CREATE VIEW vw_SIM_ROTATE_LAST AS
SELECT M.PCN, M.ID AS MODUL, M.NUM AS MODULNUM, M.IMEI, A.NAME AS DEVNAME,
       R.ROTATED_AT,
       CASE WHEN M.WSIM & 1 <> 0 THEN 1 ELSE 0 END AS SIM1_PRESENT,
       CASE WHEN M.WSIM & 2 <> 0 THEN 1 ELSE 0 END AS SIM2_PRESENT,
       S1.STATE AS SIM1_STATE, S2.STATE AS SIM2_STATE,
       SR.STATE AS RESERVE_STATE,
       CASE WHEN M.RESERVE IN (3, 4) THEN M.RESERVE END AS RESERVE_CHANNEL,
       CASE WHEN M.RESERVE IN (3, 4) THEN 1 ELSE 0 END AS HAS_RESERVE,
       greatest(CASE WHEN M.WSIM & 1 <> 0 THEN S1.STATE END,
                CASE WHEN M.WSIM & 2 <> 0 THEN S2.STATE END) AS WORST_SIM_STATE
  FROM tbl_MODUL M
  LEFT JOIN tbl_SPR_ADT_NAME A ON A.ADT = M.ADT
  LEFT JOIN LATERAL (SELECT max(L.DT) AS ROTATED_AT FROM tbl_SIM_ROTATE_LOG L
                      WHERE L.MODUL = M.ID AND L.EVENT = 1) R ON TRUE
  LEFT JOIN LATERAL (SELECT L.STATE FROM tbl_SIM_ROTATE_LOG L
                      WHERE L.MODUL = M.ID AND L.SIM = 0 AND L.STATE IS NOT NULL
                      ORDER BY L.ID DESC LIMIT 1) S1 ON TRUE
  LEFT JOIN LATERAL (SELECT L.STATE FROM tbl_SIM_ROTATE_LOG L
                      WHERE L.MODUL = M.ID AND L.SIM = 1 AND L.STATE IS NOT NULL
                      ORDER BY L.ID DESC LIMIT 1) S2 ON TRUE
  LEFT JOIN LATERAL (SELECT L.STATE FROM tbl_SIM_ROTATE_LOG L
                      WHERE L.MODUL = M.ID AND L.SIM IN (3, 4) AND L.STATE IS NOT NULL
                      ORDER BY L.ID DESC LIMIT 1) SR ON TRUE
 WHERE M.DT_DELETE IS NULL;

-- ---------------------------------------------------------------- mobile-app database objects
CREATE TABLE tbl_MOB_PCN (
    ID  serial PRIMARY KEY,
    PCN int NOT NULL                          -- main database's PCN
);

CREATE TABLE tbl_MOB_ORG (
    ID      serial PRIMARY KEY,
    NAME    varchar(50) NOT NULL DEFAULT '',
    IMG     bytea,                            -- logo (PNG)
    IMGTYPE varchar(10),
    PHONES  text NOT NULL DEFAULT '',         -- JSON list of 4 {"n":{"type","value"}}
    PCNENA  int NOT NULL DEFAULT 0,
    ORG     int NOT NULL,                     -- main database's tbl_ORG.ID
    PCNID   int NOT NULL                      -- tbl_MOB_PCN.ID
);

CREATE FUNCTION fn_get_org()
RETURNS TABLE (ID int, NAME varchar, IMG bytea, PHONES text, PCNENA int, ORG int, PCNID int)
LANGUAGE sql STABLE AS $$
    SELECT O.ID, O.NAME, O.IMG, O.PHONES, O.PCNENA, O.ORG, O.PCNID FROM tbl_MOB_ORG O
$$;

CREATE FUNCTION fn_get_pcn()
RETURNS TABLE (ID int, PCN int)
LANGUAGE sql STABLE AS $$
    SELECT P.ID, P.PCN FROM tbl_MOB_PCN P
$$;

CREATE FUNCTION sp_EDIT_ORG(p_orgid int, p_pcnid int, p_org int, p_name varchar, p_phones text,
                            p_img bytea, p_img_flag int, p_imgtype varchar)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE tbl_MOB_ORG
       SET NAME = left(p_name, 50), PHONES = p_phones, ORG = p_org, PCNID = p_pcnid,
           IMG = CASE WHEN p_img_flag = 1 THEN p_img ELSE IMG END,
           IMGTYPE = CASE WHEN p_img_flag = 1 THEN p_imgtype ELSE IMGTYPE END
     WHERE ID = p_orgid;
    IF NOT FOUND THEN
        RAISE EXCEPTION 'Организация % не найдена', p_orgid;
    END IF;
END $$;

-- ---------------------------------------------------------------- station procedures
CREATE FUNCTION sp_EDIT_PCN(p_pcn int, p_name varchar, p_def varchar, p_dir varchar, p_phone varchar,
                            p_fax varchar, p_address varchar, p_drarovexena int, p_ip varchar,
                            p_port int, p_ip1 varchar, p_port1 int)
RETURNS TABLE (ID int) LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    -- station name and contacts are kept when already set; forwarding settings are overwritten
    INSERT INTO tbl_PCN AS P (ID, NAME, DEF, DIR, PHONE, FAX, ADDRESS, DRAROVEXENA, IP, PORT, IP1, PORT1)
    VALUES (p_pcn, p_name, p_def, p_dir, p_phone, p_fax, p_address, p_drarovexena, p_ip, p_port, p_ip1, p_port1)
    ON CONFLICT (ID) DO UPDATE
       SET NAME = coalesce(nullif(P.NAME, ''), EXCLUDED.NAME),
           DEF = coalesce(nullif(P.DEF, ''), EXCLUDED.DEF),
           DIR = coalesce(nullif(P.DIR, ''), EXCLUDED.DIR),
           PHONE = coalesce(nullif(P.PHONE, ''), EXCLUDED.PHONE),
           FAX = coalesce(nullif(P.FAX, ''), EXCLUDED.FAX),
           ADDRESS = coalesce(nullif(P.ADDRESS, ''), EXCLUDED.ADDRESS),
           DRAROVEXENA = EXCLUDED.DRAROVEXENA,
           IP = EXCLUDED.IP, PORT = EXCLUDED.PORT, IP1 = EXCLUDED.IP1, PORT1 = EXCLUDED.PORT1;
    RETURN QUERY SELECT P.ID FROM tbl_PCN P WHERE P.ID = p_pcn;
END $$;

CREATE FUNCTION fn_get_sh_log(p_pcn int)
RETURNS TABLE (ID int, IP varchar, PORT int, STATUS int, DT timestamp)
LANGUAGE sql STABLE AS $$
    SELECT L.ID, L.IP, L.PORT, L.STATUS, L.DT FROM tbl_SH_LOG L
     WHERE L.PCN = p_pcn ORDER BY L.ID DESC LIMIT 100
$$;

-- ---------------------------------------------------------------- module procedures
CREATE FUNCTION sp_GET_GSM2MODUL(p_pcn int, p_num int, p_param int)
RETURNS TABLE (MODULNUM int, MODULID int, STATUS varchar, CON int, LTE int, WSIM int, SIM int,
               DT timestamp, PROVIDER varchar, SMS varchar, ADTNAME varchar, IMEI varchar,
               INTERNET int, ORG int)
LANGUAGE sql STABLE AS $$
    -- p_param: 4 all, 2 online, 3 offline; p_num > 0 narrows to one module number
    SELECT M.NUM, M.ID,
           (CASE WHEN M.ONLINE = 1 THEN 'ONLINE' ELSE 'OFFLINE' END)::varchar,
           M.CON, M.LTE, M.WSIM, M.SIM, M.DT, M.PROVIDER, M.SMS,
           coalesce(A.NAME, '')::varchar, M.IMEI, M.INTERNET,
           (SELECT min(O.ID) FROM tbl_ORG O WHERE O.PCN = M.PCN)
      FROM tbl_MODUL M
      LEFT JOIN tbl_SPR_ADT_NAME A ON A.ADT = M.ADT
     WHERE M.PCN = p_pcn AND M.DT_DELETE IS NULL
       AND (p_num <= 0 OR M.NUM = p_num)
       AND (p_param = 2 AND M.ONLINE = 1 OR p_param = 3 AND M.ONLINE <> 1 OR p_param NOT IN (2, 3))
     ORDER BY M.NUM
$$;

CREATE FUNCTION fn_get_modul_list(p_pcn int)
RETURNS TABLE (ID int, NUM int, VER varchar, IMEI varchar)
LANGUAGE sql STABLE AS $$
    SELECT M.ID, M.NUM, M.VER, M.IMEI FROM tbl_MODUL M
     WHERE M.PCN = p_pcn AND M.DT_DELETE IS NULL ORDER BY M.NUM
$$;

-- p_num 0 = next free number of the station (numbers of deleted modules are not reused)
CREATE FUNCTION sp_ADD_MODUL(p_imei varchar, p_pcn int, p_num int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_num int := p_num;
BEGIN
    IF coalesce(trim(p_imei), '') = '' THEN
        RAISE EXCEPTION 'Не указан IMEI модуля';
    END IF;
    PERFORM pg_advisory_xact_lock(p_pcn);
    IF EXISTS (SELECT 1 FROM tbl_MODUL WHERE PCN = p_pcn AND IMEI = trim(p_imei) AND DT_DELETE IS NULL) THEN
        RAISE EXCEPTION 'Модуль с IMEI % уже существует на этом ПЦН', trim(p_imei);
    END IF;
    IF coalesce(v_num, 0) <= 0 THEN
        SELECT coalesce(max(NUM), 0) + 1 INTO v_num FROM tbl_MODUL WHERE PCN = p_pcn;
    ELSIF EXISTS (SELECT 1 FROM tbl_MODUL WHERE PCN = p_pcn AND NUM = v_num) THEN
        RAISE EXCEPTION 'Номер модуля % уже занят', v_num;
    END IF;
    INSERT INTO tbl_MODUL (PCN, NUM, IMEI) VALUES (p_pcn, v_num, trim(p_imei));
END $$;

CREATE FUNCTION sp_EDIT_MODUL(p_id int, p_imei varchar, p_num int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_pcn int;
BEGIN
    SELECT PCN INTO v_pcn FROM tbl_MODUL WHERE ID = p_id AND DT_DELETE IS NULL;
    IF NOT FOUND THEN
        RAISE EXCEPTION 'Модуль % не найден', p_id;
    END IF;
    IF coalesce(p_num, 0) <= 0 THEN
        RAISE EXCEPTION 'Номер модуля должен быть больше 0';
    END IF;
    IF EXISTS (SELECT 1 FROM tbl_MODUL WHERE PCN = v_pcn AND IMEI = trim(p_imei)
                                         AND DT_DELETE IS NULL AND ID <> p_id) THEN
        RAISE EXCEPTION 'Модуль с IMEI % уже существует на этом ПЦН', trim(p_imei);
    END IF;
    IF EXISTS (SELECT 1 FROM tbl_MODUL WHERE PCN = v_pcn AND NUM = p_num AND ID <> p_id) THEN
        RAISE EXCEPTION 'Номер модуля % уже занят', p_num;
    END IF;
    UPDATE tbl_MODUL SET IMEI = trim(p_imei), NUM = p_num WHERE ID = p_id;
END $$;

CREATE FUNCTION sp_DELETE_MODUL(p_id int)
RETURNS void LANGUAGE sql AS $$
    UPDATE tbl_MODUL SET DT_DELETE = localtimestamp, ONLINE = 0 WHERE ID = p_id AND DT_DELETE IS NULL;
    DELETE FROM tbl_SIM_ROTATE_BUSY WHERE MODUL = p_id;
$$;

-- events of one module (by station and module number) with ID above p_id
CREATE FUNCTION fn_get_modul_event_id_sh(p_pcn int, p_num int, p_id int)
RETURNS TABLE (N int, ID int, MODUL int, DT timestamp, EVENTCOD varchar, EVENTDEF varchar,
               EVENTTYPE varchar, SECTION int, ZONE int, CHANNEL varchar, EVENTTYPEID int, "user" int)
LANGUAGE sql STABLE AS $$
    SELECT (row_number() OVER (ORDER BY E.ID))::int, E.ID, E.MODUL, E.DT, E.EVENTCOD,
           coalesce(T.E_DISC, 'Событие ' || E.EVENTCOD)::varchar,
           coalesce(TY.NAME, '')::varchar,
           E.SECTION, E.ZONE,
           (CASE E.CHANNEL WHEN 0 THEN 'SIM1' WHEN 1 THEN 'SIM2' WHEN 3 THEN 'ETH' WHEN 4 THEN 'WiFi' END)::varchar,
           coalesce(T.EVENTTYPEID, 0), E."user"
      FROM tbl_MODUL M
      JOIN tbl_EVENT E ON E.MODUL = M.ID
      LEFT JOIN LATERAL (SELECT X.E_DISC, X.EVENTTYPEID FROM tbl_EVENT_TEMPLATE X
                          WHERE X.ACOD = E.EVENTCOD AND X.PCN IN (0, M.PCN)
                          ORDER BY X.PCN DESC LIMIT 1) T ON TRUE
      LEFT JOIN tbl_SPR_EVENTTYPE TY ON TY.ID = T.EVENTTYPEID
     WHERE M.PCN = p_pcn AND M.NUM = p_num AND M.DT_DELETE IS NULL AND E.ID > p_id
     ORDER BY E.ID
$$;

-- event codes of the station: its own templates override the common ones (PCN 0)
CREATE FUNCTION fn_get_event_template(p_pcn int)
RETURNS TABLE (ACOD varchar, E_DISC varchar)
LANGUAGE sql STABLE AS $$
    SELECT DISTINCT ON (T.ACOD) T.ACOD, T.E_DISC FROM tbl_EVENT_TEMPLATE T
     WHERE T.PCN IN (0, p_pcn) ORDER BY T.ACOD, T.PCN DESC
$$;

-- ---------------------------------------------------------------- cards, sections, zones
CREATE FUNCTION sp_ADD_CARD(p_num int, p_name varchar, p_address varchar, p_def varchar, p_pcn int,
                            p_modul int, p_workstation int, p_agreement int, p_flag int, p_org int)
RETURNS TABLE (CARDID int) LANGUAGE plpgsql AS $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tbl_MODUL WHERE ID = p_modul AND PCN = p_pcn AND DT_DELETE IS NULL) THEN
        RAISE EXCEPTION 'Модуль % не найден на ПЦН %', p_modul, p_pcn;
    END IF;
    IF EXISTS (SELECT 1 FROM tbl_CARD WHERE MODUL = p_modul) THEN
        RAISE EXCEPTION 'Карточка объекта для модуля % уже существует', p_modul;
    END IF;
    RETURN QUERY
    INSERT INTO tbl_CARD (NUM, NAME, ADDRESS, DEF, PCN, MODUL, WORKSTATION, AGREEMENT, FLAG, ORG)
    VALUES (p_num, coalesce(p_name, ''), coalesce(p_address, ''), p_def, p_pcn, p_modul,
            p_workstation, p_agreement, coalesce(p_flag, 1), p_org)
    RETURNING tbl_CARD.ID;
END $$;

CREATE FUNCTION sp_DELETE_CARD(p_cardid int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM tbl_CARD_RESP_OPT WHERE CARD_RESP IN (SELECT ID FROM tbl_CARD_RESP WHERE CARD = p_cardid);
    DELETE FROM tbl_CARD_RESP WHERE CARD = p_cardid;
    DELETE FROM tbl_ZONE WHERE CARD = p_cardid;
    DELETE FROM tbl_SECTION WHERE CARD = p_cardid;
    DELETE FROM tbl_CARD WHERE ID = p_cardid;
$$;

-- byte 0 of FLAG = user interface enabled (1) / disabled (0); other bytes kept
CREATE FUNCTION sp_SET_USER_INTERFACE(p_card int, p_ena int)
RETURNS void LANGUAGE sql AS $$
    UPDATE tbl_CARD SET FLAG = (FLAG & ~255) | (CASE WHEN p_ena <> 0 THEN 1 ELSE 0 END) WHERE ID = p_card;
$$;

CREATE FUNCTION sp_ADD_SECTION(p_card int, p_num int, p_name varchar, p_pwd varchar, p_state int,
                               p_dt_delete timestamp, p_def varchar, p_flag int)
RETURNS TABLE (ID int) LANGUAGE plpgsql AS $$
DECLARE v_id int;
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tbl_CARD C WHERE C.ID = p_card) THEN
        RAISE EXCEPTION 'Карточка объекта % не найдена', p_card;
    END IF;
    SELECT S.ID INTO v_id FROM tbl_SECTION S
     WHERE S.CARD = p_card AND S.NUM = p_num AND S.DT_DELETE IS NULL ORDER BY S.ID LIMIT 1;
    IF v_id IS NULL THEN
        INSERT INTO tbl_SECTION (CARD, NUM, NAME, PWD, STATE, DEF, FLAG, DT_DELETE)
        VALUES (p_card, p_num, coalesce(p_name, ''), p_pwd, p_state, p_def, p_flag, p_dt_delete)
        RETURNING tbl_SECTION.ID INTO v_id;
    END IF;
    RETURN QUERY SELECT v_id;
END $$;

CREATE FUNCTION sp_EDIT_SECTION(p_sectionid int, p_num int, p_name varchar, p_pwd varchar,
                                p_def varchar, p_flag int)
RETURNS void LANGUAGE sql AS $$
    UPDATE tbl_SECTION SET NUM = p_num, NAME = coalesce(p_name, ''), PWD = p_pwd, DEF = p_def, FLAG = p_flag
     WHERE ID = p_sectionid;
$$;

CREATE FUNCTION sp_DELETE_SECTION(p_sectionid int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM tbl_ZONE WHERE SECTION = p_sectionid;
    UPDATE tbl_SECTION SET DT_DELETE = localtimestamp WHERE ID = p_sectionid AND DT_DELETE IS NULL;
$$;

CREATE FUNCTION sp_ADD_ZONE(p_card int, p_section int, p_num int, p_type int, p_kind int, p_def varchar,
                            p_flag int, p_delayin int, p_delayout int)
RETURNS TABLE (ID int) LANGUAGE plpgsql AS $$
DECLARE v_id int;
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tbl_SECTION S WHERE S.ID = p_section AND S.CARD = p_card AND S.DT_DELETE IS NULL) THEN
        RAISE EXCEPTION 'Раздел % не найден в карточке %', p_section, p_card;
    END IF;
    INSERT INTO tbl_ZONE AS Z (CARD, SECTION, NUM, TYPE, KIND, DEF, FLAG, DELAYIN, DELAYOUT)
    VALUES (p_card, p_section, p_num, p_type, p_kind, coalesce(p_def, ''), p_flag, p_delayin, p_delayout)
    ON CONFLICT (SECTION, NUM) DO UPDATE SET TYPE = EXCLUDED.TYPE
    RETURNING Z.ID INTO v_id;
    RETURN QUERY SELECT v_id;
END $$;

CREATE FUNCTION sp_EDIT_ZONE(p_zoneid int, p_sectionid int, p_num int, p_type int, p_kind int,
                             p_def varchar, p_flag int, p_delayin int, p_delayout int)
RETURNS void LANGUAGE sql AS $$
    UPDATE tbl_ZONE SET NUM = p_num, TYPE = p_type, KIND = p_kind, DEF = coalesce(p_def, ''),
                        FLAG = p_flag, DELAYIN = p_delayin, DELAYOUT = p_delayout
     WHERE ID = p_zoneid;
$$;

-- removes the zone (its number on its card) from every section
CREATE FUNCTION sp_DELETE_ZONE(p_zoneid int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM tbl_ZONE Z USING tbl_ZONE K
     WHERE K.ID = p_zoneid AND Z.CARD = K.CARD AND Z.NUM = K.NUM;
$$;

-- removes the zone's number (taken from p_zoneid, in any section) from one section
CREATE FUNCTION sp_DELETE_ZONE_SECTION(p_zoneid int, p_sectionid int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM tbl_ZONE Z USING tbl_ZONE K
     WHERE K.ID = p_zoneid AND Z.CARD = K.CARD AND Z.NUM = K.NUM AND Z.SECTION = p_sectionid;
$$;

-- one row per zone of each live section; a section without zones gives one row with NULL zone
CREATE FUNCTION fn_check_zone_section(p_cardid int)
RETURNS TABLE (CARDID int, SNUM int, ZNUM int, ZONEID int, SECTIONID int)
LANGUAGE sql STABLE AS $$
    SELECT S.CARD, S.NUM, Z.NUM, Z.ID, S.ID
      FROM tbl_SECTION S
      LEFT JOIN tbl_ZONE Z ON Z.SECTION = S.ID
     WHERE S.CARD = p_cardid AND S.DT_DELETE IS NULL
     ORDER BY S.NUM, S.ID, Z.NUM
$$;

CREATE FUNCTION fn_get_zones(p_sectionid int)
RETURNS TABLE (ID int, NUM int, DEF varchar)
LANGUAGE sql STABLE AS $$
    SELECT Z.ID, Z.NUM, Z.DEF FROM tbl_ZONE Z WHERE Z.SECTION = p_sectionid ORDER BY Z.NUM
$$;

-- ---------------------------------------------------------------- contacts
CREATE FUNCTION sp_GET_RESP_BY_PARAM(SFLAG int, FLAG int, PCN int, PR_PH varchar)
RETURNS TABLE (ID int, FIO varchar, PREFIX varchar, PHONE varchar, ADDRESS varchar, P_PHONE varchar)
LANGUAGE sql STABLE AS $$
    -- SFLAG <> 0 with a non-empty PR_PH searches the phone number
    SELECT R.ID, R.FIO, R.PREFIX, R.PHONE, R.ADDRESS, (R.PREFIX || R.PHONE)::varchar
      FROM tbl_RESP R
     WHERE R.PCN = sp_GET_RESP_BY_PARAM.PCN AND R.FLAG = sp_GET_RESP_BY_PARAM.FLAG
       AND (sp_GET_RESP_BY_PARAM.SFLAG = 0 OR coalesce(sp_GET_RESP_BY_PARAM.PR_PH, '') = ''
            OR R.PREFIX || R.PHONE LIKE '%' || sp_GET_RESP_BY_PARAM.PR_PH || '%')
     ORDER BY R.FIO, R.ID
$$;

-- a duplicate phone in the station raises unique_violation (error 2601 at the client)
CREATE FUNCTION sp_ADD_RESP(p_fio varchar, p_phone varchar, p_address varchar, p_pcn int, p_flag int,
                            p_prefix varchar)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO tbl_RESP (PCN, FIO, PREFIX, PHONE, ADDRESS, FLAG)
    VALUES (p_pcn, trim(p_fio), coalesce(trim(p_prefix), ''), trim(p_phone), coalesce(p_address, ''), coalesce(p_flag, 0));
$$;

CREATE FUNCTION sp_EDIT_RESP(p_id int, p_fio varchar, p_phone varchar, p_address varchar, p_prefix varchar)
RETURNS void LANGUAGE sql AS $$
    UPDATE tbl_RESP SET FIO = trim(p_fio), PHONE = trim(p_phone), ADDRESS = coalesce(p_address, ''),
                        PREFIX = coalesce(trim(p_prefix), '')
     WHERE ID = p_id;
$$;

-- 0 = deleted; otherwise the number of a module whose card the contact is linked to
CREATE FUNCTION sp_DELETE_RESP_SH(p_id int)
RETURNS int LANGUAGE plpgsql AS $$
DECLARE v_num int;
BEGIN
    SELECT min(M.NUM) INTO v_num
      FROM tbl_CARD_RESP L JOIN tbl_CARD C ON C.ID = L.CARD JOIN tbl_MODUL M ON M.ID = C.MODUL
     WHERE L.RESP = p_id;
    IF v_num IS NOT NULL THEN
        RETURN greatest(v_num, 1);
    END IF;
    DELETE FROM tbl_RESP WHERE ID = p_id;
    RETURN 0;
END $$;

-- linking a contact twice to one card raises unique_violation (2601)
CREATE FUNCTION sp_ADD_CARD_RESP(p_cardid int, p_fioid int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_id int;
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tbl_CARD WHERE ID = p_cardid) THEN
        RAISE EXCEPTION 'Карточка объекта % не найдена', p_cardid;
    END IF;
    IF NOT EXISTS (SELECT 1 FROM tbl_RESP WHERE ID = p_fioid) THEN
        RAISE EXCEPTION 'Контактное лицо % не найдено', p_fioid;
    END IF;
    INSERT INTO tbl_CARD_RESP (CARD, RESP, NUM) VALUES (p_cardid, p_fioid, 0) RETURNING ID INTO v_id;
    INSERT INTO tbl_CARD_RESP_OPT (CARD_RESP, OPT, Z1, Z2, Z3, Z4, Z5, Z6, Z7, Z8)
    VALUES (v_id, 1, 0, 0, 0, 0, 0, 0, 0, 0), (v_id, 2, 0, 0, 0, 0, 0, 0, 0, 0);
END $$;

CREATE FUNCTION sp_EDIT_CARD_RESP(p_cfio int, p_num int)
RETURNS void LANGUAGE sql AS $$
    UPDATE tbl_CARD_RESP SET NUM = p_num WHERE ID = p_cfio;
$$;

CREATE FUNCTION sp_DELETE_CARD_RESP(p_cfioid int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM tbl_CARD_RESP_OPT WHERE CARD_RESP = p_cfioid;
    DELETE FROM tbl_CARD_RESP WHERE ID = p_cfioid;
$$;

-- RES 0 = saved; 1 = no such link; 2 = no free user number (1..32) on the card
CREATE FUNCTION sp_SET_USER_SECTION_OPT(p_cfio int, p_op int, p_s1 int, p_s2 int, p_s3 int, p_s4 int,
                                        p_s5 int, p_s6 int, p_s7 int, p_s8 int)
RETURNS TABLE (RES int) LANGUAGE plpgsql AS $$
DECLARE v_card int; v_num int;
BEGIN
    SELECT L.CARD, L.NUM INTO v_card, v_num FROM tbl_CARD_RESP L WHERE L.ID = p_cfio;
    IF NOT FOUND THEN
        RETURN QUERY SELECT 1; RETURN;
    END IF;
    IF v_num = 0 THEN   -- "номер будет создан автоматически"
        SELECT min(G.N) INTO v_num FROM generate_series(1, 32) G(N)
         WHERE NOT EXISTS (SELECT 1 FROM tbl_CARD_RESP L WHERE L.CARD = v_card AND L.NUM = G.N);
        IF v_num IS NULL THEN
            RETURN QUERY SELECT 2; RETURN;
        END IF;
        UPDATE tbl_CARD_RESP SET NUM = v_num WHERE ID = p_cfio;
    END IF;
    INSERT INTO tbl_CARD_RESP_OPT AS O (CARD_RESP, OPT, Z1, Z2, Z3, Z4, Z5, Z6, Z7, Z8)
    VALUES (p_cfio, p_op, p_s1, p_s2, p_s3, p_s4, p_s5, p_s6, p_s7, p_s8)
    ON CONFLICT (CARD_RESP, OPT) DO UPDATE
       SET Z1 = EXCLUDED.Z1, Z2 = EXCLUDED.Z2, Z3 = EXCLUDED.Z3, Z4 = EXCLUDED.Z4,
           Z5 = EXCLUDED.Z5, Z6 = EXCLUDED.Z6, Z7 = EXCLUDED.Z7, Z8 = EXCLUDED.Z8;
    RETURN QUERY SELECT 0;
END $$;

-- contacts linked to a card; p_num 0 = all, otherwise only that user number
CREATE FUNCTION fn_get_card_resp(p_cardid int, p_num int)
RETURNS TABLE (ID int, FIO varchar, PREFIX varchar, PHONE varchar, NUM int)
LANGUAGE sql STABLE AS $$
    SELECT L.ID, R.FIO, R.PREFIX, R.PHONE, L.NUM
      FROM tbl_CARD_RESP L JOIN tbl_RESP R ON R.ID = L.RESP
     WHERE L.CARD = p_cardid AND (p_num = 0 OR L.NUM = p_num)
     ORDER BY L.ID
$$;

-- partition access of a link: 1 access, 0 none, 2 = the card has no such partition
CREATE FUNCTION zr_section_access(p_value int, p_section int, p_sections int[])
RETURNS int LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN NOT coalesce(p_section = ANY (p_sections), false) THEN 2
                WHEN p_value = 1 THEN 1 ELSE 0 END
$$;

CREATE FUNCTION fn_get_card_resp_full2(p_link int)
RETURNS TABLE (ID int, Z1 int, Z2 int, Z3 int, Z4 int, Z5 int, Z6 int, Z7 int, Z8 int)
LANGUAGE sql STABLE AS $$
    SELECT O.OPT,
           zr_section_access(O.Z1, 1, A.NUMS), zr_section_access(O.Z2, 2, A.NUMS),
           zr_section_access(O.Z3, 3, A.NUMS), zr_section_access(O.Z4, 4, A.NUMS),
           zr_section_access(O.Z5, 5, A.NUMS), zr_section_access(O.Z6, 6, A.NUMS),
           zr_section_access(O.Z7, 7, A.NUMS), zr_section_access(O.Z8, 8, A.NUMS)
      FROM tbl_CARD_RESP L
      JOIN tbl_CARD_RESP_OPT O ON O.CARD_RESP = L.ID
      CROSS JOIN LATERAL (SELECT array_agg(S.NUM) AS NUMS FROM tbl_SECTION S
                           WHERE S.CARD = L.CARD AND S.DT_DELETE IS NULL) A
     WHERE L.ID = p_link
     ORDER BY O.OPT
$$;
