-- Sample hospital data, standing in for what the hospital system's other screens would have made.

-- the document server is this machine's own site (nginx serves stubs/PatientDocs)
INSERT INTO hospsettings (webimagepath) VALUES ('');

INSERT INTO cmenu (cmenu_uniqueid, ho_code, cmenu_module, cmenu_type, cmenu_parent, cmenu_name) VALUES
    ('VARIFYCHECKBOXENABLED', 'H1', 'PF', 'S', 'MM', 'Verify feedback'),
    ('UNVERIFY_CHECKBOX', 'H1', 'PF', 'S', 'MM', 'Un-verify feedback');
-- U1 has both rights and both groups; U2 has none
INSERT INTO usermenu (user_code, cmenu_uniqueid) VALUES ('U1', 'VARIFYCHECKBOXENABLED'), ('U1', 'UNVERIFY_CHECKBOX');

INSERT INTO doctor (do_code, doc_name) VALUES ('D1', 'Dr. Anita Rao');
INSERT INTO consroom (cr_code, crc_desc) VALUES ('C1', 'OPD Room 3');
INSERT INTO patient (pt_no, ptc_name, ptc_sex, ptd_dob) VALUES
    ('PT0001', 'Ravi Kumar', 'Male', '1980-05-20'),
    ('PT0002', 'Meena Joseph', 'Female', '1992-11-03');
INSERT INTO ipadmiss (ip_no, pt_no, ipd_date, ipd_disc, do_code, bdc_no) VALUES ('IP0001', 'PT0001', '2026-12-01', NULL, 'D1', '204/B');
INSERT INTO visitdetl (pt_no, vsd_date, do_code, cr_code, vsc_contactperson) VALUES ('PT0002', '2026-12-10', 'D1', 'C1', 'Thomas Joseph');

INSERT INTO pfrank (pfn_code, pfn_desc, pfn_color, pfn_value) VALUES
    ('R1', 'POOR', 'red', 1), ('R2', 'AVERAGE', 'orange', 2), ('R3', 'GOOD', 'yellow', 3),
    ('R4', 'VERY GOOD', 'lightgreen', 4), ('R5', 'EXCELLENT', 'green', 5);
INSERT INTO pfgroup (gr_code, grc_desc) VALUES ('G1', 'Nursing'), ('G2', 'Housekeeping');
INSERT INTO pfsubgroup (sg_code, gr_code, sgc_desc) VALUES ('S1', 'G1', 'Nursing Care'), ('S2', 'G2', 'Room');
INSERT INTO pfoption (pfop_slno, gr_code, sg_code, pfc_option, pfc_type, pfn_order) VALUES
    ('O1', 'G1', 'S1', 'Nurses answered calls promptly', 'I', 1),
    ('O2', 'G1', 'S1', 'Medicines were explained', 'I', 2),
    ('O3', 'G2', 'S2', 'Room was kept clean', 'I', 3),
    ('O4', 'G1', 'S1', 'Nurse took vitals with care', 'O', 4),
    ('O5', 'G2', 'S2', 'Waiting area was clean', 'O', 5);
INSERT INTO pfusergroup (user_code, gr_code) VALUES ('U1', 'G1'), ('U1', 'G2');

INSERT INTO pfeedback (pfb_slno, pt_no, ip_no, pfd_date, fbc_comment, ftp_fbfilename, psi) VALUES
    ('FB0001', 'PT0001', 'IP0001', '2026-12-10', 'Stay was comfortable', 'FB0001.txt', 60),
    ('FB0002', 'PT0002', NULL, '2026-12-10', 'Long wait', NULL, 60);
INSERT INTO pfeedbackdetl (pfb_slno, pfop_slno, gr_code, sg_code, pfb_value, pfb_remarks, pfb_actionreq) VALUES
    ('FB0001', 'O1', 'G1', 'S1', 4, 'Quick response', 'N'),
    ('FB0001', 'O2', 'G1', 'S1', 2, 'Nobody explained the tablets', 'Y'),
    ('FB0001', 'O3', 'G2', 'S2', 3, NULL, 'N'),
    ('FB0002', 'O4', 'G1', 'S1', 5, NULL, 'N'),
    ('FB0002', 'O5', 'G2', 'S2', 1, 'Dusty chairs', 'Y');
