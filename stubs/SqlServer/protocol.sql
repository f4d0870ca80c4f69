-- protocol.sql: stand-in for the monitoring server and the GSM alarm modules it commands.
-- Plain tables answered at once: a command queued for an ONLINE module (tbl_MODUL.ONLINE = 1) is
-- answered inside the queuing function itself (the command is marked done, the answer packets are
-- written to tbl_IN_PACKET and the change is applied to the module's rows tbl_DEV_*), so the
-- client's first poll finds the result. A command for an offline module stays pending forever; one
-- for an unknown module is marked failed (-1).
-- Loaded after compat.sql, schema.sql and seed.sql; reads tbl_MODUL (ID, PCN, NUM, ADT, ONLINE).
-- Procedures are functions (see the shared contract); identifiers are written as the client
-- spells them, parameters are P_<name>, locals v_<name>.

-- ---------------------------------------------------------------------------------------------
-- Module types (reference data)
-- ---------------------------------------------------------------------------------------------

-- ADT = module type (tbl_MODUL.ADT); SECTIONCOUNT = partitions; PTYPE = module group
-- (1 Paradox, 2/3/4 key-based "proxy", other = ordinary).
CREATE TABLE tbl_SPR_ADT_ZONECONFIG (
    ADT          int PRIMARY KEY,
    SECTIONCOUNT int NOT NULL,
    PTYPE        int NOT NULL
);
INSERT INTO tbl_SPR_ADT_ZONECONFIG (ADT, SECTIONCOUNT, PTYPE) VALUES
    (1, 2, 1),   -- Paradox group (the client does not ask its count; 2 partitions in the module)
    (2, 4, 2);   -- key-based module, group 2

CREATE OR REPLACE FUNCTION fn_get_modul_type(P_ADT int) RETURNS TABLE (PTYPE int)
LANGUAGE sql STABLE AS $$
    SELECT z.PTYPE FROM tbl_SPR_ADT_ZONECONFIG z WHERE z.ADT = P_ADT
$$;

CREATE OR REPLACE FUNCTION f_get_modul_adt(P_ID int) RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT m.ADT FROM tbl_MODUL m WHERE m.ID = P_ID), 0)
$$;

-- ---------------------------------------------------------------------------------------------
-- The modules' own configuration and state (what a module would report)
-- -1 in a setting = not supported by the module: it is reported as -1 and writes leave it alone.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE tbl_DEV_CFG (
    MODUL int PRIMARY KEY,
    -- packet 11: device and siren settings
    ATZ int NOT NULL DEFAULT -1,                -- double zones
    PARALLEL int NOT NULL DEFAULT -1,
    INDELAY int NOT NULL DEFAULT -1,
    DISABLE_LOST_STAY int NOT NULL DEFAULT -1,
    ENABLE_SIREN_ALARM_BUTTON int NOT NULL DEFAULT -1,
    SIREN_ON_EXIT int NOT NULL DEFAULT -1,
    SIREN_ON_ENTRY int NOT NULL DEFAULT -1,
    SIREN_ALARM_TIME int NOT NULL DEFAULT -1,   -- seconds
    SIREN_ALARM_TIME_OFF int NOT NULL DEFAULT -1,
    SIREN_ALARM_TIME_ON int NOT NULL DEFAULT -1,
    -- packet 17: user-interface flag (0 enabled, 1 disabled, -1 none) and GSM signal (CSQ 0-31)
    USERINTERFACE_OFF int NOT NULL DEFAULT 0,
    CSQ int NOT NULL DEFAULT 20,
    -- packet 19: SIM (MAIN_SIM 0 = SIM1, 1 = SIM2; the others 0/1, -1 = channel absent)
    MAIN_SIM int NOT NULL DEFAULT 0,
    SMS_SIM1 int NOT NULL DEFAULT 1,
    SMS_SIM2 int NOT NULL DEFAULT 0,
    ETH int NOT NULL DEFAULT -1,
    -- packet 25: radio repeater (MAJ_VER -1 = none); FREQ = frequency letter (16+ = Axem)
    CONN_LOST int NOT NULL DEFAULT 0,
    FREQ int NOT NULL DEFAULT 0,
    MAJ_VER int NOT NULL DEFAULT -1,
    MIN_VER int NOT NULL DEFAULT 0,
    NET_NUM int NOT NULL DEFAULT 0
);

-- packet 11 (settings, as written by the client) and packet 17 (ZONE_STATE, ZONE_LOST).
-- ZONE_TYPE is the module's raw type: Paradox 0 off / 1 24-hour; other modules 0 variable /
-- 1 24-hour, and a zone in no partition is off.
CREATE TABLE tbl_DEV_ZONE (
    MODUL int NOT NULL,
    ZONENUM int NOT NULL,
    ZONE_TYPE int NOT NULL DEFAULT 0,
    RESTORETIMEOUT int NOT NULL DEFAULT 10,
    ENTRYTIMEOUT int NOT NULL DEFAULT 0,
    EXITTIMEOUT int NOT NULL DEFAULT 0,
    BYPASS int NOT NULL DEFAULT 0,
    ENTRANCE int NOT NULL DEFAULT 0,
    MON int NOT NULL DEFAULT -1,
    SECTION_1 int NOT NULL DEFAULT 0,
    SECTION_2 int NOT NULL DEFAULT 0,
    SECTION_3 int NOT NULL DEFAULT 0,
    SECTION_4 int NOT NULL DEFAULT 0,
    SECTION_5 int NOT NULL DEFAULT 0,
    SECTION_6 int NOT NULL DEFAULT 0,
    SECTION_7 int NOT NULL DEFAULT 0,
    SECTION_8 int NOT NULL DEFAULT 0,
    RTR int NOT NULL DEFAULT 0,
    SENSORID int NOT NULL DEFAULT 0,            -- above 0 = wireless sensor
    CONPARAM int NOT NULL DEFAULT 1,            -- 1..7
    ZONE_STATE int NOT NULL DEFAULT 0,          -- 0 normal, 1 violated (alarm)
    ZONE_LOST int NOT NULL DEFAULT 0,           -- 1 wireless sensor lost
    PRIMARY KEY (MODUL, ZONENUM)
);

