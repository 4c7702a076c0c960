-- The tables of the Radiology Result Cancellation screen.
CREATE TABLE radiology_parameter (
    rp_hocode varchar(10) NOT NULL,
    rp_outletcode varchar(10) NOT NULL,
    rp_querybackdays integer NOT NULL,
    rp_ordacceptreq char(1) NOT NULL,
    PRIMARY KEY (rp_hocode, rp_outletcode)
);
CREATE TABLE salutation (sa_code integer PRIMARY KEY, sac_alias varchar(10) NOT NULL);
-- pt_no: the patient number, zero-padded to 8 digits
CREATE TABLE patient (
    pt_no varchar(8) PRIMARY KEY,
    pt_sacode integer NOT NULL REFERENCES salutation,
    ptc_ptname varchar(100) NOT NULL
);
CREATE TABLE procedure_master (pd_code varchar(10) PRIMARY KEY, pdc_desc varchar(100) NOT NULL);
-- bm_no: the bill number, zero-padded to 6 digits
CREATE TABLE bill (
    bm_no varchar(6) PRIMARY KEY,
    bmd_date timestamp NOT NULL,
    pt_no varchar(8) NOT NULL REFERENCES patient,
    bm_hocode varchar(10) NOT NULL,
    bm_outletcode varchar(10) NOT NULL
);
CREATE TABLE bill_line (
    bmc_slno integer PRIMARY KEY,
    bm_no varchar(6) NOT NULL REFERENCES bill,
    bmc_cnt integer NOT NULL,
    pd_code varchar(10) NOT NULL REFERENCES procedure_master
);
-- A result is entered while scan_entdate is set; a cancellation takes the entry back.
CREATE TABLE scan_result (
    scan_no integer PRIMARY KEY,
    bmc_slno integer NOT NULL REFERENCES bill_line,
    scan_radorderno varchar(20) NOT NULL,
    scan_entdate timestamp,
    scan_entuscode varchar(20),
    scan_checkeddate timestamp,
    scan_checkuscode varchar(20)
);
CREATE TABLE result_error_type (rs_code varchar(10) PRIMARY KEY, rsc_desc varchar(100) NOT NULL);
CREATE TABLE result_cancellation (
    src_no serial PRIMARY KEY,
    scan_no integer NOT NULL REFERENCES scan_result,
    bmc_slno integer NOT NULL,
    bmc_cnt integer NOT NULL,
    bm_no varchar(6) NOT NULL,
    bmd_date timestamp,
    pd_code varchar(10) NOT NULL,
    pt_no varchar(8) NOT NULL,
    src_testname varchar(100),
    src_errortype varchar(10) REFERENCES result_error_type,
    src_errremarks varchar(100),
    src_reason varchar(50),
    src_entuscode varchar(20),
    src_entdate timestamp,
    src_chkuscode varchar(20),
    src_chkdate timestamp,
    src_uscode varchar(20) NOT NULL,
    src_date timestamp NOT NULL DEFAULT now(),
    src_machine varchar(50),
    src_module varchar(100),
    src_osuser varchar(50),
    src_hocode varchar(10) NOT NULL
);
CREATE TABLE mandatory_field (
    mdc_module varchar(10) NOT NULL,
    mdc_screen varchar(50) NOT NULL,
    mdc_field varchar(50) NOT NULL
);
