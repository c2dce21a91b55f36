-- Schema of the patient feedback page's data (PostgreSQL, standing in for the original Oracle database)

-- Oracle's NVL, which the page's own SQL uses
CREATE FUNCTION nvl(anyelement, anyelement) RETURNS anyelement AS 'SELECT coalesce($1, $2)' LANGUAGE sql IMMUTABLE;

-- the hospital's settings (one row)
CREATE TABLE hospsettings (
    webimagepath text NOT NULL
);

-- menus and the users who have them
CREATE TABLE cmenu (
    cmenu_uniqueid text PRIMARY KEY,
    ho_code        text NOT NULL,
    cmenu_module   text NOT NULL,
    cmenu_type     text NOT NULL,
    cmenu_parent   text NOT NULL,
    cmenu_name     text
);
CREATE TABLE usermenu (
    user_code      text NOT NULL,
    cmenu_uniqueid text NOT NULL REFERENCES cmenu,
    PRIMARY KEY (user_code, cmenu_uniqueid)
);

-- patients, doctors, admissions and out-patient visits
CREATE TABLE doctor (
    do_code text PRIMARY KEY,
    doc_name text NOT NULL
);
CREATE TABLE consroom (
    cr_code  text PRIMARY KEY,
    crc_desc text NOT NULL
);
CREATE TABLE patient (
    pt_no     text PRIMARY KEY,
    ptc_name  text NOT NULL,
    ptc_sex   text,
    ptd_dob   date
);
CREATE TABLE ipadmiss (
    ip_no     text PRIMARY KEY,
    pt_no     text NOT NULL REFERENCES patient,
    ipd_date  date NOT NULL,
    ipd_disc  date,
    do_code   text REFERENCES doctor,
    bdc_no    text
);
CREATE TABLE visitdetl (
    pt_no             text NOT NULL REFERENCES patient,
    vsd_date          date NOT NULL,
    do_code           text REFERENCES doctor,
    cr_code           text REFERENCES consroom,
    vsc_contactperson text,
    PRIMARY KEY (pt_no, vsd_date)
);

-- feedback ranks, questions and who answers for which group
CREATE TABLE pfrank (
    pfn_code  text PRIMARY KEY,
    pfn_desc  text NOT NULL,
    pfn_color text,
    pfn_value integer NOT NULL
);
CREATE TABLE pfgroup (
    gr_code  text PRIMARY KEY,
    grc_desc text NOT NULL
);
CREATE TABLE pfsubgroup (
    sg_code  text PRIMARY KEY,
    gr_code  text NOT NULL REFERENCES pfgroup,
    sgc_desc text NOT NULL
);
CREATE TABLE pfoption (
    pfop_slno  text PRIMARY KEY,
    gr_code    text NOT NULL REFERENCES pfgroup,
    sg_code    text NOT NULL REFERENCES pfsubgroup,
    pfc_option text NOT NULL,
    pfc_type   char(1) NOT NULL,   -- I: in-patients, O: out-patients
    pfn_order  integer NOT NULL
);
CREATE TABLE pfusergroup (
    user_code text NOT NULL,
    gr_code   text NOT NULL REFERENCES pfgroup,
    PRIMARY KEY (user_code, gr_code)
);

-- a patient's feedback and its answers
CREATE TABLE pfeedback (
    pfb_slno       text PRIMARY KEY,
    pt_no          text NOT NULL REFERENCES patient,
    ip_no          text REFERENCES ipadmiss,
    pfd_date       date NOT NULL,
    fbc_comment    text,
    ftp_fbfilename text,
    psi            numeric,
    pfb_verified   char(1) NOT NULL DEFAULT 'N',
    pfb_closed     char(1) NOT NULL DEFAULT 'N',
    pfb_canceled   char(1) NOT NULL DEFAULT 'N'
);
CREATE TABLE pfeedbackdetl (
    pfb_slno          text NOT NULL REFERENCES pfeedback,
    pfop_slno         text NOT NULL REFERENCES pfoption,
    gr_code           text,
    sg_code           text,
    pfb_value         integer NOT NULL DEFAULT -1,   -- the answer's rank value, -1 for none
    pfb_remarks       text,
    pfb_actionreq     char(1),
    pfb_actions       text,
    pfb_action_status char(1) NOT NULL DEFAULT 'N',
    pfb_actioneduser  text,
    PRIMARY KEY (pfb_slno, pfop_slno)
);