-- packet 21: users. PWD is the raw value the client writes: -1 = empty slot; ordinary modules an
-- Int32 of the 4 ASCII digits (first digit in the highest byte); key-based modules the Int64 of
-- the 16-hex-digit iButton ROM code.
CREATE TABLE tbl_DEV_USER (
    MODUL int NOT NULL,
    USERNUM int NOT NULL,
    PWD bigint NOT NULL DEFAULT -1,
    SECTION_1 int NOT NULL DEFAULT 0,
    SECTION_2 int NOT NULL DEFAULT 0,
    SECTION_3 int NOT NULL DEFAULT 0,
    SECTION_4 int NOT NULL DEFAULT 0,
    SECTION_5 int NOT NULL DEFAULT 0,
    SECTION_6 int NOT NULL DEFAULT 0,
    SECTION_7 int NOT NULL DEFAULT 0,
    SECTION_8 int NOT NULL DEFAULT 0,
    DURESS int NOT NULL DEFAULT 0,
    FORCE_STAY int NOT NULL DEFAULT 0,
    KEYFOB_SA int NOT NULL DEFAULT 0,
    KEYFOB_ALARM int NOT NULL DEFAULT 0,
    PRIMARY KEY (MODUL, USERNUM)
);

-- packet 17: partitions, STATE 0 disarmed / 1 armed
CREATE TABLE tbl_DEV_SECTION (
    MODUL int NOT NULL,
    SNUM int NOT NULL,
    STATE int NOT NULL DEFAULT 0,
    PRIMARY KEY (MODUL, SNUM)
);

-- Zones with the type as the client sees it (ZONETYPE 0 = off) and the module group.
CREATE VIEW vw_DEV_ZONE AS
SELECT z.*,
       CASE WHEN t.PTYPE = 1 THEN z.ZONE_TYPE
            WHEN 1 IN (z.SECTION_1, z.SECTION_2, z.SECTION_3, z.SECTION_4,
                       z.SECTION_5, z.SECTION_6, z.SECTION_7, z.SECTION_8) THEN z.ZONE_TYPE + 1
            ELSE 0 END AS ZONETYPE,
       ARRAY[z.SECTION_1, z.SECTION_2, z.SECTION_3, z.SECTION_4,
             z.SECTION_5, z.SECTION_6, z.SECTION_7, z.SECTION_8] AS SECTIONS
FROM tbl_DEV_ZONE z
LEFT JOIN tbl_MODUL m ON m.ID = z.MODUL
LEFT JOIN tbl_SPR_ADT_ZONECONFIG t ON t.ADT = m.ADT;

-- Gives a module that has none the rows of a blank device: its type's partitions, 32 zones
-- (all off), 32 empty user slots.
CREATE OR REPLACE FUNCTION pr_dev_init(P_MODUL int) RETURNS void
LANGUAGE plpgsql AS $$
DECLARE v_sections int;
BEGIN
    SELECT greatest(coalesce(max(z.SECTIONCOUNT), 1), 1) INTO v_sections
    FROM tbl_MODUL m JOIN tbl_SPR_ADT_ZONECONFIG z ON z.ADT = m.ADT WHERE m.ID = P_MODUL;
    INSERT INTO tbl_DEV_CFG (MODUL) VALUES (P_MODUL) ON CONFLICT DO NOTHING;
    INSERT INTO tbl_DEV_SECTION (MODUL, SNUM)
        SELECT P_MODUL, n FROM generate_series(1, least(v_sections, 8)) n ON CONFLICT DO NOTHING;
    INSERT INTO tbl_DEV_ZONE (MODUL, ZONENUM)
        SELECT P_MODUL, n FROM generate_series(1, 32) n ON CONFLICT DO NOTHING;
    INSERT INTO tbl_DEV_USER (MODUL, USERNUM)
        SELECT P_MODUL, n FROM generate_series(1, 32) n ON CONFLICT DO NOTHING;
END $$;

CREATE OR REPLACE FUNCTION fn_get_max_zone(P_MODULID int) RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT count(*)::int FROM tbl_DEV_ZONE WHERE MODUL = P_MODULID
$$;

-- ---------------------------------------------------------------------------------------------
-- Command queue
-- ---------------------------------------------------------------------------------------------

-- Commands. RESULT: 0 pending, 1 done, -1 failed. INMAXID = fn_get_in_maxid() when queued.
CREATE TABLE tbl_CMD (
    ID serial PRIMARY KEY,
    MODUL int NOT NULL,
    SID varchar(64),
    CMD varchar(20) NOT NULL,    -- RESET, QUERY_ALL, USERINTERFACE, MAINSIM, ZONES, USERS
    INMAXID int NOT NULL,
    RESULT int NOT NULL DEFAULT 0,
    DT timestamp NOT NULL DEFAULT localtimestamp,
    DONEDT timestamp
);

-- Rows staged by sp_INSERT_CMD_PACKET until a sp_SET_CMD_PACKET_* takes them.
CREATE TABLE tbl_CMD_PACKET (
    ID serial PRIMARY KEY,
    SID varchar(64),
    MODUL int NOT NULL,
    PACKET int NOT NULL,
    NEWPACKET int NOT NULL,
    FIELDNAME varchar(40) NOT NULL,
    SUBNAME varchar(40) NOT NULL DEFAULT '',
    VAL bigint,
    DT timestamp NOT NULL DEFAULT localtimestamp
);

-- Incoming messages (answer packets from the modules). PT = packet type; CMD = the command answered.
CREATE TABLE tbl_IN_PACKET (
    ID serial PRIMARY KEY,
    MODUL int NOT NULL,
    PT int NOT NULL,
    CMD int,
    DT timestamp NOT NULL DEFAULT localtimestamp
);

-- Arm/disarm tasks (sp_REMOTE_GSM_M) and their results (ERR_CODE -1 = not finished).
CREATE TABLE tbl_REMOTE_TASK (
    ID serial PRIMARY KEY,
    MODUL int NOT NULL,
    SNUM int NOT NULL,
    OP int NOT NULL,
    AZONES int NOT NULL,
    EVENT varchar(8) NOT NULL DEFAULT '',
    DEF varchar(200) NOT NULL DEFAULT '',
    ERR_CODE int NOT NULL DEFAULT -1,
    DONE int NOT NULL DEFAULT 0,
    DT timestamp NOT NULL DEFAULT localtimestamp
);

