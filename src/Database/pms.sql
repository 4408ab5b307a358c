-- Schema of pms4.accdb (and the user log pmsur4.accdb) as an SQLite file for the Access stand-in.
-- Dates are stored as 'yyyy-MM-dd HH:mm:ss' text in DATETIME columns, Yes/No as 0/1 in BOOLEAN columns.
CREATE TABLE company (yearfrom DATETIME, yearto DATETIME, prefix TEXT);
CREATE TABLE CompanyList (Product BOOLEAN, Batchno BOOLEAN, Sno BOOLEAN, Sdate BOOLEAN, Invno BOOLEAN, Invdate BOOLEAN, Party BOOLEAN, Mrp BOOLEAN, Netrate BOOLEAN, disper BOOLEAN, Scheme BOOLEAN, Type BOOLEAN);
CREATE TABLE parameter (batchprintname TEXT, BillSeriesSize INTEGER, multidiscount BOOLEAN, BATCHTOPRINT TEXT);
CREATE TABLE parameter2 (FieldName1 TEXT, FieldValue1 INTEGER, FiledValue2 TEXT, FiledUsedName TEXT);
CREATE TABLE Report (Sno INTEGER, reportname TEXT, xreportname TEXT, DefColPos TEXT, DefColWidth TEXT);
CREATE TABLE Cusparty (cuspartyno INTEGER, ReportName TEXT, Textvalue TEXT, Checkbox BOOLEAN, Grid1 TEXT, Grid2 TEXT, Grid3 TEXT, Grid4 TEXT);
CREATE TABLE USERLOG (Username TEXT, Udate DATETIME, Utime DATETIME, Rtype TEXT, Recno TEXT, Cname TEXT, ValueText TEXT);
CREATE TABLE temp1 (dlong INTEGER, dlong1 DOUBLE);

CREATE TABLE state (stateno INTEGER, statename TEXT);
CREATE TABLE area (areano INTEGER, areaname TEXT, stateno INTEGER);
CREATE TABLE district (districtno INTEGER, districtname TEXT, areano INTEGER);
CREATE TABLE party (pcode INTEGER, pname TEXT, address1 TEXT, address2 TEXT, city TEXT, phone1 TEXT, phone2 TEXT, bstno TEXT, accounttype INTEGER, supplier BOOLEAN, partydistrict INTEGER, P_LastInvno TEXT, P_LastInvdate DATETIME);
CREATE TABLE [group] (gno INTEGER, groupname TEXT, SpecialRemarks TEXT);
CREATE TABLE unit (unitno INTEGER, subhead1 TEXT);
CREATE TABLE product (pno1 INTEGER, pno INTEGER, pname TEXT, company INTEGER, groupname TEXT, unit INTEGER, pack1 DOUBLE, pack2 DOUBLE, mfg TEXT, mrp DOUBLE, minimum DOUBLE, maximum DOUBLE, purchasetax DOUBLE, ScheduleH BOOLEAN);
CREATE TABLE Prodsupplier (pno1 INTEGER, pcode INTEGER, company INTEGER);
CREATE TABLE discount (partycode INTEGER, prodcode INTEGER, groupname TEXT, cash DOUBLE, credit DOUBLE, lessby DOUBLE);
CREATE TABLE stock (pno1 INTEGER, pno2 INTEGER, batchno TEXT, expdate DATETIME, quantity DOUBLE, mrp DOUBLE, salerate DOUBLE, purchaserate DOUBLE, scheme TEXT, discount DOUBLE);
CREATE TABLE prodstockopening (pno1 INTEGER, batchno TEXT, godownname TEXT, quantity DOUBLE, quantityfree DOUBLE);
CREATE TABLE Doctor (sno INTEGER, pname TEXT, address1 TEXT, address2 TEXT, city TEXT, phone1 TEXT, qualification TEXT, regno TEXT, specname TEXT);

