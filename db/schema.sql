-- The tables and columns that WFP32XRechnungExport reads, and the procedure
-- wfp32_RECH_XRECHNUNG_SEL that hands it the XRechnung header and lines of an invoice.
-- HEADERRECH holds the header fields under their XRechnung names (BT1 is R_NAME, the invoice number).
CREATE TABLE HEADERRECH (
    ID int NOT NULL PRIMARY KEY,
    R_NAME nvarchar(50) NULL,
    BT2 date NULL, BT3 nvarchar(10) NULL, BT5 nvarchar(3) NULL, BT7 date NULL, BT9 date NULL,
    BT10 nvarchar(100) NULL, BT20 nvarchar(500) NULL, BT22 nvarchar(500) NULL,
    BT27 nvarchar(100) NULL, BT29 nvarchar(100) NULL, BT31 nvarchar(50) NULL, BT32 nvarchar(50) NULL,
    BT34 nvarchar(100) NULL, BT35 nvarchar(100) NULL, BT37 nvarchar(100) NULL, BT38 nvarchar(20) NULL,
    BT40 nvarchar(2) NULL, BT41 nvarchar(100) NULL, BT42 nvarchar(50) NULL, BT43 nvarchar(100) NULL,
    BT44 nvarchar(100) NULL, BT45 nvarchar(100) NULL, BT46 nvarchar(50) NULL, BT48 nvarchar(50) NULL,
    BT49 nvarchar(100) NULL, BT50 nvarchar(100) NULL, BT52 nvarchar(100) NULL, BT53 nvarchar(20) NULL,
    BT55 nvarchar(2) NULL, BT56 nvarchar(100) NULL, BT58 nvarchar(100) NULL, BT72 date NULL,
    BT81 nvarchar(10) NULL, BT83 nvarchar(100) NULL, BT84 nvarchar(50) NULL, BT85 nvarchar(100) NULL,
    BT86 nvarchar(50) NULL
)
GO
-- One row per invoice line, under the XRechnung names of the line fields.
CREATE TABLE HEADERRECH_POS (
    ID int NOT NULL PRIMARY KEY,
    ID_HEADERRECH int NOT NULL,
    BT118 nvarchar(10) NULL, BT129 float NULL, BT130 nvarchar(10) NULL, BT131 float NULL,
    BT136 float NULL, BT138 nvarchar(100) NULL, BT139 float NULL, BT146 float NULL,
    BT152 float NULL, BT153 nvarchar(100) NULL, BT154 nvarchar(500) NULL, BT155 nvarchar(50) NULL
)
GO
CREATE TABLE strings (
    ID int NOT NULL PRIMARY KEY,
    string_fix_D nvarchar(500) NULL,
    string_cust_D nvarchar(500) NULL,
    string_cust_LV_D nvarchar(500) NULL
)
GO
CREATE TABLE T_KAT_ADRESS (
    ID int NOT NULL PRIMARY KEY,
    LANG nvarchar(100) NULL
)
GO
CREATE TABLE acl (
    ID int NOT NULL PRIMARY KEY,
    ID_ACL_0 int NULL, ID_ACL_1 int NULL, ID_ACL_2 int NULL, ID_ACL_3 int NULL, ID_ACL_4 int NULL
)
GO
CREATE TABLE users (
    ID int NOT NULL PRIMARY KEY,
    LANGUAGE nvarchar(10) NULL
)
GO
CREATE PROCEDURE wfp32_RECH_XRECHNUNG_SEL
    @pID_HEADERRECH int,
    @pType nvarchar(50)
AS
IF @pType = 'Rechnungsdaten'
BEGIN
    SELECT R_NAME AS BT1, BT2, BT3, BT5, BT7, BT9, BT10, BT20, BT22, BT27, BT29, BT31, BT32, BT34,
        BT35, BT37, BT38, BT40, BT41, BT42, BT43, BT44, BT45, BT46, BT48, BT49, BT50, BT52, BT53,
        BT55, BT56, BT58, BT72, BT81, BT83, BT84, BT85, BT86
    FROM HEADERRECH WHERE ID = @pID_HEADERRECH
END
ELSE IF @pType = 'Rechnungspositionen'
BEGIN
    SELECT BT118, BT129, BT130, BT131, BT136, BT138, BT139, BT146, BT152, BT153, BT154, BT155
    FROM HEADERRECH_POS WHERE ID_HEADERRECH = @pID_HEADERRECH ORDER BY ID
END
GO