CREATE OR REPLACE FUNCTION fn_get_in_maxid() RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT coalesce(max(ID), 0) FROM tbl_IN_PACKET
$$;

CREATE OR REPLACE FUNCTION pr_online(P_MODUL int) RETURNS boolean
LANGUAGE sql STABLE AS $$
    SELECT EXISTS (SELECT 1 FROM tbl_MODUL WHERE ID = P_MODUL AND ONLINE = 1)
$$;

-- Queues a command; a module that does not exist fails it at once.
CREATE OR REPLACE FUNCTION pr_new_cmd(P_MODUL int, P_SID varchar, P_CMD varchar) RETURNS int
LANGUAGE plpgsql AS $$
DECLARE v_id int;
BEGIN
    INSERT INTO tbl_CMD (MODUL, SID, CMD, INMAXID, RESULT)
    VALUES (P_MODUL, P_SID, P_CMD, fn_get_in_maxid(),
            CASE WHEN EXISTS (SELECT 1 FROM tbl_MODUL WHERE ID = P_MODUL) THEN 0 ELSE -1 END)
    RETURNING ID INTO v_id;
    RETURN v_id;
END $$;

CREATE OR REPLACE FUNCTION pr_done(P_CMD int) RETURNS void
LANGUAGE sql AS $$
    UPDATE tbl_CMD SET RESULT = 1, DONEDT = localtimestamp WHERE ID = P_CMD
$$;

-- Writes one answer packet of the command's module.
CREATE OR REPLACE FUNCTION pr_answer(P_CMD int, P_PT int) RETURNS int
LANGUAGE sql AS $$
    INSERT INTO tbl_IN_PACKET (MODUL, PT, CMD)
    SELECT MODUL, P_PT, ID FROM tbl_CMD WHERE ID = P_CMD
    RETURNING ID
$$;

-- A written value, unless the module does not support the setting (-1) or nothing was written.
CREATE OR REPLACE FUNCTION pr_keep(P_OLD int, P_NEW bigint) RETURNS int
LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN P_OLD = -1 OR P_NEW IS NULL THEN P_OLD ELSE P_NEW::int END
$$;

-- Command status (reset, user interface, SIM, zone and user writes): 1 done, 0 pending, -1 failed.
CREATE OR REPLACE FUNCTION fn_get_query_result_1(P_MAXID int) RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT RESULT FROM tbl_CMD WHERE ID = P_MAXID), -1)
$$;

-- Status of a configuration read request of this window.
CREATE OR REPLACE FUNCTION fn_get_query_result(P_SID varchar, P_MAXID int) RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT RESULT FROM tbl_CMD WHERE ID = P_MAXID AND SID = P_SID), -1)
$$;

-- The latest answer of type PT from the module newer than IN (P_MAXID); 0 = none yet.
CREATE OR REPLACE FUNCTION fn_get_query_answer(P_MODUL int, P_MAXID int, P_PT int) RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT coalesce(max(ID), 0) FROM tbl_IN_PACKET
    WHERE MODUL = P_MODUL AND ID > P_MAXID AND PT = P_PT
$$;

-- The same for either of two types, preferring the read type (the SIM answer, PT 19 / 18).
CREATE OR REPLACE FUNCTION fn_get_query_answer_1(P_MODUL int, P_MAXID int, P_PTREAD int, P_PTWRITE int)
RETURNS int LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT ID FROM tbl_IN_PACKET
                     WHERE MODUL = P_MODUL AND ID > P_MAXID AND PT IN (P_PTREAD, P_PTWRITE)
                     ORDER BY (PT = P_PTREAD) DESC, ID DESC LIMIT 1), 0)
$$;

-- ---------------------------------------------------------------------------------------------
-- Commands
-- ---------------------------------------------------------------------------------------------

CREATE OR REPLACE FUNCTION sp_MODUL_RESET(P_MODUL int) RETURNS int
LANGUAGE plpgsql AS $$
DECLARE v_cmd int;
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tbl_MODUL WHERE ID = P_MODUL) THEN
        RETURN 0;
    END IF;
    v_cmd := pr_new_cmd(P_MODUL, NULL, 'RESET');
    IF pr_online(P_MODUL) THEN
        PERFORM pr_done(v_cmd);          -- the module confirms and restarts
    END IF;
    RETURN v_cmd;
END $$;

-- Read the whole configuration: the answer packets 11, 21, 17, 19, 25 arrive at once.
-- MAXID = the IN marker the answers are newer than (for fn_get_full_answer);
-- QMAXID = the request's command id (for fn_get_query_result).
CREATE OR REPLACE FUNCTION sp_QUERY_ALL_PACKETS(P_MODUL int, P_SID varchar)
RETURNS TABLE (MAXID int, QMAXID int)
LANGUAGE plpgsql AS $$
DECLARE v_cmd int; v_in int;
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tbl_MODUL WHERE ID = P_MODUL) THEN
        RETURN QUERY SELECT -1, -1;
        RETURN;
    END IF;
    v_in := fn_get_in_maxid();
    v_cmd := pr_new_cmd(P_MODUL, P_SID, 'QUERY_ALL');
    IF pr_online(P_MODUL) THEN
        PERFORM pr_dev_init(P_MODUL);
        PERFORM pr_answer(v_cmd, pt) FROM unnest(ARRAY[11, 21, 17, 19, 25]) pt;
        PERFORM pr_done(v_cmd);
    END IF;
    RETURN QUERY SELECT v_in, v_cmd;
END $$;

-- The answer packets expected for a read request: ID > 0 arrived, 0 not yet.
CREATE OR REPLACE FUNCTION fn_get_full_answer(P_MODUL int, P_MAXID int)
RETURNS TABLE (ID int, PT int)
LANGUAGE sql STABLE AS $$
    SELECT coalesce(a.ID, 0), e.PT
    FROM unnest(ARRAY[11, 21, 17, 19, 25]) WITH ORDINALITY e(PT, N)
    LEFT JOIN tbl_IN_PACKET a
           ON a.PT = e.PT
          AND a.CMD = (SELECT max(c.ID) FROM tbl_CMD c
                       WHERE c.MODUL = P_MODUL AND c.CMD = 'QUERY_ALL' AND c.INMAXID = P_MAXID)
    ORDER BY e.N
$$;

