-- Stand-in for the ZenlaRia station database (SQL Server): seed data, PostgreSQL 15 version.
-- Small data set written from the client's calls; times are relative to localtimestamp so the
-- data looks fresh on any day. Loaded after schema.sql. Fixed ids: PCN 1, ORG 1,
-- modules 1 (online, ADT 1), 2 (online, ADT 2), 3 (offline, ADT 1); 4..8 show the SIM-rotation states.

INSERT INTO tbl_PCN (ID, NAME, DEF, DIR, PHONE, FAX, ADDRESS, DRAROVEXENA, IP, PORT, IP1, PORT1) VALUES
 (1, 'ПЦН «Зенлария»', 'Пульт централизованного наблюдения', 'Иванов И. И.', '+74950000001', '', 'г. Москва, ул. Охранная, д. 1',
  0, '127.0.0.1', 10001, '127.0.0.1', 10002);

INSERT INTO tbl_ORG (ID, PCN, NAME) VALUES (1, 1, 'ООО «Зенлария Охрана»');

INSERT INTO tbl_USER_SH (ID, EMAIL, PWD, TOKEN, ENA, PCN) VALUES
 (1, 'user@zenlaria.local',  'secret', '3f2b8c1e-5a47-4d0e-9b61-0c2a7e9d4f11', 1, 1),
 (2, 'new@zenlaria.local',   'secret', '8d4e6a20-1f3b-4c59-a7e2-5b9c0d1e2f33', 0, 1),
 (3, 'nopcn@zenlaria.local', 'secret', 'c71a9e55-2b6d-4f08-8e3c-6a4b1d7f9e22', 1, 0);

INSERT INTO tbl_SPR_ADT_NAME (ADT, NAME) VALUES
 (1, 'ZR-P (Paradox)'),
 (2, 'ZR-K (ключи Touch Memory)'),
 (154, 'ZR-GSM мини'),
 (156, 'ZR-GSM мини 2'),
 (171, 'ZR-Реле');

INSERT INTO tbl_MODUL (ID, PCN, NUM, IMEI, ADT, ONLINE, CON, LTE, WSIM, SIM, DT, PROVIDER, SMS, INTERNET, VER, RESERVE) VALUES
 (1, 1, 1001, '356938035643801', 1, 1, 1, 3, 3, 0, localtimestamp - interval '40 seconds', 'МТС',     'Вкл.',  1, '2.14', 3),
 (2, 1, 1002, '356938035643802', 2, 1, 1, 4, 1, 0, localtimestamp - interval '2 minutes',  'Билайн',  'Вкл.',  1, '3.02', 3),
 (3, 1, 1003, '356938035643803', 1, 0, 1, 0, 2, 1, localtimestamp - interval '3 days',     'МегаФон', 'Выкл.', 0, '2.11', 0),
 (4, 1, 1004, '356938035643804', 2, 1, 1, 2, 3, 1, localtimestamp - interval '1 minute',   'Tele2',   'Вкл.',  1, '3.02', 3),
 (5, 1, 1005, '356938035643805', 2, 1, 1, 5, 3, 1, localtimestamp - interval '5 minutes',  'МТС',     'Вкл.',  1, '3.01', 4),
 (6, 1, 1006, '356938035643806', 1, 0, 1, 1, 3, 0, localtimestamp - interval '39 days',    'Билайн',  'Выкл.', 0, '2.09', 0),
 (7, 1, 1007, '356938035643807', 2, 0, 1, 0, 1, 0, localtimestamp - interval '5 days',     'МегаФон', 'Вкл.',  0, '3.00', 0),
 (8, 1, 1008, '356938035643808', 1, 1, 1, 0, 3, 0, localtimestamp - interval '3 minutes',  '',        'Вкл.',  0, '2.14', 0);