CREATE TABLE purchase (sno TEXT, sdate DATETIME, invno TEXT, invdate DATETIME, type TEXT, pcode INTEGER, autoinc INTEGER, gross DOUBLE, paid DOUBLE, remarks TEXT);
CREATE TABLE purchasedetail (sno TEXT, pno1 INTEGER, batchno TEXT, qtybilled DOUBLE, qtyfree DOUBLE, qtyrepl DOUBLE, purchaserate DOUBLE, excise DOUBLE, mrp DOUBLE, netrate DOUBLE, discountper DOUBLE, discountamount DOUBLE, taxper DOUBLE, tax DOUBLE, scheme TEXT, lotqty DOUBLE, godownname TEXT, proddetail TEXT);
CREATE TABLE PurReturnDetail (creditno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);
CREATE TABLE transferin (sno TEXT, sdate DATETIME, invno TEXT, invdate DATETIME, type TEXT, pcode INTEGER, autoinc INTEGER, gross DOUBLE, paid DOUBLE, remarks TEXT, postinginreport BOOLEAN);
CREATE TABLE transferindetail (sno TEXT, pno1 INTEGER, batchno TEXT, qtybilled DOUBLE, qtyfree DOUBLE, qtyrepl DOUBLE, purchaserate DOUBLE, excise DOUBLE, mrp DOUBLE, netrate DOUBLE, discountper DOUBLE, discountamount DOUBLE, taxper DOUBLE, tax DOUBLE, scheme TEXT, lotqty DOUBLE, godownname TEXT, proddetail TEXT);
CREATE TABLE TinReturnDetail (creditno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);

CREATE TABLE sale (invno TEXT, invdate DATETIME, type TEXT, pcode INTEGER, doctorno INTEGER, address1 TEXT, address2 TEXT, csno INTEGER, gross DOUBLE, remarks TEXT);
CREATE TABLE saledetail (invno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE, rate DOUBLE, excise DOUBLE, amount DOUBLE, discount DOUBLE, discountper DOUBLE, scheme TEXT, productpos TEXT, batchtoprint TEXT, batchtoprint2 TEXT, proddetail TEXT, godownname TEXT);
CREATE TABLE salesreturndetail (creditno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);
CREATE TABLE transferout (invno TEXT, invdate DATETIME, type TEXT, pcode INTEGER, doctorno INTEGER, address1 TEXT, address2 TEXT, csno INTEGER, gross DOUBLE, remarks TEXT, postinginreport BOOLEAN);
CREATE TABLE transferoutdetail (invno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE, rate DOUBLE, amount DOUBLE, discount DOUBLE, discountper DOUBLE, scheme TEXT, productpos TEXT, batchtoprint2 TEXT, proddetail TEXT, godownname TEXT);
CREATE TABLE toutreturndetail (creditno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);