-- @USRINT 1 = switch the user interface off, 0 = on. Answer: packet 16.
CREATE OR REPLACE FUNCTION sp_SET_CMD_USERINTERFACE_OFF(P_MODUL int, P_USRINT int) RETURNS int
LANGUAGE plpgsql AS $$
DECLARE v_cmd int;
BEGIN
    v_cmd := pr_new_cmd(P_MODUL, NULL, 'USERINTERFACE');
    IF pr_online(P_MODUL) THEN
        UPDATE tbl_DEV_CFG SET USERINTERFACE_OFF = pr_keep(USERINTERFACE_OFF, CASE WHEN P_USRINT > 0 THEN 1 ELSE 0 END)
        WHERE MODUL = P_MODUL;
        PERFORM pr_answer(v_cmd, 16);
        PERFORM pr_done(v_cmd);
    END IF;
    RETURN v_cmd;
END $$;

-- SIM settings; -1 = leave as it is. Answer: packet 19 with the new settings.
CREATE OR REPLACE FUNCTION sp_SET_CMD_MAINSIM(P_MODUL int, P_MAINSIM int, P_SMS_SIM1 int, P_SMS_SIM2 int, P_ETH int)
RETURNS int LANGUAGE plpgsql AS $$
DECLARE v_cmd int;
BEGIN
    v_cmd := pr_new_cmd(P_MODUL, NULL, 'MAINSIM');
    IF pr_online(P_MODUL) THEN
        UPDATE tbl_DEV_CFG SET
            MAIN_SIM = pr_keep(MAIN_SIM, CASE WHEN P_MAINSIM = -1 THEN NULL WHEN P_MAINSIM = 0 THEN 0 ELSE 1 END),
            SMS_SIM1 = pr_keep(SMS_SIM1, CASE WHEN P_SMS_SIM1 = -1 THEN NULL WHEN P_SMS_SIM1 = 0 THEN 0 ELSE 1 END),
            SMS_SIM2 = pr_keep(SMS_SIM2, CASE WHEN P_SMS_SIM2 = -1 THEN NULL WHEN P_SMS_SIM2 = 0 THEN 0 ELSE 1 END),
            ETH      = pr_keep(ETH,      CASE WHEN P_ETH = -1 THEN NULL WHEN P_ETH = 0 THEN 0 ELSE 1 END)
        WHERE MODUL = P_MODUL;
        PERFORM pr_answer(v_cmd, 19);
        PERFORM pr_done(v_cmd);
    END IF;
    RETURN v_cmd;
END $$;

-- Stages one field of a configuration write (PACKET 11 / NEWPACKET 7 zones, 21 / 20 users).
-- @VAL arrives as int (Int) or bigint (sql_variant holding a key).
CREATE OR REPLACE FUNCTION sp_INSERT_CMD_PACKET(P_SID varchar, P_MODUL int, P_PACKET int, P_NEWPACKET int,
                                                P_FIELDNAME varchar, P_SUBNAME varchar, P_VAL bigint)
RETURNS int LANGUAGE sql AS $$
    INSERT INTO tbl_CMD_PACKET (SID, MODUL, PACKET, NEWPACKET, FIELDNAME, SUBNAME, VAL)
    VALUES (P_SID, P_MODUL, P_PACKET, P_NEWPACKET, P_FIELDNAME, coalesce(P_SUBNAME, ''), P_VAL)
    RETURNING ID
$$;