INSERT INTO tbl_CARD (ID, NUM, NAME, ADDRESS, DEF, PCN, MODUL, WORKSTATION, AGREEMENT, FLAG, ORG) VALUES
 (1, 1, 'Магазин «Продукты у дома»', 'г. Москва, ул. Лесная, д. 12',              'Создано программой ZenlaRia', 1, 1, 2, 1, 257, 1),
 (2, 2, 'Аптека № 5',                'г. Москва, Ленинский пр-т, д. 40',          'Создано программой ZenlaRia', 1, 2, 2, 2, 1, 1),
 (3, 3, 'Склад ООО «Вектор»',        'Московская обл., г. Химки, ул. Заводская, д. 3', 'Создано программой ZenlaRia', 1, 3, 2, 3, 1, 1),
 (4, 4, 'Офис «Альфа-Сервис»',       'г. Москва, ул. Тверская, д. 7, оф. 12',     'Создано программой ZenlaRia', 1, 4, 2, 4, 1, 1),
 (5, 5, 'Кафе «Берёзка»',            'г. Москва, Берёзовая аллея, д. 5',          'Создано программой ZenlaRia', 1, 5, 2, 5, 1, 1),
 (6, 6, 'Гараж № 17',                'г. Мытищи, ГСК «Мотор», бокс 17',           'Создано программой ZenlaRia', 1, 6, 2, 6, 1, 1),
 (7, 7, 'Дача Смирновых',            'СНТ «Рассвет», уч. 44',                     'Создано программой ZenlaRia', 1, 7, 2, 7, 1, 1),
 (8, 8, 'Автосервис «Колесо»',       'г. Москва, Дмитровское ш., д. 100',         'Создано программой ZenlaRia', 1, 8, 2, 8, 0, 1);

INSERT INTO tbl_SECTION (ID, CARD, NUM, NAME, PWD, STATE, DEF, FLAG) VALUES
 (1, 1, 1, 'Торговый зал', '', 0, 'Создан ZenlaRia', 1),
 (2, 1, 2, 'Склад',        '', 0, 'Создан ZenlaRia', 1),
 (3, 2, 1, 'Аптека',       '', 0, 'Создан ZenlaRia', 1),
 (4, 2, 2, 'Подсобка',     '', 0, 'Создан ZenlaRia', 1);

INSERT INTO tbl_ZONE (ID, CARD, SECTION, NUM, TYPE, KIND, DEF, FLAG, DELAYIN, DELAYOUT) VALUES
 (1, 1, 1, 1, 1, 1, 'Входная дверь',    0, 0, 0),
 (2, 1, 1, 2, 1, 1, 'Торговый зал, ИК', 0, 0, 0),
 (3, 1, 1, 3, 1, 1, 'Окно витрины',     0, 0, 0),
 (4, 1, 1, 4, 1, 1, 'Тревожная кнопка', 0, 0, 0),
 (5, 1, 2, 3, 1, 1, 'Окно витрины',     0, 0, 0),
 (6, 1, 2, 5, 1, 1, 'Склад, ИК',        0, 0, 0),
 (7, 1, 2, 6, 1, 1, 'Дверь склада',     0, 0, 0),
 (8, 2, 3, 1, 1, 1, 'Дверь',            0, 0, 0),
 (9, 2, 3, 2, 2, 1, 'Зал, ИК',          0, 0, 0);

INSERT INTO tbl_RESP (ID, PCN, FIO, PREFIX, PHONE, ADDRESS, FLAG) VALUES
 (1, 1, 'Иванов Иван Иванович',     '+7', '9161234567', '', 0),
 (2, 1, 'Петрова Анна Сергеевна',   '+7', '9037654321', '', 0),
 (3, 1, 'Сидоров Пётр Алексеевич',  '+7', '9265550011', '', 0),
 (4, 1, 'Кузнецова Мария Олеговна', '+7', '9851112233', '', 0),
 (5, 1, 'Орлов Дмитрий Павлович',   '+7', '9167778899', '', 0);

INSERT INTO tbl_CARD_RESP (ID, CARD, RESP, NUM) VALUES
 (1, 1, 1, 1), (2, 1, 2, 2), (3, 1, 3, 0), (4, 2, 5, 1);

