-- Tables and columns the page's Domain classes read and write (PostgreSQL).
CREATE TABLE tax (
    tx_code      varchar(10) PRIMARY KEY,
    txc_desc     varchar(60) NOT NULL,
    txn_salper   numeric(6,2) NOT NULL DEFAULT 0,
    txn_cessper  numeric(6,2) NOT NULL DEFAULT 0
);

CREATE TABLE hospital (
    mhc_code                    varchar(10) PRIMARY KEY,
    mhc_decimal                 int NOT NULL DEFAULT 2,
    mhc_taxonnet                char(1),
    mhc_phtaxcalcinpatientmode  char(1),
    mhc_niltxcode               varchar(10) REFERENCES tax,
    mhc_itmgst                  char(1),
    mhc_authoritymand           char(1) NOT NULL DEFAULT 'N',
    mhc_categorymand            char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE outlet (
    ou_code                  varchar(10) PRIMARY KEY,
    ou_name                  varchar(60) NOT NULL,
    ou_cessper               numeric(6,2) NOT NULL DEFAULT 0,
    ou_blockbillafterverify  boolean NOT NULL DEFAULT false
);

-- The issue counter of an outlet: the next issue number is prefix + (last_no + 1).
CREATE TABLE issue_counter (
    ou_code      varchar(10) PRIMARY KEY REFERENCES outlet,
    pc_cntrcode  varchar(10) NOT NULL,
    prefix       varchar(10) NOT NULL,
    last_no      int NOT NULL DEFAULT 0
);

-- The rights of a user (CMENU_UNIQUEID) in a module.
CREATE TABLE user_menu (
    mhc_code        varchar(10) NOT NULL,
    us_code         varchar(20) NOT NULL,
    module          varchar(10) NOT NULL,
    cmenu_uniqueid  varchar(40) NOT NULL,
    PRIMARY KEY (mhc_code, us_code, module, cmenu_uniqueid)
);

CREATE TABLE doctor (do_code varchar(10) PRIMARY KEY, do_name varchar(60) NOT NULL);
CREATE TABLE surgery (sr_code varchar(10) PRIMARY KEY, src_desc varchar(60) NOT NULL);
CREATE TABLE dis_authority (da_code varchar(10) PRIMARY KEY, dac_desc varchar(60) NOT NULL);
CREATE TABLE dis_category (dc_code varchar(10) PRIMARY KEY, dcc_desc varchar(60) NOT NULL);

-- A patient's discount limit (PTC_CRLIMITPTNO).
CREATE TABLE disc_limit (
    ptc_crlimitptno  varchar(20) PRIMARY KEY,
    limit_amt        numeric(12,2) NOT NULL,
    used_amt         numeric(12,2) NOT NULL DEFAULT 0,
    valid_upto       date NOT NULL
);

CREATE TABLE patient (
    pt_no            varchar(20) PRIMARY KEY,
    sa_code          varchar(10),
    firstname        varchar(60) NOT NULL,
    ptc_ptname       varchar(100) NOT NULL,
    ptc_sex          char(1) NOT NULL,
    ptn_yearage      int NOT NULL DEFAULT 0,
    ptn_monthage     int NOT NULL DEFAULT 0,
    ptn_dayage       int NOT NULL DEFAULT 0,
    ptc_loadd1       varchar(100),
    ptc_loadd2       varchar(100),
    ptc_inhouse      char(1) NOT NULL DEFAULT 'N',
    ptcode           varchar(10),
    ptc_crlimitptno  varchar(20) REFERENCES disc_limit
);

CREATE TABLE admission (
    ip_no             varchar(20) PRIMARY KEY,
    pt_no             varchar(20) NOT NULL REFERENCES patient,
    ou_code           varchar(10) NOT NULL REFERENCES outlet,
    admitdate         timestamp NOT NULL,
    ddate             timestamp,
    do_code           varchar(10) NOT NULL REFERENCES doctor,
    nursing_station   varchar(60) NOT NULL,
    room_type         varchar(60) NOT NULL,
    rmc_desc          varchar(60),
    bd_code           varchar(10) NOT NULL,
    bd_no             varchar(10) NOT NULL,
    ipc_taxreq        char(1) NOT NULL DEFAULT 'N',
    ipd_verifiedupto  timestamp
);

CREATE TABLE customer (cu_code varchar(10) PRIMARY KEY, cuc_name varchar(60) NOT NULL);

CREATE TABLE scheme (
    sc_code       varchar(10) PRIMARY KEY,
    scc_desc      varchar(60) NOT NULL,
    scc_phdacode  varchar(10) REFERENCES dis_authority,
    scc_phdccode  varchar(10) REFERENCES dis_category
);

-- A scheme's co-pay and discount for a medicine; sc_status 'Y' when the scheme covers it.
CREATE TABLE scheme_medicine (
    sc_code         varchar(10) NOT NULL REFERENCES scheme,
    it_code         varchar(20) NOT NULL,
    sc_status       char(1) NOT NULL,
    smn_ipcopayper  numeric(6,2) NOT NULL DEFAULT 0,
    smn_ipdisper    numeric(6,2),
    PRIMARY KEY (sc_code, it_code)
);

-- The insurance of an admission.
CREATE TABLE insurance (
    ins_slno           varchar(20) PRIMARY KEY,
    ip_no              varchar(20) NOT NULL REFERENCES admission,
    inc_desc           varchar(60) NOT NULL,
    cu_code            varchar(10) NOT NULL REFERENCES customer,
    sc_code            varchar(10) REFERENCES scheme,
    ip_coperbasedon    char(1),
    phip_copaymentper  numeric(6,2) NOT NULL DEFAULT 0,
    credit_limit       numeric(12,2) NOT NULL DEFAULT 0
);

-- itc_mrptype: N sold by number, B by box (pack x strip), P by pack of strips.
CREATE TABLE medicine (
    it_code         varchar(20) PRIMARY KEY,
    itc_desc        varchar(100) NOT NULL,
    mcc_stockable   char(1) NOT NULL DEFAULT 'Y',
    mcc_batchrqd    char(1) NOT NULL DEFAULT 'Y',
    itc_breakable   char(1) NOT NULL DEFAULT 'N',
    itn_breakqty    int NOT NULL DEFAULT 0,
    itn_cgstper     numeric(6,2) NOT NULL DEFAULT 0,
    itn_sgstper     numeric(6,2) NOT NULL DEFAULT 0
);

-- One batch of a medicine in an outlet's stock.
CREATE TABLE stock (
    ou_code      varchar(10) NOT NULL REFERENCES outlet,
    it_code      varchar(20) NOT NULL REFERENCES medicine,
    itc_batchno  varchar(20) NOT NULL,
    itd_expdate  date NOT NULL,
    itn_mrp      numeric(12,2) NOT NULL,
    itn_prate    numeric(12,2) NOT NULL,
    itc_purtype  char(1) NOT NULL DEFAULT 'N',
    itc_mrptype  char(1) NOT NULL DEFAULT 'N',
    itn_strip    int NOT NULL DEFAULT 1,
    itn_pack     int NOT NULL DEFAULT 1,
    su_code      varchar(10),
    tx_code      varchar(10) NOT NULL REFERENCES tax,
    itd_docdt    date NOT NULL,
    itc_docno    varchar(20) NOT NULL,
    itc_doctype  varchar(10) NOT NULL,
    itc_slno     varchar(10) NOT NULL,
    itn_qty      numeric(12,2) NOT NULL DEFAULT 0,
    itn_loose    numeric(12,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (ou_code, it_code, itc_batchno)
);

CREATE TABLE issue_header (
    req_no              serial PRIMARY KEY,
    bm_no               varchar(20) NOT NULL,
    ou_code             varchar(10) NOT NULL REFERENCES outlet,
    pc_cntrcode         varchar(10),
    ip_no               varchar(20) NOT NULL REFERENCES admission,
    pt_no               varchar(20) NOT NULL,
    hoc_ptname          varchar(100),
    bmd_date            timestamp NOT NULL,
    do_code             varchar(10),
    bd_code             varchar(10),
    bmc_surgery         varchar(5),
    sr_code             varchar(10),
    da_code             varchar(10),
    dc_code             varchar(10),
    bmc_issuedperson    varchar(60),
    ins_slno            varchar(20),
    cu_code             varchar(10),
    sc_code             varchar(10),
    bmn_gramt           numeric(12,2) NOT NULL DEFAULT 0,
    bmn_disamt          numeric(12,2) NOT NULL DEFAULT 0,
    bmn_disper          numeric(8,2) NOT NULL DEFAULT 0,
    bmn_netamt          numeric(12,2) NOT NULL DEFAULT 0,
    bmn_credit          numeric(12,2) NOT NULL DEFAULT 0,
    rpn_ptpayable       numeric(12,2) NOT NULL DEFAULT 0,
    rpn_finalptpayable  numeric(12,2) NOT NULL DEFAULT 0,
    rpn_totcopayment    numeric(12,2) NOT NULL DEFAULT 0,
    bmn_saletaxch       numeric(12,2) NOT NULL DEFAULT 0,
    bmn_saletaxcr       numeric(12,2) NOT NULL DEFAULT 0,
    bmn_cessch          numeric(12,2) NOT NULL DEFAULT 0,
    bmn_cesscr          numeric(12,2) NOT NULL DEFAULT 0,
    bmc_cgsttotal       numeric(12,2) NOT NULL DEFAULT 0,
    bmc_sgsttotal       numeric(12,2) NOT NULL DEFAULT 0,
    us_code             varchar(20),
    bmc_cancel          char(1) NOT NULL DEFAULT 'N',
    bmc_canreason       varchar(200),
    bmc_canuser         varchar(20),
    bmd_candate         timestamp,
    bmc_refund          char(1) NOT NULL DEFAULT 'N'
);

-- One batch row of an issue.
CREATE TABLE issue_detail (
    req_no             int NOT NULL REFERENCES issue_header,
    bdn_slno           int NOT NULL,
    it_code            varchar(20) NOT NULL REFERENCES medicine,
    itc_batchno        varchar(20) NOT NULL,
    itd_expdate        date,
    itd_docdt          date,
    itc_docno          varchar(20),
    itc_doctype        varchar(10),
    itc_slno           varchar(10),
    itn_strip          int,
    itn_pack           int,
    su_code            varchar(10),
    itc_purtype        char(1),
    itc_mrptype        char(1),
    bdn_qty            numeric(12,2) NOT NULL DEFAULT 0,
    bdn_loose          numeric(12,2) NOT NULL DEFAULT 0,
    itn_mrp            numeric(12,4) NOT NULL DEFAULT 0,
    itn_actmrp         numeric(12,4) NOT NULL DEFAULT 0,
    itn_originalmrp    numeric(12,4) NOT NULL DEFAULT 0,
    itn_prate          numeric(12,2) NOT NULL DEFAULT 0,
    tx_code            varchar(10),
    acttx_code         varchar(10),
    txn_salper         numeric(6,2) NOT NULL DEFAULT 0,
    txn_cessper        numeric(6,2) NOT NULL DEFAULT 0,
    bmn_disamt         numeric(12,2) NOT NULL DEFAULT 0,
    bmn_disper         numeric(8,2) NOT NULL DEFAULT 0,
    bdn_totamount      numeric(12,2) NOT NULL DEFAULT 0,
    bdn_amount         numeric(12,2) NOT NULL DEFAULT 0,
    bmn_saletax        numeric(12,2) NOT NULL DEFAULT 0,
    bmn_cess           numeric(12,2) NOT NULL DEFAULT 0,
    bdn_saletaxch      numeric(12,2) NOT NULL DEFAULT 0,
    bdn_saletaxcr      numeric(12,2) NOT NULL DEFAULT 0,
    bmc_cgstper        numeric(6,2) NOT NULL DEFAULT 0,
    bmc_sgstper        numeric(6,2) NOT NULL DEFAULT 0,
    bmc_cgst           numeric(12,2) NOT NULL DEFAULT 0,
    bmc_sgst           numeric(12,2) NOT NULL DEFAULT 0,
    rpn_copayment      numeric(12,2) NOT NULL DEFAULT 0,
    rpn_copaymentper   numeric(6,2) NOT NULL DEFAULT 0,
    rpc_scheme         char(1),
    pbc_itc_breakable  char(1),
    pbn_itn_breakqty   numeric(12,2) NOT NULL DEFAULT 0,
    mcc_stockable      char(1),
    mcc_batchrqd       char(1),
    bdc_cancel         char(1) NOT NULL DEFAULT 'N',
    bdc_refund         char(1) NOT NULL DEFAULT 'N',
    PRIMARY KEY (req_no, bdn_slno)
);