CREATE OR REPLACE FUNCTION sp_DEL_CMD_PACKET(P_MINID int, P_MAXID int, P_SID varchar, P_MODUL int, P_PACKET int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM tbl_CMD_PACKET
    WHERE ID BETWEEN P_MINID AND P_MAXID AND SID = P_SID AND MODUL = P_MODUL AND NEWPACKET = P_PACKET
$$;

-- Zone write: applies the staged rows (IDs MINID..MAXID) to the module at once. Answer: packet 6.
CREATE OR REPLACE FUNCTION sp_SET_CMD_PACKET_07(P_MINID int, P_MAXID int, P_SID varchar, P_MODUL int)
RETURNS int LANGUAGE plpgsql AS $$
DECLARE v_cmd int;
BEGIN
    v_cmd := pr_new_cmd(P_MODUL, P_SID, 'ZONES');
    IF NOT pr_online(P_MODUL) THEN
        RETURN v_cmd;
    END IF;

    UPDATE tbl_DEV_CFG c SET
        ATZ = pr_keep(c.ATZ, p.ATZON),
        PARALLEL = pr_keep(c.PARALLEL, p.PARALLEL),
        INDELAY = pr_keep(c.INDELAY, p.INDELAY),
        DISABLE_LOST_STAY = pr_keep(c.DISABLE_LOST_STAY, p.DISABLE_LOST_STAY),
        ENABLE_SIREN_ALARM_BUTTON = pr_keep(c.ENABLE_SIREN_ALARM_BUTTON, p.ENABLE_SIREN_ALARM_BUTTON),
        SIREN_ON_EXIT = pr_keep(c.SIREN_ON_EXIT, p.SIREN_ON_EXIT),
        SIREN_ON_ENTRY = pr_keep(c.SIREN_ON_ENTRY, p.SIREN_ON_ENTRY),
        SIREN_ALARM_TIME = pr_keep(c.SIREN_ALARM_TIME, p.SIREN_ALARM_TIME),
        SIREN_ALARM_TIME_OFF = pr_keep(c.SIREN_ALARM_TIME_OFF, p.SIREN_ALARM_TIME_OFF),
        SIREN_ALARM_TIME_ON = pr_keep(c.SIREN_ALARM_TIME_ON, p.SIREN_ALARM_TIME_ON)
    FROM (SELECT max(VAL) FILTER (WHERE FIELDNAME = 'ATZON') AS ATZON,
                 max(VAL) FILTER (WHERE FIELDNAME = 'PARALLEL') AS PARALLEL,
                 max(VAL) FILTER (WHERE FIELDNAME = 'DEVICE_CONFIG' AND SUBNAME = 'INDELAY') AS INDELAY,
                 max(VAL) FILTER (WHERE FIELDNAME = 'DEVICE_CONFIG' AND SUBNAME = 'DISABLE_LOST_STAY') AS DISABLE_LOST_STAY,
                 max(VAL) FILTER (WHERE FIELDNAME = 'ENABLE_SIREN_ALARM_BUTTON') AS ENABLE_SIREN_ALARM_BUTTON,
                 max(VAL) FILTER (WHERE FIELDNAME = 'SHORT_SIREN' AND SUBNAME = 'SIREN_ON_EXIT') AS SIREN_ON_EXIT,
                 max(VAL) FILTER (WHERE FIELDNAME = 'SHORT_SIREN' AND SUBNAME = 'SIREN_ON_ENTRY') AS SIREN_ON_ENTRY,
                 max(VAL) FILTER (WHERE FIELDNAME = 'SIREN_ALARM_TIME') AS SIREN_ALARM_TIME,
                 max(VAL) FILTER (WHERE FIELDNAME = 'SIREN_ALARM_TIME_OFF') AS SIREN_ALARM_TIME_OFF,
                 max(VAL) FILTER (WHERE FIELDNAME = 'SIREN_ALARM_TIME_ON') AS SIREN_ALARM_TIME_ON
          FROM tbl_CMD_PACKET
          WHERE ID BETWEEN P_MINID AND P_MAXID AND SID = P_SID AND MODUL = P_MODUL AND NEWPACKET = 7) p
    WHERE c.MODUL = P_MODUL;

    UPDATE tbl_DEV_ZONE z SET
        ZONE_TYPE = pr_keep(z.ZONE_TYPE, p.ZONE_TYPE),
        RESTORETIMEOUT = pr_keep(z.RESTORETIMEOUT, p.RESTORETIMEOUT),
        ENTRYTIMEOUT = pr_keep(z.ENTRYTIMEOUT, p.ENTRYTIMEOUT),
        EXITTIMEOUT = pr_keep(z.EXITTIMEOUT, p.EXITTIMEOUT),
        BYPASS = pr_keep(z.BYPASS, p.BYPASS),
        ENTRANCE = pr_keep(z.ENTRANCE, p.ENTRANCE),
        SECTION_1 = pr_keep(z.SECTION_1, p.SECTION_1),
        SECTION_2 = pr_keep(z.SECTION_2, p.SECTION_2),
        SECTION_3 = pr_keep(z.SECTION_3, p.SECTION_3),
        SECTION_4 = pr_keep(z.SECTION_4, p.SECTION_4),
        SECTION_5 = pr_keep(z.SECTION_5, p.SECTION_5),
        SECTION_6 = pr_keep(z.SECTION_6, p.SECTION_6),
        SECTION_7 = pr_keep(z.SECTION_7, p.SECTION_7),
        SECTION_8 = pr_keep(z.SECTION_8, p.SECTION_8),
        RTR = pr_keep(z.RTR, p.RTR),
        SENSORID = pr_keep(z.SENSORID, p.SENSORID),
        CONPARAM = pr_keep(z.CONPARAM, p.CONPARAM)
    FROM (SELECT substr(FIELDNAME, 6)::int AS ZONENUM,
                 max(VAL) FILTER (WHERE SUBNAME = 'ZONE_TYPE') AS ZONE_TYPE,
                 max(VAL) FILTER (WHERE SUBNAME = 'RESTORETIMEOUT') AS RESTORETIMEOUT,
                 max(VAL) FILTER (WHERE SUBNAME = 'ENTRYTIMEOUT') AS ENTRYTIMEOUT,
                 max(VAL) FILTER (WHERE SUBNAME = 'EXITTIMEOUT') AS EXITTIMEOUT,
                 max(VAL) FILTER (WHERE SUBNAME = 'BYPASS') AS BYPASS,
                 max(VAL) FILTER (WHERE SUBNAME = 'ENTRANCE') AS ENTRANCE,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_1') AS SECTION_1,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_2') AS SECTION_2,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_3') AS SECTION_3,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_4') AS SECTION_4,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_5') AS SECTION_5,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_6') AS SECTION_6,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_7') AS SECTION_7,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_8') AS SECTION_8,
                 max(VAL) FILTER (WHERE SUBNAME = 'RTR') AS RTR,
                 max(VAL) FILTER (WHERE SUBNAME = 'SENSORID') AS SENSORID,
                 max(VAL) FILTER (WHERE SUBNAME = 'CONPARAM') AS CONPARAM
          FROM tbl_CMD_PACKET
          WHERE ID BETWEEN P_MINID AND P_MAXID AND SID = P_SID AND MODUL = P_MODUL AND NEWPACKET = 7
            AND FIELDNAME ~ '^ZONE_[0-9]+$'
          GROUP BY 1) p
    WHERE z.MODUL = P_MODUL AND z.ZONENUM = p.ZONENUM;

    PERFORM pr_answer(v_cmd, 6);
    PERFORM pr_done(v_cmd);
    RETURN v_cmd;
END $$;

-- User write: applies the staged USER_n rows (IDs MINID..MAXID) at once. Answer: packet 6.
CREATE OR REPLACE FUNCTION sp_SET_CMD_PACKET_USERS(P_MINID int, P_MAXID int, P_SID varchar, P_MODUL int)
RETURNS int LANGUAGE plpgsql AS $$
DECLARE v_cmd int;
BEGIN
    v_cmd := pr_new_cmd(P_MODUL, P_SID, 'USERS');
    IF NOT pr_online(P_MODUL) THEN
        RETURN v_cmd;
    END IF;

    UPDATE tbl_DEV_USER u SET
        PWD = coalesce(p.PWD, u.PWD),
        SECTION_1 = pr_keep(u.SECTION_1, p.SECTION_1),
        SECTION_2 = pr_keep(u.SECTION_2, p.SECTION_2),
        SECTION_3 = pr_keep(u.SECTION_3, p.SECTION_3),
        SECTION_4 = pr_keep(u.SECTION_4, p.SECTION_4),
        SECTION_5 = pr_keep(u.SECTION_5, p.SECTION_5),
        SECTION_6 = pr_keep(u.SECTION_6, p.SECTION_6),
        SECTION_7 = pr_keep(u.SECTION_7, p.SECTION_7),
        SECTION_8 = pr_keep(u.SECTION_8, p.SECTION_8),
        DURESS = pr_keep(u.DURESS, p.DURESS),
        FORCE_STAY = pr_keep(u.FORCE_STAY, p.FORCE_STAY),
        KEYFOB_SA = pr_keep(u.KEYFOB_SA, p.KEYFOB_SA),
        KEYFOB_ALARM = pr_keep(u.KEYFOB_ALARM, p.KEYFOB_ALARM)
    FROM (SELECT substr(FIELDNAME, 6)::int AS USERNUM,
                 (array_agg(VAL ORDER BY ID DESC) FILTER (WHERE SUBNAME = 'PWD'))[1] AS PWD,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_1') AS SECTION_1,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_2') AS SECTION_2,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_3') AS SECTION_3,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_4') AS SECTION_4,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_5') AS SECTION_5,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_6') AS SECTION_6,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_7') AS SECTION_7,
                 max(VAL) FILTER (WHERE SUBNAME = 'SECTION_8') AS SECTION_8,
                 max(VAL) FILTER (WHERE SUBNAME = 'DURESS') AS DURESS,
                 max(VAL) FILTER (WHERE SUBNAME = 'FORCE_STAY') AS FORCE_STAY,
                 max(VAL) FILTER (WHERE SUBNAME = 'KEYFOB_SA') AS KEYFOB_SA,
                 max(VAL) FILTER (WHERE SUBNAME = 'KEYFOB_ALARM') AS KEYFOB_ALARM
          FROM tbl_CMD_PACKET
          WHERE ID BETWEEN P_MINID AND P_MAXID AND SID = P_SID AND MODUL = P_MODUL AND NEWPACKET = 20
            AND FIELDNAME ~ '^USER_[0-9]+$'
          GROUP BY 1) p
    WHERE u.MODUL = P_MODUL AND u.USERNUM = p.USERNUM;

    PERFORM pr_answer(v_cmd, 6);
    PERFORM pr_done(v_cmd);
    RETURN v_cmd;