INSERT INTO tbl_CARD_RESP_OPT (CARD_RESP, OPT, Z1, Z2, Z3, Z4, Z5, Z6, Z7, Z8) VALUES
 (1, 1, 1, 1, 0, 0, 0, 0, 0, 0), (1, 2, 1, 1, 0, 0, 0, 0, 0, 0),
 (2, 1, 1, 0, 0, 0, 0, 0, 0, 0), (2, 2, 1, 0, 0, 0, 0, 0, 0, 0),
 (3, 1, 0, 0, 0, 0, 0, 0, 0, 0), (3, 2, 0, 0, 0, 0, 0, 0, 0, 0),
 (4, 1, 1, 0, 0, 0, 0, 0, 0, 0), (4, 2, 1, 0, 0, 0, 0, 0, 0, 0);

INSERT INTO tbl_SPR_EVENTTYPE (ID, NAME) VALUES
 (0, 'Информация'), (1, 'Тревога'), (2, 'Снятие / восстановление'), (3, 'Постановка'), (4, 'Неисправность');

INSERT INTO tbl_EVENT_TEMPLATE (PCN, ACOD, E_DISC, EVENTTYPEID) VALUES
 (0, 'E602', 'Периодический тест', 0),
 (0, 'E627', 'Вход в режим программирования', 0),
 (0, 'R627', 'Выход из режима программирования', 0),
 (0, 'E570', 'Обход зоны', 0),
 (0, 'E130', 'Тревога в зоне', 1),
 (0, 'E120', 'Тревожная кнопка', 1),
 (0, 'E133', 'Тревога 24-часовой зоны', 1),
 (0, 'R130', 'Восстановление зоны', 2),
 (0, 'E401', 'Снятие с охраны пользователем', 2),
 (0, 'R301', 'Восстановление сети 220 В', 2),
 (0, 'R401', 'Постановка на охрану пользователем', 3),
 (0, 'R403', 'Автопостановка на охрану', 3),
 (0, 'E301', 'Пропадание сети 220 В', 4),
 (0, 'E302', 'Низкий заряд аккумулятора', 4),
 (0, 'E383', 'Вскрытие корпуса датчика', 4),
 (1, 'E154', 'Протечка воды', 1);

INSERT INTO tbl_EVENT (MODUL, DT, EVENTCOD, SECTION, ZONE, CHANNEL, "user") VALUES
 (1, localtimestamp - interval '26 hours',      'E602', 0, 0, 0, 0),
 (1, localtimestamp - interval '9 hours',       'E401', 1, 0, 0, 2),
 (1, localtimestamp - interval '8 hours 58 minutes', 'E401', 2, 0, 0, 2),
 (1, localtimestamp - interval '6 hours',       'E301', 0, 0, 0, 0),
 (1, localtimestamp - interval '5 hours 40 minutes', 'R301', 0, 0, 0, 0),
 (1, localtimestamp - interval '3 hours',       'E130', 1, 3, 1, 0),
 (1, localtimestamp - interval '2 hours 59 minutes', 'R130', 1, 3, 1, 0),
 (1, localtimestamp - interval '2 hours',       'E383', 2, 5, 0, 0),
 (1, localtimestamp - interval '1 hour',        'E602', 0, 0, 3, 0),
 (1, localtimestamp - interval '20 minutes',    'R401', 1, 0, 0, 1),
 (1, localtimestamp - interval '19 minutes',    'R401', 2, 0, 0, 1),
 (2, localtimestamp - interval '7 hours',       'E401', 1, 0, 3, 1),
 (2, localtimestamp - interval '4 hours',       'E154', 1, 2, 3, 0),
 (2, localtimestamp - interval '30 minutes',    'R401', 1, 0, 3, 1),
 (3, localtimestamp - interval '3 days 1 hour', 'E302', 0, 0, 1, 0),
 (3, localtimestamp - interval '3 days',        'E602', 0, 0, 1, 0);

