-- Tables read by the Ayurveda home page's BLLs (src/CAS/Domain).

CREATE TABLE eq_machine (
    eq_code    varchar(20)  PRIMARY KEY,
    eq_name    varchar(100) NOT NULL,
    eq_status  varchar(1)   NOT NULL DEFAULT 'A'      -- A active, I inactive
);

-- A machine's working hours in a hospital for the days from_date to to_date.
CREATE TABLE eq_schedule (
    sch_no         serial       PRIMARY KEY,
    eq_code        varchar(20)  NOT NULL REFERENCES eq_machine,
    ho_code        varchar(20)  NOT NULL,
    from_date      date         NOT NULL,
    to_date        date         NOT NULL,
    from_time      time         NOT NULL,
    to_time        time         NOT NULL,
    slot_duration  integer      NOT NULL,             -- minutes
    is_break       varchar(1)   NOT NULL DEFAULT 'N',
    break_start    time,
    break_end      time
);

CREATE TABLE eq_booking (
    bk_slno         serial       PRIMARY KEY,
    eq_code         varchar(20)  NOT NULL REFERENCES eq_machine,
    book_date       date         NOT NULL,
    book_frmtime    time         NOT NULL,
    book_totime     time         NOT NULL,
    book_cancel     varchar(1)   NOT NULL DEFAULT 'N',
    confirmapp      varchar(1)   NOT NULL DEFAULT 'N',
    ptc_name        varchar(100) NOT NULL,
    ptc_mark        varchar(1),                       -- set once the patient has arrived
    emergency_mark  varchar(1)   NOT NULL DEFAULT 'N',
    ip_no           varchar(20),                      -- inpatient number
    pt_no           varchar(20)                       -- patient number; none for a new patient
);

CREATE TABLE eq_block (
    eq_block_no       serial       PRIMARY KEY,
    eq_code           varchar(20)  NOT NULL REFERENCES eq_machine,
    block_date        date         NOT NULL,
    eq_blockfromtime  time         NOT NULL,
    eq_blocktotime    time         NOT NULL,
    block_cancel      varchar(1)   NOT NULL DEFAULT 'N',
    remarks           varchar(200)
);

-- One row for each menu (CREATEAPP, EDITAPP, ...) granted to a user.
CREATE TABLE user_menu (
    ho_code         varchar(20) NOT NULL,
    user_code       varchar(20) NOT NULL,
    module          varchar(10) NOT NULL,
    menu_type       varchar(1)  NOT NULL,
    cmenu_uniqueid  varchar(30) NOT NULL
);
