-- Sample data: sign in as user U01 (Demo User) of hospital H01.

INSERT INTO eq_machine (eq_code, eq_name, eq_status) VALUES
    ('M01', 'SHIRODHARA TABLE', 'A'),
    ('M02', 'STEAM CHAMBER', 'A'),
    ('M03', 'OLD MASSAGE TABLE', 'I');

INSERT INTO eq_schedule (eq_code, ho_code, from_date, to_date, from_time, to_time, slot_duration, is_break, break_start, break_end) VALUES
    ('M01', 'H01', CURRENT_DATE - 30, CURRENT_DATE + 365, '09:00', '13:00', 15, 'N', NULL, NULL),
    ('M02', 'H01', CURRENT_DATE - 30, CURRENT_DATE + 365, '09:00', '17:00', 30, 'Y', '13:00', '14:00');

INSERT INTO eq_booking (eq_code, book_date, book_frmtime, book_totime, book_cancel, confirmapp, ptc_name, ptc_mark, ip_no, pt_no) VALUES
    ('M01', CURRENT_DATE, '10:00', '10:45', 'N', 'N', 'ANITA MENON', NULL, NULL, 'P1001'),
    ('M01', CURRENT_DATE, '11:00', '11:15', 'Y', 'N', 'RAVI KUMAR', NULL, NULL, 'P1002'),
    ('M01', CURRENT_DATE, '12:00', '12:15', 'N', 'N', 'SUNIL DAS', NULL, NULL, NULL),
    ('M02', CURRENT_DATE, '09:30', '10:00', 'N', 'N', 'LATHA NAIR', 'Y', 'IP204', 'P1003'),
    ('M02', CURRENT_DATE, '10:00', '10:30', 'N', 'Y', 'JOSEPH THOMAS', NULL, NULL, 'P1004');

INSERT INTO eq_block (eq_code, block_date, eq_blockfromtime, eq_blocktotime, remarks) VALUES
    ('M01', CURRENT_DATE, '11:30', '12:00', 'MAINTENANCE');

INSERT INTO user_menu (ho_code, user_code, module, menu_type, cmenu_uniqueid)
SELECT 'H01', 'U01', 'AV', 'S', menu
FROM unnest(ARRAY['CREATEAPP', 'EDITAPP', 'VIEWAPP', 'CANCELAPP', 'PRINTAPPSLIP', 'APPARRIVAL', 'APPCCP', 'BLOCKAPP', 'UNBLOCKAPP']) AS menu;