END $$;

-- ---------------------------------------------------------------------------------------------
-- Arm / disarm a partition (by module number and station)
-- @OP = the partition's current state: 0 -> arm, 1 -> disarm. @AZONES 1 = arm with violated zones.
-- RES: 0 queued, 1 no module, 2 module offline, 5 no such partition.
-- ---------------------------------------------------------------------------------------------

CREATE OR REPLACE FUNCTION sp_REMOTE_GSM_M(P_MODUL_NUM int, P_PCN int, P_SNUM int, P_OP int, P_AZONES int)
RETURNS TABLE (TASKID int, RES int)
LANGUAGE plpgsql AS $$
DECLARE
    v_modul int; v_online int; v_state int; v_zones text; v_first int;
    v_event text; v_def text; v_err int; v_done int; v_task int;
BEGIN
    SELECT m.ID, m.ONLINE INTO v_modul, v_online
    FROM tbl_MODUL m WHERE m.PCN = P_PCN AND m.NUM = P_MODUL_NUM ORDER BY m.ID LIMIT 1;
    IF v_modul IS NULL THEN
        RETURN QUERY SELECT 0, 1; RETURN;
    END IF;
    IF coalesce(v_online, 0) <> 1 THEN
        RETURN QUERY SELECT 0, 2; RETURN;
    END IF;
    SELECT s.STATE INTO v_state FROM tbl_DEV_SECTION s WHERE s.MODUL = v_modul AND s.SNUM = P_SNUM;
    IF v_state IS NULL THEN
        RETURN QUERY SELECT 0, 5; RETURN;
    END IF;

    IF P_OP = 0 THEN
        SELECT string_agg(z.ZONENUM::text, ', ' ORDER BY z.ZONENUM), min(z.ZONENUM)
        INTO v_zones, v_first
        FROM vw_DEV_ZONE z
        WHERE z.MODUL = v_modul AND z.ZONETYPE > 0 AND z.SECTIONS[P_SNUM] = 1 AND z.ZONE_STATE = 1;

        IF v_state = 1 THEN
            v_event := 'R772'; v_done := 2; v_err := 0;
            v_def := format('Раздел №%s уже на охране', P_SNUM);
        ELSIF v_zones IS NOT NULL AND coalesce(P_AZONES, 0) = 0 THEN
            v_event := 'R773'; v_done := 2; v_err := v_first;
            v_def := format('Раздел №%s: нарушены зоны %s', P_SNUM, v_zones);
        ELSE
            UPDATE tbl_DEV_SECTION SET STATE = 1 WHERE MODUL = v_modul AND SNUM = P_SNUM;
            v_event := 'R401'; v_done := 1; v_err := 0;
            v_def := format('Раздел №%s поставлен на охрану', P_SNUM)
                     || CASE WHEN v_zones IS NULL THEN '' ELSE format(' (в обходе зоны %s)', v_zones) END;
        END IF;
    ELSE
        UPDATE tbl_DEV_SECTION SET STATE = 0 WHERE MODUL = v_modul AND SNUM = P_SNUM;
        v_event := 'E401'; v_done := 1; v_err := 0;
        v_def := format('Раздел №%s снят с охраны', P_SNUM);
    END IF;

    INSERT INTO tbl_REMOTE_TASK (MODUL, SNUM, OP, AZONES, EVENT, DEF, ERR_CODE, DONE)
    VALUES (v_modul, P_SNUM, P_OP, coalesce(P_AZONES, 0), v_event, v_def, v_err, v_done)
    RETURNING ID INTO v_task;
    RETURN QUERY SELECT v_task, 0;
END $$;

CREATE OR REPLACE FUNCTION sp_GET_REMOTE_RESULT(P_TASKID int)
RETURNS TABLE (EVENT varchar, DEF varchar, ERR_CODE int, DONE int)
LANGUAGE sql STABLE AS $$
    SELECT t.EVENT, t.DEF, t.ERR_CODE, t.DONE FROM tbl_REMOTE_TASK t WHERE t.ID = P_TASKID
$$;

-- ---------------------------------------------------------------------------------------------
-- Decoders: (@MODUL, @ID = an answer message of that module). They report the module's rows.
-- ---------------------------------------------------------------------------------------------

CREATE OR REPLACE FUNCTION pr_is_answer(P_MODUL int, P_ID int) RETURNS boolean
LANGUAGE sql STABLE AS $$
    SELECT EXISTS (SELECT 1 FROM tbl_IN_PACKET WHERE ID = P_ID AND MODUL = P_MODUL)
$$;

