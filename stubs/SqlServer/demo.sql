-- Demo data for the SQL Server stand-in (T-SQL, batches split by GO, USE switches the catalog).
-- Sunrise Pharmacy, a small pharmacy on product RPOS7: shop, employees (login Admin / admin), alert configuration,
-- items, customers, today's bills and tenders, an appointment and an AMC contract. Each run resets
-- these tables; TA_ORDERNO and the other alert client tables are left to the program.
GO
USE RPOS7
GO
DELETE FROM MED_SHOP_MAST; DELETE FROM MED_COMPANY; DELETE FROM GSTSTATEMASTER; DELETE FROM MED_SEQ_MAST;
DELETE FROM RSM_EMPLOYEE_MASTER; DELETE FROM RSM_MENU_MASTER; DELETE FROM TBL_WR_MENUS; DELETE FROM ALERT_CONFIG_DTL;
DELETE FROM ALERT_MESSAGE_CONFIG; DELETE FROM ALERT_MESSAGE_FIELDNAME; DELETE FROM ALERT_MESSAGE_IDENTIFIER; DELETE FROM ALERT_QRY_EXEC;
DELETE FROM TA_EMAIL_ALERTS; DELETE FROM TA_EMP_EMAILALERT; DELETE FROM TA_MASTERS_LIST; DELETE FROM TA_MAIL_DOMAIN_SETTINGS;
DELETE FROM TA_MAIL_SETTINGS; DELETE FROM MED_ITEM_HDR; DELETE FROM MED_CUSTOMER_MAST; DELETE FROM MED_SUPPLIER_MAST;
DELETE FROM MED_BILL_HDR; DELETE FROM MED_BILL_DTL; DELETE FROM MED_TENDER; DELETE FROM MED_TENDER_HDR; DELETE FROM MED_TENDER_DTL;
DELETE FROM TBL_APP_TICKET_HDR; DELETE FROM TBL_APP_TICKET_DTL; DELETE FROM SRV_ASSET_DTL; DELETE FROM SRV_ASSET_AMC_DTL;
GO
-- The shop name ('Sunrise Pharmacy') and product code ('RPOS7') are stored encoded, as the POS keeps them
-- (fnencrypt with the key the program decodes them with). Order number: RPOS7DEMO0000012345.
INSERT INTO MED_SHOP_MAST VALUES (N'¢ÊÀÑ­¸¨r©¸µ»¼¯ÂÄ', N'¡¥¡²{', 'RPOS7-DEMO0-00001-2345', 'No. 12 Market Road', 'Anna Nagar', 'Chennai', 33, 1, 1, '33AAACD1234F1Z5');
INSERT INTO MED_COMPANY VALUES (1, 'Sunrise Pharmacy Pvt Ltd');
INSERT INTO GSTSTATEMASTER VALUES (33, 'Tamil Nadu'), (29, 'Karnataka');
INSERT INTO MED_SEQ_MAST VALUES ('ALERTINST', 0), ('DEMOMODE', 0);
-- Passwords are MD5 hex digests of admin, manager, cashier; the cashier has no valid e-mail address
INSERT INTO RSM_EMPLOYEE_MASTER VALUES (1, 'Admin', '21232f297a57a5a743894a0e4a801fc3', 'admin@sunrise-pharmacy.example', 'A', 'ADMIN', 0),
    (2, 'Manager', '1d0258c2440a8d19e716292b231e3190', 'manager@sunrise-pharmacy.example', 'A', 'MANAGER', 0),
    (3, 'Cashier', '6ac2470ed8ccf204fd5ff89b32a355cf', 'cashier', 'A', 'CASHIER', 0);
INSERT INTO RSM_MENU_MASTER VALUES ('1001', 'Sales Report', 'rep_sales', 'D', 1), ('1002', 'Stock Report', 'rep_stock', 'D', 1), ('2001', 'Billing', 'bill', 'M', 1);
INSERT INTO TBL_WR_MENUS VALUES ('Sales Report', 1001), ('Stock Report', 1002), ('Billing', 0);
GO
-- Alert configuration: the tags the POS writes into ALERT_PRODUCT_NOTIFY, the query giving each
-- message's values (PARM1 = the tag's value) and the identifiers the e-mail templates use.
INSERT INTO ALERT_CONFIG_DTL VALUES (1, 'BILLSAVE', 'Bill saved'), (2, 'ZEROSTOCK', 'Zero stock'), (3, 'MINSTOCK', 'Minimum stock'),
    (4, 'MAXSTOCK', 'Maximum stock'), (5, 'LOYALTY', 'Loyalty points'), (6, 'BDAY', 'Customer birthday'), (7, 'WDAY', 'Customer wedding anniversary'),
    (60, 'DAYSALES', 'Sales amount of the day');