INSERT INTO tbl_SH_LOG (PCN, IP, PORT, STATUS, DT) VALUES
 (1, '127.0.0.1', 10001, 0, localtimestamp - interval '3 hours'),
 (1, '127.0.0.1', 10002, 1, localtimestamp - interval '2 hours 59 minutes'),
 (1, '127.0.0.1', 10001, 0, localtimestamp - interval '1 hour'),
 (1, '127.0.0.1', 10001, 1, localtimestamp - interval '59 minutes'),
 (1, '127.0.0.1', 10001, 1, localtimestamp - interval '1 minute');

INSERT INTO tbl_SIM_SESSION (MODUL, CHANNEL, STARTS, ENDS) VALUES
 (1, 0, localtimestamp - interval '10 days',            localtimestamp - interval '9 days'),
 (1, 1, localtimestamp - interval '9 days' + interval '2 minutes', localtimestamp - interval '6 days'),
 (1, 3, localtimestamp - interval '6 days' + interval '1 hour',    localtimestamp - interval '5 days'),
 (1, 1, localtimestamp - interval '5 days',             localtimestamp - interval '2 days'),
 (1, 4, localtimestamp - interval '2 days' + interval '5 minutes', localtimestamp - interval '2 days' + interval '3 hours'),
 (1, 0, localtimestamp - interval '2 days' + interval '3 hours 1 minute', NULL),
 (4, 0, localtimestamp - interval '8 days',             localtimestamp - interval '1 day'),
 (4, 1, localtimestamp - interval '1 day' + interval '1 minute', NULL),
 (5, 1, localtimestamp - interval '3 days',             NULL);

INSERT INTO tbl_SIM_ROTATE_CFG (PCN, ENABLED, PERIOD_DAYS, MODE, DT_CHANGE) VALUES
 (1, 1, 7, 2, localtimestamp - interval '20 days');

INSERT INTO tbl_SIM_ROTATE_LEASE (PCN, OWNER, DT_BEAT) VALUES
 (1, 'zr-rotate@srv-01', localtimestamp - interval '15 seconds');

-- module 4 is being rotated right now (its heartbeat is dated a year ahead, so it stays fresh while the stand-ins run)
INSERT INTO tbl_SIM_ROTATE_BUSY (MODUL, DT_START, DT_BEAT) VALUES
 (4, localtimestamp - interval '1 minute', localtimestamp + interval '1 year');

-- journal: 1 start, 2 switched, 3 failed, 4 reserve, 5 reset, 6 not held, 7 aborted
INSERT INTO tbl_SIM_ROTATE_LOG (MODUL, EVENT, SIM, STATE, DT, ATTEMPTS, HOLD_SEC, ATTACH_SEC, RECONNECTS) VALUES
 -- module 1: two good rotations (the second with a reset)
 (1, 1, 0, 1,    localtimestamp - interval '9 days',                      NULL, 86400, NULL, NULL),
 (1, 2, 1, 1,    localtimestamp - interval '9 days' + interval '2 minutes', 1,  600,   25,   0),
 (1, 4, 3, 1,    localtimestamp - interval '9 days' + interval '4 minutes', 1,  NULL,  NULL, NULL),
 (1, 1, 1, 1,    localtimestamp - interval '2 days',                      NULL, 604800, NULL, NULL),
 (1, 5, 0, NULL, localtimestamp - interval '2 days' + interval '1 minute', NULL, NULL, NULL, NULL),
 (1, 2, 0, 1,    localtimestamp - interval '2 days' + interval '3 minutes', 2,  900,   45,   1),
 -- module 4: alive, ETH reserve alive
 (4, 1, 0, 1,    localtimestamp - interval '1 day',                       NULL, 604800, NULL, NULL),
 (4, 2, 1, 1,    localtimestamp - interval '1 day' + interval '1 minute', 1,    1200,  30,   0),
 (4, 4, 3, 1,    localtimestamp - interval '1 day' + interval '3 minutes', 1,   NULL,  NULL, NULL),
 -- module 5: SIM2 not held (unstable), WiFi reserve unstable
 (5, 1, 0, 1,    localtimestamp - interval '3 days',                      NULL, 604800, NULL, NULL),
 (5, 2, 1, 1,    localtimestamp - interval '3 days' + interval '1 minute', 1,   120,   40,   2),
 (5, 6, 1, 2,    localtimestamp - interval '3 days' + interval '6 minutes', NULL, 300, NULL, 4),
 (5, 4, 4, 2,    localtimestamp - interval '3 days' + interval '8 minutes', 2,  NULL,  NULL, NULL),
 -- module 6: alive 47 days ago, SIM2 dead 40 days ago
 (6, 1, 0, 1,    localtimestamp - interval '47 days',                     NULL, 604800, NULL, NULL),
 (6, 2, 1, 1,    localtimestamp - interval '47 days' + interval '1 minute', 1,  600,   20,   0),
 (6, 1, 0, 1,    localtimestamp - interval '40 days',                     NULL, 604800, NULL, NULL),
 (6, 3, 1, 3,    localtimestamp - interval '40 days' + interval '5 minutes', 5, NULL,  300,  NULL),
 -- module 7: SIM1 unreachable, rotation aborted (SIM2 not installed)
 (7, 1, 0, NULL, localtimestamp - interval '5 days',                      NULL, 259200, NULL, NULL),
 (7, 7, 0, 4,    localtimestamp - interval '5 days' + interval '2 minutes', 1,  NULL,  NULL, NULL);
 -- modules 2, 3 and 8: never rotated