CREATE TABLE credit (creditno TEXT, creditdate DATETIME, pcode INTEGER, csno INTEGER, remarks TEXT);
CREATE TABLE creditdetail (creditno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);
CREATE TABLE debit (creditno TEXT, creditdate DATETIME, pcode INTEGER, csno INTEGER, gross DOUBLE, remarks TEXT);
CREATE TABLE debitdetail (creditno TEXT, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);
CREATE TABLE replacein (creditno INTEGER, creditdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE replaceindetail (creditno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);
CREATE TABLE replaceout (invno INTEGER, invdate DATETIME, creditno INTEGER, creditdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE replaceoutdetail (invno INTEGER, creditno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, quantityfree DOUBLE, rate DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);

CREATE TABLE hold (invno INTEGER, invdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE holddetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, rate DOUBLE, amount DOUBLE, godownname TEXT);
CREATE TABLE surplus (invno INTEGER, invdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE surplusdetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, rate DOUBLE, amount DOUBLE, godownname TEXT);
CREATE TABLE breakage (invno INTEGER, invdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE breakagedetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, rate DOUBLE, amount DOUBLE, godownname TEXT);
CREATE TABLE shortage (invno INTEGER, invdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE shortagedetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, rate DOUBLE, amount DOUBLE, godownname TEXT);
CREATE TABLE release (invno INTEGER, invdate DATETIME, pcode INTEGER, remarks TEXT);
CREATE TABLE releasedetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, rate DOUBLE, amount DOUBLE, godownname TEXT);
CREATE TABLE sample (invno INTEGER, invdate DATETIME, pcode INTEGER, csno INTEGER, remarks TEXT, postinginreport BOOLEAN);
CREATE TABLE sampledetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE, rate DOUBLE, amount DOUBLE, godownname TEXT);
CREATE TABLE pack (invno INTEGER, invdate DATETIME, pcode INTEGER, autoinc INTEGER, remarks TEXT, convert BOOLEAN, Convert_Tout BOOLEAN);
CREATE TABLE packdetail (invno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE, convqty DOUBLE, conv_inv TEXT, rate DOUBLE, amount DOUBLE, batchtoprint2 TEXT, godownname TEXT);
CREATE TABLE packreturndetail (creditno INTEGER, pno1 INTEGER, batchno TEXT, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, status TEXT, godownname TEXT);
CREATE TABLE challan (sno INTEGER, sdate DATETIME, invno TEXT, invdate DATETIME, pcode INTEGER, autoinc INTEGER, remarks TEXT, convert BOOLEAN);
CREATE TABLE challandetail (sno INTEGER, pno1 INTEGER, batchno TEXT, qtybilled DOUBLE, qtyfree DOUBLE, qtyrepl DOUBLE, convqty DOUBLE, actualrate DOUBLE, total DOUBLE, godownname TEXT);
CREATE TABLE processing (processingname INTEGER, dateofprocessing DATETIME, remarks TEXT);
CREATE TABLE processingindetail (processingname INTEGER, INpno1 INTEGER, INpno1qty DOUBLE, rate DOUBLE, batchno TEXT, godownname TEXT);
CREATE TABLE processingoutdetail (processingname INTEGER, outpno1 INTEGER, outpno1qty DOUBLE, rate DOUBLE, batchno TEXT, godownname TEXT);

CREATE TABLE RegularCust (sno INTEGER, sdate DATETIME, fromdate DATETIME, todate DATETIME, pcode INTEGER, doctorno INTEGER, noitem INTEGER, remarks TEXT);
CREATE TABLE RegularCustdetail (sno INTEGER, pno1 INTEGER, quantity DOUBLE, fordays DOUBLE);
CREATE TABLE Commission (sno INTEGER, doctor INTEGER, fromdate DATETIME, todate DATETIME);
CREATE TABLE Commissiondetail (sno INTEGER, pno1 INTEGER, company INTEGER, gno TEXT, commissionper DOUBLE, commissionamt DOUBLE);
CREATE TABLE companyorder (sno INTEGER, date DATETIME);
CREATE TABLE companyorderdetail (sno INTEGER, pno1 INTEGER);
CREATE TABLE OrderGenTemp (pno1 INTEGER, qty DOUBLE, remarks TEXT, odate DATETIME, ordered BOOLEAN);
CREATE TABLE Voucherdetail (pcode INTEGER, mdate DATETIME, dramount DOUBLE);

CREATE TABLE patient (regno TEXT, patientname TEXT, fatherhusbandname TEXT, address TEXT, city TEXT, sex TEXT, agetext TEXT, weight TEXT);
CREATE TABLE doctorprescription (sno TEXT, sdate DATETIME, regno TEXT, doctorname INTEGER, problem TEXT, diagnosis TEXT, prescription TEXT, consultfees DOUBLE, validdays INTEGER, nextvisitdate DATETIME);
CREATE TABLE prescriptionDiagnosisDetail (sno TEXT, diagnosisName TEXT, diagnosisValue TEXT);
CREATE TABLE Dosage (dosageno INTEGER, dosagename TEXT);
CREATE TABLE medicineRecommended (sno TEXT, medicinename INTEGER, dosage INTEGER, noofdays INTEGER);
CREATE TABLE money (mno INTEGER, mdate DATETIME);
CREATE TABLE adjustvalue (fromno INTEGER, tono TEXT, totype TEXT);