INSERT INTO ALERT_MESSAGE_CONFIG VALUES
    (1, 5, 'Thank you for shopping', 'select mcm_cust_name as CUSTNAME, mcm_phone2 as PHONE, mbh_net_amt as AMOUNT, mcm_email as EMAIL from med_bill_hdr inner join med_customer_mast on mbh_bill_cust_code = mcm_cust_code where mbh_bill_no = PARM1'),
    (2, 5, 'Zero stock', 'select mih_item_name as ITEMNAME, mih_item_tot_stock as STOCK from med_item_hdr where mih_item_code = PARM1'),
    (3, 5, 'Minimum stock', 'select mih_item_name as ITEMNAME, mih_item_tot_stock as STOCK from med_item_hdr where mih_item_code = PARM1'),
    (4, 5, 'Maximum stock', 'select mih_item_name as ITEMNAME, mih_item_tot_stock as STOCK from med_item_hdr where mih_item_code = PARM1'),
    (5, 5, 'Loyalty', 'select mcm_cust_name as CUSTNAME, mcm_phone2 as PHONE from med_customer_mast where mcm_cust_code = PARM1'),
    (6, 5, 'Birthday', 'select mcm_cust_name as CUSTNAME, mcm_phone2 as PHONE from med_customer_mast where mcm_cust_code = PARM1'),
    (7, 5, 'Anniversary', 'select mcm_cust_name as CUSTNAME, mcm_phone2 as PHONE from med_customer_mast where mcm_cust_code = PARM1');
INSERT INTO ALERT_MESSAGE_FIELDNAME VALUES (1, 1, 5, 'CUSTNAME'), (2, 1, 5, 'PHONE'), (3, 1, 5, 'AMOUNT'), (4, 1, 5, 'EMAIL'),
    (5, 2, 5, 'ITEMNAME'), (6, 2, 5, 'STOCK'), (7, 3, 5, 'ITEMNAME'), (8, 3, 5, 'STOCK'), (9, 4, 5, 'ITEMNAME'), (10, 4, 5, 'STOCK'),
    (11, 5, 5, 'CUSTNAME'), (12, 5, 5, 'PHONE'), (13, 6, 5, 'CUSTNAME'), (14, 6, 5, 'PHONE'), (15, 7, 5, 'CUSTNAME'), (16, 7, 5, 'PHONE');
INSERT INTO ALERT_MESSAGE_IDENTIFIER VALUES (1, 1, '@CUSTNAME', 'CustomerName', 'CONTACT_NAME'), (1, 2, '@PHONE', 'Mobile', 'CONTACT_TEL'),
    (1, 3, '@AMOUNT', 'BillAmount', 'AMOUNT'), (1, 4, '@EMAIL', 'EmailId', 'EMAILID'),
    (2, 5, '@ITEMNAME', 'ItemName', 'ITEM_NAME'), (2, 6, '@STOCK', 'Stock', 'STOCK'), (3, 7, '@ITEMNAME', 'ItemName', 'ITEM_NAME'), (3, 8, '@STOCK', 'Stock', 'STOCK'),
    (4, 9, '@ITEMNAME', 'ItemName', 'ITEM_NAME'), (4, 10, '@STOCK', 'Stock', 'STOCK'), (5, 11, '@CUSTNAME', 'CustomerName', 'CONTACT_NAME'),
    (5, 12, '@PHONE', 'Mobile', 'CONTACT_TEL'), (6, 13, '@CUSTNAME', 'CustomerName', 'CONTACT_NAME'), (6, 14, '@PHONE', 'Mobile', 'CONTACT_TEL'),
    (7, 15, '@CUSTNAME', 'CustomerName', 'CONTACT_NAME'), (7, 16, '@PHONE', 'Mobile', 'CONTACT_TEL');
INSERT INTO ALERT_QRY_EXEC VALUES (60, 5, 'isnull(sum(mbh_net_amt),0)', 'AMOUNT', 'med_bill_hdr',
    'convert(varchar(8),mbh_bill_date,112)=convert(varchar(8),getdate(),112) and mbh_bill_status<>''C''', NULL);
INSERT INTO TA_EMAIL_ALERTS VALUES (1, 'C', 'Y', 'Dear <<CUSTOMERNAME>>, thank you for shopping with us. Your bill amount is <<BILLAMOUNT>>.'),
    (3, 'E', 'Y', 'Dear <<EMPLOYEENAME>>, the stock of <<ITEMNAME>> is <<STOCK>>, below its minimum level.'),
    (6, 'C', 'N', 'Happy birthday, <<CUSTOMERNAME>>!');
INSERT INTO TA_EMP_EMAILALERT VALUES (3, 2);
INSERT INTO TA_MASTERS_LIST VALUES
    (1, 'CUSTOMER', 'med_customer_mast', 'mcm_cust_code~~mcm_cust_name~~mcm_phone2~~mcm_bdate', 'select mcm_cust_code, mcm_cust_name, mcm_phone2, mcm_bdate from med_customer_mast', NULL, 'mcm_cust_code', NULL),
    (2, 'ITEM', 'med_item_hdr', 'mih_item_code~~mih_item_name~~mih_item_tot_stock', 'select mih_item_code, mih_item_name, mih_item_tot_stock from med_item_hdr', NULL, 'mih_item_code', NULL);