INSERT INTO tbl_MOB_PCN (ID, PCN) VALUES (1, 1);

INSERT INTO tbl_MOB_ORG (ID, NAME, IMG, IMGTYPE, PHONES, PCNENA, ORG, PCNID) VALUES
 (1, 'Зенлария Охрана', decode('89504e470d0a1a0a0000000d4948445200000030000000200802000000dbb66c4b000000444944415478da63908b5a80157dc00168ad9e61d441a30e1a75d08873d040598c4bfda883461d34eaa091e7a0d1927ad441a30e1a75d0687b68b4ea1875d0a88346b883004568b8a633b41acb0000000049454e44ae426082', 'hex'), '.png',
  '[{"0":{"type":"Дежурная часть","value":"+74950000001"}},{"1":{"type":"Инженер","value":"+74950000002"}},{"2":{"type":"Бухгалтерия","value":"+74950000003"}},{"3":{"type":"E-mail","value":"info@zenlaria.local"}}]',
  1, 1, 1);

SELECT setval(pg_get_serial_sequence('tbl_org', 'id'), (SELECT max(ID) FROM tbl_ORG));
SELECT setval(pg_get_serial_sequence('tbl_user_sh', 'id'), (SELECT max(ID) FROM tbl_USER_SH));
SELECT setval(pg_get_serial_sequence('tbl_modul', 'id'), (SELECT max(ID) FROM tbl_MODUL));
SELECT setval(pg_get_serial_sequence('tbl_card', 'id'), (SELECT max(ID) FROM tbl_CARD));
SELECT setval(pg_get_serial_sequence('tbl_section', 'id'), (SELECT max(ID) FROM tbl_SECTION));
SELECT setval(pg_get_serial_sequence('tbl_zone', 'id'), (SELECT max(ID) FROM tbl_ZONE));
SELECT setval(pg_get_serial_sequence('tbl_resp', 'id'), (SELECT max(ID) FROM tbl_RESP));
SELECT setval(pg_get_serial_sequence('tbl_card_resp', 'id'), (SELECT max(ID) FROM tbl_CARD_RESP));
SELECT setval(pg_get_serial_sequence('tbl_mob_pcn', 'id'), (SELECT max(ID) FROM tbl_MOB_PCN));
SELECT setval(pg_get_serial_sequence('tbl_mob_org', 'id'), (SELECT max(ID) FROM tbl_MOB_ORG));
