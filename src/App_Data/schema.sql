-- Tables of the Action on Retesting page. run.sh loads this at every start; it creates only
-- what is missing.
CREATE TABLE IF NOT EXISTS lab_parameter (
    ho_code text PRIMARY KEY,
    backdays integer NOT NULL
);

CREATE TABLE IF NOT EXISTS lab_retest_result (
    bmc_slno text NOT NULL,
    bmc_cnt text NOT NULL,
    pd_code text NOT NULL,
    tsc_pdcodesub text NOT NULL,
    cancelcount integer NOT NULL,
    pt_no text NOT NULL,
    ptc_name text,
    bm_no text,
    bmd_date timestamp NOT NULL,
    mainprocedure text,
    subprocedure text,
    pdc_desc text,
    preresult text,
    postresult text,
    cancelreason text,
    correctiveaction text,
    preventiveaction text,
    closeduscode text,
    ip text,
    closeddate timestamp,
    mhcode text,
    PRIMARY KEY (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, cancelcount)
);