-- packet 11, read by ordinal: 0 ATZ, 1 PARALLEL, 2 INDELAY, 3 DISABLE_LOST_STAY,
-- 4 ENABLE_SIREN_ALARM_BUTTON, 5 SIREN_ON_EXIT, 6 ZONECOUNT, 7 SIREN_ON_ENTRY, 8-10 siren times.
CREATE OR REPLACE FUNCTION sp_DECODE_ZONESIRENCONFIG(P_MODUL int, P_ID int)
RETURNS TABLE (ATZ int, PARALLEL int, INDELAY int, DISABLE_LOST_STAY int, ENABLE_SIREN_ALARM_BUTTON int,
               SIREN_ON_EXIT int, ZONECOUNT int, SIREN_ON_ENTRY int, SIREN_ALARM_TIME int,
               SIREN_ALARM_TIME_OFF int, SIREN_ALARM_TIME_ON int)
LANGUAGE sql STABLE AS $$
    SELECT c.ATZ, c.PARALLEL, c.INDELAY, c.DISABLE_LOST_STAY, c.ENABLE_SIREN_ALARM_BUTTON,
           c.SIREN_ON_EXIT, fn_get_max_zone(c.MODUL), c.SIREN_ON_ENTRY, c.SIREN_ALARM_TIME,
           c.SIREN_ALARM_TIME_OFF, c.SIREN_ALARM_TIME_ON
    FROM tbl_DEV_CFG c WHERE c.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
$$;

-- packet 11: the zone grid (column names = the grid's DataPropertyNames).
CREATE OR REPLACE FUNCTION sp_DECODE_ZONECONFIG_SH(P_MODUL int, P_ID int)
RETURNS TABLE (ZONENUM int, ZONETYPE int, RESTORETIMEOUT int, ENTRYTIMEOUT int, EXITTIMEOUT int,
               BYPASS int, ENTRANCE int, MON int,
               SECTION_1 int, SECTION_2 int, SECTION_3 int, SECTION_4 int,
               SECTION_5 int, SECTION_6 int, SECTION_7 int, SECTION_8 int,
               RTR int, SENSORID int, ATZ int, CONPARAM int)
LANGUAGE sql STABLE AS $$
    SELECT z.ZONENUM, z.ZONETYPE, z.RESTORETIMEOUT, z.ENTRYTIMEOUT, z.EXITTIMEOUT,
           z.BYPASS, z.ENTRANCE, z.MON,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_1 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_2 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_3 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_4 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_5 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_6 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_7 END,
           CASE WHEN z.ZONETYPE = 0 THEN 0 ELSE z.SECTION_8 END,
           z.RTR, z.SENSORID, greatest(c.ATZ, 0), z.CONPARAM
    FROM vw_DEV_ZONE z JOIN tbl_DEV_CFG c ON c.MODUL = z.MODUL
    WHERE z.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
    ORDER BY z.ZONENUM
$$;

-- packet 21: the user grid, 32 rows. PWD: 4 digits, or 16 hex digits on key-based modules; "" empty.
CREATE OR REPLACE FUNCTION sp_DECODE_USERCONFIG(P_MODUL int, P_ID int)
RETURNS TABLE (USERNUM int, PWD varchar,
               SECTION_1 int, SECTION_2 int, SECTION_3 int, SECTION_4 int,
               SECTION_5 int, SECTION_6 int, SECTION_7 int, SECTION_8 int,
               DURESS int, FORCE_STAY int, KEYFOB_SA int, KEYFOB_ALARM int)
LANGUAGE sql STABLE AS $$
    SELECT u.USERNUM,
           (CASE WHEN u.PWD = -1 THEN ''
                 WHEN t.PTYPE IN (2, 3, 4) THEN upper(lpad(to_hex(u.PWD), 16, '0'))
                 ELSE chr(((u.PWD >> 24) & 255)::int) || chr(((u.PWD >> 16) & 255)::int)
                   || chr(((u.PWD >> 8) & 255)::int) || chr((u.PWD & 255)::int) END)::varchar,
           u.SECTION_1, u.SECTION_2, u.SECTION_3, u.SECTION_4,
           u.SECTION_5, u.SECTION_6, u.SECTION_7, u.SECTION_8,
           u.DURESS, u.FORCE_STAY, u.KEYFOB_SA, u.KEYFOB_ALARM
    FROM tbl_DEV_USER u
    LEFT JOIN tbl_MODUL m ON m.ID = u.MODUL
    LEFT JOIN tbl_SPR_ADT_ZONECONFIG t ON t.ADT = m.ADT
    WHERE u.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
    ORDER BY u.USERNUM
$$;

-- packet 17, read by ordinal: 0 user interface (0 on, 1 off, -1 none), 1 CSQ, 2 signal level 0-4.
CREATE OR REPLACE FUNCTION sp_DECODE_USERINTERFACE_SQ(P_MODUL int, P_ID int)
RETURNS TABLE (USERINTERFACE_OFF int, CSQ int, SIGNAL_LEVEL int)
LANGUAGE sql STABLE AS $$
    SELECT c.USERINTERFACE_OFF, c.CSQ,
           CASE WHEN c.CSQ <= 1 OR c.CSQ >= 99 THEN 0 WHEN c.CSQ < 10 THEN 1
                WHEN c.CSQ < 15 THEN 2 WHEN c.CSQ < 20 THEN 3 ELSE 4 END
    FROM tbl_DEV_CFG c WHERE c.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
$$;

-- packet 17: zone states (ZONE_STATE -1 for zones that are off). @ATZ is accepted and not needed.
CREATE OR REPLACE FUNCTION sp_DECODE_ZONESTATE(P_MODUL int, P_ID int, P_ATZ int)
RETURNS TABLE (ZONENUM int, ZONE_STATE int, ZONE_LOST int)
LANGUAGE sql STABLE AS $$
    SELECT z.ZONENUM, CASE WHEN z.ZONETYPE = 0 THEN -1 ELSE z.ZONE_STATE END, z.ZONE_LOST
    FROM vw_DEV_ZONE z
    WHERE z.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
    ORDER BY z.ZONENUM
$$;

-- packet 17: partitions 1, 2, 3 ... in order; STATE 0 disarmed, 1 armed.
CREATE OR REPLACE FUNCTION sp_DECODE_SECTIONSTATE(P_MODUL int, P_ID int)
RETURNS TABLE (SNUM int, STATE int)
LANGUAGE sql STABLE AS $$
    SELECT s.SNUM, s.STATE FROM tbl_DEV_SECTION s
    WHERE s.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
    ORDER BY s.SNUM
$$;

-- packet 19 (also the answer to sp_SET_CMD_MAINSIM)
CREATE OR REPLACE FUNCTION sp_DECODE_MAINSIM(P_MODUL int, P_ID int)
RETURNS TABLE (MAIN_SIM int, SMS_SIM1 int, SMS_SIM2 int, ETH int)
LANGUAGE sql STABLE AS $$
    SELECT c.MAIN_SIM, c.SMS_SIM1, c.SMS_SIM2, c.ETH
    FROM tbl_DEV_CFG c WHERE c.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
$$;

-- packet 25: radio repeater; ordinal 1 = frequency letter.
CREATE OR REPLACE FUNCTION sp_DECODE_BRHS(P_MODUL int, P_ID int)
RETURNS TABLE (CONN_LOST int, FREQ int, MAJ_VER int, MIN_VER int, NET_NUM int)
LANGUAGE sql STABLE AS $$
    SELECT c.CONN_LOST, c.FREQ, c.MAJ_VER, c.MIN_VER, c.NET_NUM
    FROM tbl_DEV_CFG c WHERE c.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)