-- The e-mail sender account (password 'secret', stored encoded as the program decodes it)
SET IDENTITY_INSERT TA_MAIL_DOMAIN_SETTINGS ON;
INSERT INTO TA_MAIL_DOMAIN_SETTINGS (TMDS_ID, TMDS_DOMAIN, TMDS_SMTPSER, TMDS_POP3SER, TMDS_PORT, TMDS_SSL, TMDS_SMTPPORT, TMDS_POP3_SSL, TMDS_SMTP_SSL, TMDS_POP3PORT)
    VALUES (1, 'sunrise-pharmacy.example', 'smtp.sunrise-pharmacy.example', 'pop.sunrise-pharmacy.example', '25', '0', '25', '0', '0', '110');
SET IDENTITY_INSERT TA_MAIL_DOMAIN_SETTINGS OFF;
SET IDENTITY_INSERT TA_MAIL_SETTINGS ON;
INSERT INTO TA_MAIL_SETTINGS (TA_ID, TA_ACCNAME, TA_DOMAIN, TA_USERNAME, TA_PASSWD, TA_MAILADDR, TA_DOMAIN_ID, TA_ISACTIVE)
    VALUES (1, 'Sunrise Pharmacy', 'sunrise-pharmacy.example', 'alerts', N'´§°·³È', 'alerts@sunrise-pharmacy.example', 1, 1);
SET IDENTITY_INSERT TA_MAIL_SETTINGS OFF;
GO
-- Items (101 at zero stock, 102 below its minimum, 103 above its maximum), customers (Anita's
-- birthday and Ravi's wedding anniversary are today), a supplier.
INSERT INTO MED_ITEM_HDR (MIH_ITEM_CODE, MIH_ITEM_NAME, MIH_ITEM_TOT_STOCK, MIH_ITEM_MIN_QTY, MIH_ITEM_MAX_QTY)
    VALUES (101, 'Paracetamol 500mg', 0, 10, 500), (102, 'Cough Syrup 100ml', 5, 10, 200), (103, 'Vitamin C Tablets', 600, 20, 500);
INSERT INTO MED_CUSTOMER_MAST (MCM_CUST_CODE, MCM_CUST_NAME, MCM_PHONE2, MCM_EMAIL, MCM_BDATE, MCM_MAR_DATE, MCM_ALLOW_LOYALTY, MCM_LOYALTY_ALLOWED)
    VALUES (1, 'Anita Sharma', '9876500001', 'anita@demo-customer.example', DATEADD(year, -30, CONVERT(varchar(8), GETDATE(), 112)), '2010-06-15', 1, 1),
    (2, 'Ravi Kumar', '9876500002', 'ravi@demo-customer.example', '1985-03-12', DATEADD(year, -5, CONVERT(varchar(8), GETDATE(), 112)), 0, 0),
    (3, 'Walk-in Customer', '', '', NULL, NULL, 0, 0);
INSERT INTO MED_SUPPLIER_MAST (MSUP_SUPP_CODE, MSUP_SUPP_NAME) VALUES (1, 'Sun Pharma Distributors');
GO
-- Today's bills: 1001 (Anita: 6 x 101 at 10 in units of 2, 2 x 102 at 80), 1002 (Ravi: 3 x 103 at 25),
-- 1003 cancelled; tenders Cash 225, Card 40 (Credit Note is hidden).
INSERT INTO MED_BILL_HDR VALUES (1001, CONVERT(varchar(8), GETDATE(), 112), 'S', 1, 190), (1002, CONVERT(varchar(8), GETDATE(), 112), 'S', 2, 75),
    (1003, CONVERT(varchar(8), GETDATE(), 112), 'C', 3, 10);
INSERT INTO MED_BILL_DTL VALUES (1001, 101, 6, 2, 10), (1001, 102, 2, 1, 80), (1002, 103, 3, 1, 25), (1003, 101, 1, 1, 10);
INSERT INTO MED_TENDER VALUES (1, 'Cash', 1), (2, 'Card', 2), (3, 'Credit Note', 3);
INSERT INTO MED_TENDER_HDR VALUES (1, 0), (2, 0), (3, 1);
INSERT INTO MED_TENDER_DTL VALUES (1001, 1, 'SA', 150), (1001, 2, 'SA', 40), (1002, 1, 'SA', 75);
-- An appointment two hours after the data was loaded, and an AMC contract ending a month from today
INSERT INTO TBL_APP_TICKET_HDR VALUES (1, 1, 'Anita Sharma', '9876500001');
INSERT INTO TBL_APP_TICKET_DTL VALUES (1, 1, 101, DATEADD(hour, 2, CONVERT(varchar(16), GETDATE(), 120)), 30, 250);
INSERT INTO SRV_ASSET_DTL VALUES (1, 1, 103);
INSERT INTO SRV_ASSET_AMC_DTL VALUES (1, DATEADD(month, 1, CONVERT(varchar(8), GETDATE(), 112)));
GO
USE RPOS7TracDB
GO
DELETE FROM MED_SEQ_MAST;
INSERT INTO MED_SEQ_MAST VALUES ('ALERTINST', 0), ('DEMOMODE', 0);
GO