$$;

-- packet 16 (answer to sp_SET_CMD_USERINTERFACE_OFF): 0 enabled, 1 disabled, -1 unknown.
CREATE OR REPLACE FUNCTION sp_DECODE_USERINTERFACE(P_MODUL int, P_ID int) RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT c.USERINTERFACE_OFF FROM tbl_DEV_CFG c
                     WHERE c.MODUL = P_MODUL AND pr_is_answer(P_MODUL, P_ID)), -1)
$$;

-- ---------------------------------------------------------------------------------------------
-- Seed: module 1 (Paradox, ADT 1) and module 2 (key-based, ADT 2). Module 3 is offline and is
-- never answered, so it has no device rows.
-- ---------------------------------------------------------------------------------------------

DO $$ BEGIN PERFORM pr_dev_init(1); PERFORM pr_dev_init(2); END $$;

-- Module 1: Paradox panel, 2 partitions, no device/siren options, no repeater, no Ethernet.
UPDATE tbl_DEV_CFG SET CSQ = 17, MAIN_SIM = 0, SMS_SIM1 = 1, SMS_SIM2 = 0, ETH = -1 WHERE MODUL = 1;
UPDATE tbl_DEV_ZONE SET RTR = -1, MON = -1 WHERE MODUL = 1;
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 1, SECTION_1 = 1 WHERE MODUL = 1 AND ZONENUM BETWEEN 1 AND 4;
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 1, SECTION_2 = 1 WHERE MODUL = 1 AND ZONENUM BETWEEN 5 AND 6;
UPDATE tbl_DEV_ZONE SET ZONE_STATE = 1 WHERE MODUL = 1 AND ZONENUM = 6;      -- violated: partition 2 answers R773
UPDATE tbl_DEV_USER SET PWD = 825373492, SECTION_1 = 1, SECTION_2 = 1, DURESS = 1, FORCE_STAY = 1
    WHERE MODUL = 1 AND USERNUM = 1;                                           -- "1234"
UPDATE tbl_DEV_USER SET PWD = 892745528, SECTION_1 = 1 WHERE MODUL = 1 AND USERNUM = 2;  -- "5678"

-- Module 2: key-based, 4 partitions.
UPDATE tbl_DEV_CFG SET ATZ = 0, PARALLEL = 0, INDELAY = 1, DISABLE_LOST_STAY = 0,
       ENABLE_SIREN_ALARM_BUTTON = 1, SIREN_ON_EXIT = 0, SIREN_ON_ENTRY = 1,
       SIREN_ALARM_TIME = 120, SIREN_ALARM_TIME_OFF = 30, SIREN_ALARM_TIME_ON = 60,
       CSQ = 24, MAIN_SIM = 0, SMS_SIM1 = 1, SMS_SIM2 = 1, ETH = 0,
       CONN_LOST = 0, FREQ = 18, MAJ_VER = 3, MIN_VER = 1, NET_NUM = 7
    WHERE MODUL = 2;
UPDATE tbl_DEV_ZONE SET MON = 0 WHERE MODUL = 2;
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 0, SECTION_1 = 1, ENTRYTIMEOUT = 30, EXITTIMEOUT = 30, ENTRANCE = 1
    WHERE MODUL = 2 AND ZONENUM = 1;                                           -- entry door, variable
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 0, SECTION_1 = 1, BYPASS = 1 WHERE MODUL = 2 AND ZONENUM IN (2, 3);
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 1, SECTION_1 = 1, MON = 1 WHERE MODUL = 2 AND ZONENUM = 4;  -- 24-hour
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 0, SECTION_2 = 1 WHERE MODUL = 2 AND ZONENUM IN (5, 6);
UPDATE tbl_DEV_ZONE SET ZONE_STATE = 1 WHERE MODUL = 2 AND ZONENUM = 6;      -- violated: partition 2 answers R773
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 0, SECTION_3 = 1, SENSORID = 1001, CONPARAM = 3, RTR = 1
    WHERE MODUL = 2 AND ZONENUM = 7;                                           -- wireless
UPDATE tbl_DEV_ZONE SET ZONE_TYPE = 0, SECTION_3 = 1, SENSORID = 1002, CONPARAM = 4, ZONE_LOST = 1
    WHERE MODUL = 2 AND ZONENUM = 8;                                           -- wireless, lost
UPDATE tbl_DEV_SECTION SET STATE = 1 WHERE MODUL = 2 AND SNUM = 3;            -- partition 3 armed
-- iButton keys (ROM order, valid CRC8), one partition each
UPDATE tbl_DEV_USER SET PWD = ('x' || '015A3C110F000091')::bit(64)::bigint, SECTION_1 = 1 WHERE MODUL = 2 AND USERNUM = 1;
UPDATE tbl_DEV_USER SET PWD = ('x' || '019E247B1000000E')::bit(64)::bigint, SECTION_2 = 1 WHERE MODUL = 2 AND USERNUM = 2;
UPDATE tbl_DEV_USER SET PWD = ('x' || '01C3582D0E000049')::bit(64)::bigint, SECTION_3 = 1 WHERE MODUL = 2 AND USERNUM = 3;
