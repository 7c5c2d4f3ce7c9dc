' The shared counters, record structures and small text rules that the import, verify and
' export code use (Frm_ExcelUtility pieces, AppStartup, clsImport24). The structures hold the
' fields the callers read and write; a field that is added or compared as a number is a Double,
' a field assigned a converted date a Date, everything else text.
Namespace Global.Activation
    Public NotInheritable Class RowCounter
        ' Running record number of the text file; it is not reset between sections.
        Public Shared GrossIncome As Double
        Public Shared ErrorFlag As Integer
        Public Shared Factor As Double
        Public Shared FormCode As String
        Public Shared ReportYear As Integer
        Public Shared DeductorName As String
        ' Licence database of a multi-user install (server, database, install folder). The maker's
        ' licence database can't be had, so this answers "not licensed": False, without connecting,
        ' and the licence checks' connection (LicenseValidator.ProxyUserName) is left empty.
        Public Shared Function ValidateCode(ByVal server As String, ByVal dbName As String, ByVal folderPath As String) As Boolean
            LicenseValidator.ProxyUserName = ""
            Return False
        End Function

        Public Shared Function chkoffice1(ByVal server As String, ByVal dbName As String, ByVal folderPath As String) As Boolean
            Return ValidateCode(server, dbName, folderPath)
        End Function

        ' Single-user install: the year folder's data file names the licence database on this
        ' machine. As ValidateCode: "not licensed", without connecting.
        Public Shared Function VerifyFile(ByVal dbFilePath As String) As Boolean
            LicenseValidator.ProxyUserName = ""
            Return False
        End Function

        ' A Windows path written with forward slashes, as a file:/// address needs it.
        Public Shared Function ReplaceStr(ByVal text As String) As String
            Return Replace(text, "\", "/")
        End Function

        ' A field of the text file must not hold the field separator or a line break.
        Public Shared Function NormalizeText(ByVal text As String) As String
            If text Is Nothing Then Return ""
            Return Trim(text.Replace(TextHelper.FieldSeparator(), " ").Replace(vbCr, " ").Replace(vbLf, " "))
        End Function

        ' A value picked from a list as "code - description" (a short code before the first dash)
        ' gives its code; other text is kept as it is.
        Public Shared Function NormalizeCode(ByVal text As String) As String
            text = NormalizeText(text)
            Dim i As Integer = text.IndexOf("-"c)
            If i > 0 AndAlso i <= 5 AndAlso Not text.Substring(0, i).Trim().Contains(" ") Then Return text.Substring(0, i).Trim()
            Return text
        End Function

        Public Shared Function ConvertCellText(ByVal text As String) As String
            Return NormalizeText(text)
        End Function
        Public Shared Function FrmHFStr(ByVal text As String) As String
            Return NormalizeText(text)
        End Function
        Public Shared Function FormatCodeValue(ByVal text As String) As String
            Return NormalizeText(text)
        End Function
        Public Shared Function NormalizeCity(ByVal text As String) As String
            Return NormalizeText(text)
        End Function
        Public Shared Function GetCityName(ByVal text As String) As String
            Return NormalizeText(text)
        End Function
        Public Shared Function ConvertCellText2(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function FrmHFRemarks(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function FormatRateValue(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function GetRemittanceCode(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function RemittanceCode(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function GetCountryCode(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function CountryCode(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function
        Public Shared Function NormalizeCountry(ByVal text As String) As String
            Return NormalizeCode(text)
        End Function

    Public Structure Record
        Public Address1, Address2, Address3, Address4, Address5, Amount2, AmountOther, ApprovalNo, AreaCode As String
        Public Areaname, BSR_Code, BsrCode, BuyerPan, CSTDate, CSTNo, CSTRate, CategCode, Category As String
        Public CertificateNo, CessAmount, CessPer, ChallanCin, ChallanDate, ChallanNo, ChallanRef As String
        Public ChallanSerialNo, Challan_Mode, City, Code, Column02, Column03, Column04, Column05, Column06 As String
        Public Column07, Column09, Column1, Column10, Column11, Column12, Column12Text, Column13, Column14 As String
        Public Column14Text, Column15, Column15Text, Column16, Column16Text, Column17, Column17Text As String
        Public Column18, Column19, Column19Text, Column2, Column20, Column20Text, Column21, Column21Text As String
        Public Column22, Column23, Column23Text, Column24, Column24Text, Column24Value, Column25, Column26 As String
        Public Column27, Column28, Column29, Column3, Column30, Column31, Column4, Column47, Column49Value As String
        Public Column5, Column6, Column7, Column8, Column9, CustName, Custcode, DPrice2, Date_Deposit As String
        Public DedDate, DeducteeName, DeducteeType, DeductionDate, DepositDate, Detail1, Detail2, Detail3 As String
        Public DormantEnable, DormantFlag, Dprice1, DtChallan, DupAmount, EduCess, EducationCess As String
        Public ExtractInfo, FatherName, FeeAmount, Field03, Field06, Field07, Field08, Field09, Field10 As String
        Public Field11, Field12, Field13, Field14, Field15, Field16, Field17, Field18, Field19, Field2 As String
        Public Field20, Field21, Field22, Field23, Field24, Field25, Field26, Field27, Field29, Field3 As String
        Public Field30, Field31, Field32, Field33, Field4, Field5, Field6, Field7, Field9, Financialyear As String
        Public FixedText, Flag, FlagText1, FlagText2, FormNo, Fvupchangetype, GRNNo, GodownCode, Godownname As String
        Public GroupCode, HigherEduCess, Interest, InterestAmount, InterestApportioned, ItemCode, ItemText As String
        Public Itemname, LSTDate, LSTNo, Last_KeyPayment, LateFee, Location, MRP, Minmt, MinorHead, Month As String
        Public Narration, Nationality, NatureType, NoBillBillNo, NoBillNo, No_Book_Entries, OHeadId As String
        Public OldHeadId, OtherAmount, OthersApportioned, Pan, PanNo, PartyName, Pay_CIN, Pay_Online_Cnt As String
        Public Pay_Reference, PaymentDate, PaymentMode, PinCode, PkSize, Rate, RateClass, RecordNo As String
        Public RecordType, Rectificationflag, Rectimode, Remarks, Remarks2, ResidentStatus, RevTanno As String
        Public RowIndex, RowRef, SId, SectionCode, SectionId, SerialNo, Staff_EName, StateName, Status As String
        Public StatusCode, Surcharge, SurchargeAmount, TAXType, TaxAmount, TaxableAmount, TdsRate As String
        Public TdsVoucherNo, Tot_TV, Total26Q, TotalDeposited, TransactionCode, UOMCode, Uprice, VATRate As String
        Public Vrdate, account_no, bank_name, batchno, branch, catcode, date_of_birth, date_of_joining As String
        Public date_of_leaving, department, designation, email, father_name, grade, ifsc_code, pan_no As String
        Public phone_no, pin_code, sDODCustGSTIN, sDODFstName, sDODGSTINBuy, sDODLstName, sDODName As String
        Public sDODPANBuy, sDODPanNo, sDODPanNo_New, sDODPurchDt, sDODQty, sDODRRNDt, sDODRRNNo As String
        Public sDODServiceCatg, sDODTCSAmtToBill, sDODTCSGSTAmt, sDODTCSGSTCD, sDODTCSGSTCITDetails As String
        Public sDODTCSGSTRate, sDODTCSSTAmt, sDODTCSSTCD, sDODTCSSTCITDetails, sDODTCSSTRate, sDODTDSCD As String
        Public sDODTDSDt, sDODUPC, sDODUPC2, sNature_Of_Rmtnce, sOrgnl_Doc_Nm, sProdId, sRNGLICNo As String
        Public sServiceFor, sSheetName, sTypeOfProduct, sTypeOfProduct_ExpiryDt, sex, staff_Name, staff_id As String
        Public state, strDeductorSrNo, surRate, tdsExcelAmountDeductedDeclationUnderSection197122 As String
        Public tdsExcelAmountPaidColumn27, tdsExcelAmtCredited11, tdsExcelAmtDeductedFromSalary As String
        Public tdsExcelBSRCodeColumn43, tdsExcelDateOfDepositColumn29, tdsExcelDateOfPayColumn26 As String
        Public tdsExcelDeducteeCodeColumn3, tdsExcelDeductionRateColumn53 As String
        Public tdsExcelEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding, tdsExcelOfPayAllYearColumn54 As String
        Public tdsExcelOfPayExcessColumn55, tdsExcelPaidBaseColumn31, tdsExcelReviseSection12AmtDeducted As String
        Public tdsExcelReviseTdsDeducted194b, tdsExcelReviseTdsDeposited194b, tdsExcelReviseTdsFees16 As String
        Public tdsExcelReviseTdsInterest16, tdsExcelSectionCodeColumn1, tdsExcelTdsDeductedColumn14 As String
        Public tdsExceldeducteeCategoriesColumn9, vrnopref, AmtOfDeduction, AmtOfPayment, AmtPayCredit As String
        Public BookIdenNo, CertDate, CertDtAsy, CertNo, CertNoAsy, ClidRef, Column, Commodity_Code As String
        Public DateOfDeduction, DateOfTDS, DeducteeCountryCode, DeducteePan, DeducteebookCode, DeducterRegNo As String
        Public Diverse_Coefficient, Document_Type_code, DtPayRetCmpl, DtdBook, Duty_Credit_Amount As String
        Public Duty_Credit_Indicator, End_Use, End_Use_Item, End_Use_Percentage, Indoc_Index_number As String
        Public L_Higher14ADetail, Line, MVT, MVT_Field, Measurement_Unit_Code_Additional_Unit, Name As String
        Public NatOfTransaction, Net_Mass, NilDeclFormNum, Original_Code, Overleaf_Document As String
        Public PMC_Report_table, Page, Payment_Method_Code, RatDeduction, RefNo, Reserved, SAD_Box_31_Unit As String
        Public SAD_Box_43, SAD_Box_44, SAD_Box_47_Duty_Tax_Base_Amt, SAD_Box_5, Section, ShortfallDate As String
        Public Special_Indicator, StatementBookType, TanApplyCertPanList, TdsDepositeClBal, TinCardNo As String
        Public TinCardNoFinYear, TypeOfPayment, VAT_Measure, Valuation_Indicator, Valuation_Upshift As String
        Public Value_Information_Index_Number As String
        Public Amount, Balance, Column46Value, RevRecordNo, StockQty, VFPVrno, sSrno As Double
        Public sTypeOfProduct_IssueDate, Amount_Paid_Paid_Adjustment, DetailOfTds, IndvdlHufEntinto As Double
        Public Quantity, SAD_Box_43_Duty_Tax_Measure As Double
    End Structure
    Public Structure SheetRow
        Public AckNo, ActRate, ActionName, ActionType, AddlTcsCollection, Address1, Address2, Address3 As String
        Public Address4, Address5, Address6, AdminId, AggSuppProv28, Amount, AmountPaid, BillDate, BillNo As String
        Public Book, BookEntry, BookEntryFlag, BookMonth, BookYear, Branchname, Buyer_Cd, CId, CertAmount As String
        Public CertificateFlag, CertificateNo, CertificateNumber, Cess, CessAmount, ChallanDate, ChallanNo As String
        Public Cmnt, Code263, Column03, Column05, Column06, Column07, Column09, Column1, Column10, Column11 As String
        Public Column12, Column13, Column14, Column15, Column16, Column17, Column18, Column19, Column2 As String
        Public Column20, Column21, Column22, Column23, Column24, Column25, Column27, Column3, Column30 As String
        Public Column31, Column32, Column33, Column34, Column35, Column36, Column37, Column38, Column39 As String
        Public Column4, Column40, Column41, Column42, Column43, Column44, Column45, Column46, Column47 As String
        Public Column48, Column49, Column5, Column50, Column6, Column7, Column8, Column9, CompanyCode As String
        Public ConcernedAuthorisedPerson, ConsigneeState, ContactNo, Country, CountryCode, DeductedDate As String
        Public DeducteeCategory, DeducteeCode, DeducteeEmail, DeducteeName, DeducteePan, DeducteeType As String
        Public Deductee_AmountTds, Deductee_Amountcess, Deductee_Amountsurcharge, DeductionDate As String
        Public DeductorName_HSN, DeductorTAN, DeductorTan_HSN, DepositDate, Distributor_Cd, DtaaRate, EC As String
        Public EduCess, EducationCess, EmailId, EntryMode, EntryType, ExAmt, ExtraValue1, ExtraValue2 As String
        Public ExtraValue3, FileNumber, FinalTax, Flag, FormNo, Freight, GSTNO_HSN, GainAmount, GrossAmtWt As String
        Public GroupCode, HE, HSN_Cd, HeId, HigherEduCess, Id, IncomeDesc, IncomeTax, ItemCode, ItemText As String
        Public LastChallanNo, LastPAN, LastPanRefNo, LastTaxDeposited, LastTotalDeducted, LastTotalDeposited As String
        Public LastTotalTax, LastTotalTaxDeducted, LastTotalTaxDeposited, LastTotalTds, LedgerName, LinkKey As String
        Public Mode, Month, NRTDS_GrossingUpStatus_Code, Nature_of_Payment_Description, NoBillBillNo, OHead As String
        Public OHeadId, OPFlag, OldPan, OldPanNo, OldPanReference, OtherName, OwnAmnt, OwnerName, PAN As String
        Public PaidAmount, PaidDate, PanNo, PanNumber, PanNumberOld, PanRefNo, PanReference, ParentId As String
        Public PartyName, PaymentAmount, PaymentDate, PhoneNo, PurchasePartyName, Qty, Quantity, Quarter As String
        Public RateValue, ReasonCode, Rebate, RecordNo, RefNo, RefText, Remark, RemarkCode, RemittanceNature As String
        Public RevAmountAsPerBooks_66q, RevAmountPaid_67y, RevAmountofTDSDeposittoGovt, RevAmtpaid_66s As String
        Public RevChallanNo, RevDate, RevDateofPayment, RevDeducteeCode, RevDeductorBranchPANNo As String
        Public RevDeductorBranchTanNo, RevDeduteeBranchPANNo, RevDemandraised As String
        Public RevHigherRateApplicabilityCertiNo, RevINVDate, RevINVNo, RevMinTDS As String
        Public RevOrigDeductorBranchTanNo, RevPaymentCategory, RevRateDifferential As String
        Public RevSectionunderwhichPaymentMade, RevTDSdeducted_68z, RevTDSdeducteenonPAN, RevTDSdeposit_66u As String
        Public RevTDSdeposittoGovt_68x, RevTDSrateminus_68w, RevTDSrateplus, RevTDSreturnQtr As String
        Public RevTaxdeductedat_66t, Revbranchdivisioncode, Revccode, Revcreditonc, Revincome, Revoldtdsmnt As String
        Public RowIndex, RowMode, RowRef, RunningTotal, SB, SId, Section, SectionCode, SectionID As String
        Public SectionInfo, SectionNo, SellerBillingAddress_HSN, SerialNo, SrNo, StaffID, State_HSN, Status As String
        Public StatusValue, SurType_TaxRate, Surcharge, SurchargeAmount, SurchargePer, TDSAmount, TDSBal As String
        Public TDSBal_, TDSCal, TDSDate, TDSRate, TId, Tax, Tax1, TaxAfterSurcharge, TaxAmount, TaxDeposited As String
        Public TaxId, TaxIdNo, TaxRate, Tax_BalCapGain_Int, Tds, TdsVoucherNo, Tds_Surcharge As String
        Public ThresholdAmount, TinNumber, TotTDS, TotalAmnt, TotalCreditToSupp, TotalDeducted As String
        Public TotalDeposited, TotalTax, TotalTaxDeducted, TotalTaxDeposited, TotalTds, Total_Tax As String
        Public TransactionDate, TransporterDeductorName, TypeofFileMovement, Unit, UpdateMode As String
        Public approvedScheme, assessmentYear_Opt, dateTimeBSR, lowerTaxCert_Rate, lowerTaxCert_Sec As String
        Public lowerTaxCert_validFrom, lowerTaxCert_validTill, mDeductorMasterID, panValid_invalid As String
        Public pay_Cr_Acc, res_nonRes_Oth, sec_endDate, sec_startDate, seq, tds_onAmt, totTdsCredited_FCY As String
        Public totalGrossedPayments_FCY, totalPayOrCredToSupp_FCY, vouType As String
        Public ReferenceNo, RevMaterialcodeMiscode, RevTanno As Double
    End Structure
    Public Structure HeaderRecord
        Public ACKNO, ADDRESS, AMOUNT_3, ASSESMENTYEAR, ASSISTANTNAME, AccountCode, AccountName, Accounttype As String
        Public Address1, Address2, Address3, Address4, Address5, AddressChanged, AnnualIncome, Approver As String
        Public B2BFlag, BANKADD, BANKNAME, BR_ADD1, BR_Ag_Reg_Date, BR_BusType, BR_CST_NO, BR_City As String
        Public BR_Country, BR_EMAIL, BR_LBT_NO, BR_PAN_No, BR_PHONE, BR_PRE_BR_NAME, BR_PRE_BR_NO, BR_REG_NO As String
        Public BR_SERVICE_TAX_NO, BR_STARTEGY_DATE, BR_TAN_NO, BR_TYPE, BR_VAT_NO, BR_Zip_Code, Bank_Acccode As String
        Public BankholderName, Batch, Bene_Name, Bene_code, Blank, CHNO, Carrier, Category, Categoty As String
        Public ChalanCount, ChallanDate, ChallanMode, ChallanNo, ChallanOf, ChallanRemarks, Channel, City As String
        Public CityName, Code, Column40, Column42, Column43, Comment, Contact, Counter, Country, Currency As String
        Public DATEDEPOSIT, DATEJOIN, DESIGNATION, [Date], DateStamp, DateText, DdoAddress2, DdoAddress3 As String
        Public DdoBranchCode, DdoCellNo, DdoCity, DdoCode, DdoEmail, DdoName, DdoPincode, DdoStateCode As String
        Public DdoTan, DeductorAddress1, DeductorAddress2, DeductorAddress3, DeductorAddress4 As String
        Public DeductorBranch, DeductorCellNo, DeductorCity, DeductorName, DeductorPincode As String
        Public DeductorStateCode, DeductorType, Department, Description, Destination, DetailCategory As String
        Public DetailCodeText, DetailColumn17, DetailColumn18, DetailColumn19, DetailColumn20 As String
        Public DetailColumn21, DetailColumn22, DetailColumn23, DetailColumn24, DetailColumn26 As String
        Public DetailColumn27, DetailColumn28, DetailColumn29, DetailColumn30, DetailColumn32 As String
        Public DetailColumn33, DetailColumn34, DetailColumn35, DetailColumn36, DetailColumn37 As String
        Public DetailColumn38, DetailColumn40, DetailColumn41, DetailColumn42, DetailColumn43, DetailEndText As String
        Public DetailExtraA, DetailField17, DetailField18, DetailField19, DetailField20, DetailField21 As String
        Public DetailField22, DetailField23, DetailField24, DetailField26, DetailField27, DetailField28 As String
        Public DetailField29, DetailField30, DetailField32, DetailField33, DetailField34, DetailField35 As String
        Public DetailField36, DetailField37, DetailField38, DetailField40, DetailField41, DetailField42 As String
        Public DetailField43, DetailFullPeriod, DetailNote, DetailReference, DetailStartText As String
        Public DetailStateName, DetailStateNameAlt, EMPLOYEENAME, EMPLOYERREFNO, EMPPANNO, Email, Extra As String
        Public FATHERNAME, FC_Acc_Block, FC_BR_DESIG, FC_BR_DISTICT, FC_BR_Inst_Acc_No, FC_BR_Inst_IFSC As String
        Public FC_BR_Inst_Name, FINANCIALYEAR, FINANCIALYEARTEXT, FORMNO, Filename, Group, Heading, IFSCCODE As String
        Public InterestTax, Length2, Lot, Method, Militaryno, Mode, Name2, NatureOfPayment, NonSerCon As String
        Public NonSerPur, Note2, Note3, Note4, Note5, Note6, Note7, Notes, Owner, PANCARDNO, PERIOD, Pallet As String
        Public PanAreacode, PanNo, Passportno, Phone, Pin, PinCode, PortalAckNo, Position, PostalCode As String
        Public Priority, Quantity, Reason, RecordLen, RecordMode, Reference, Region, Remark, ReportName As String
        Public ResponsibleAddress1, ResponsibleAddress2, ResponsibleAddress3, ResponsibleAddress4 As String
        Public ResponsibleAddress5, ResponsibleDesignation, ResponsibleEmail, ResponsibleMobile As String
        Public ResponsibleName, ResponsiblePin, ResponsibleStdCode, Reviewer, Route, Segment, SerCon, SerPur As String
        Public Serial, Stamp, State, Status, StdCode, SubCategory2, SubCategory3, SubCategory4, SubCategory6 As String
        Public Subcategory1, Subcategory5, Summary, TCommafin, TFinan, TOTALCONTR, TRANSFEROTHERPF As String
        Public TSalcount, TTranCount, Tag, Tccace, Terms, Test, Tgencount, Tgendebit, Tgennoncou, Tier As String
        Public TipCount, Tmonthcount, TotalChallanBalance, TotalTax, Trecord, Tsupportfile, Ttotaldrawn As String
        Public UNDERASSESMENT, Website, assesscode, carryforword, checker, chllanNoEari, dateofEarlier As String
        Public deductionmonth, filler, fillername, fvu, naturecode, otherSoruce, othertax, pcodevalue As String
        Public pdateonchallan, sname, srcofptax, totalTds, [error] As String
        Public AMOUNT, AmountValue, Discount, Tax, Total, Volume, Weight As Double
    End Structure
    Public Structure SalaryRow
        Public AG_BR_APPR_DATE, AG_PAN_NO, AadharNo, ActiveDate, AdjustmentAmount, Ag_Co_Status, Ag_Last_tcn As String
        Public Ag_Member_number, Ag_Next_due_date, Ag_Status_Date, Ag_balance, Ag_borrower_acc_number As String
        Public Ag_disbursement_date, Ag_fc_last_run, Ag_last_transaction_date, Ag_loan_application_date As String
        Public Ag_loan_purpose_code, Ag_process_date, Ag_sanction_amt, Ag_sd_acc_number, Ag_sd_acc_type As String
        Public Ag_sd_adjacc_number, Ag_sd_bank, Ag_ver_from, Ag_ver_to, AlBankCharge, AltField17, AltField18 As String
        Public AltField23, AltField24, Amount, Amount1, Amount2, Amount3, Ao_ho, Arrear_House_Property As String
        Public Arrear_Salary, Average, BL_DISTIB_A, BL_DISTRIB_Y, BL_FCIR_PROG, BMS_CO_LAST_CREDIT_TRANS As String
        Public BR_APPR_STATUS, BR_LAST_TRANSC_AMT, BR_LAST_TRANSC_DATE, BR_LAST_TRANSC_MODE As String
        Public BalanceTaxPayable, BankChargesFees, BankChargesOthers, BankCode, Bank_ACC_ECS As String
        Public BankchargeSurcharge, BasicSalary, Basic_Pension, Bonus, BonusAmount, Bonus_Advance As String
        Public Borrower_name, BrBorr_Demand_mode, BrBorr_change_mode, Branch_FC, Branch_Lender_Code As String
        Public CALL_PENDENCY_PRESENT, CBankNum, CHALN_Fee_234E_Amo, CHLN_TaxAmo_Ded1, CHQNo As String
        Public CO_LAST_TRANSC_AMT, CO_LAST_TRANSC_DATE, CO_LAST_TRANSC_MODE, CO_PRESENCE_PENDENCY, CST_DA As String
        Public CST_IT, Category, CcIDD, ChanHealth, ChanInt, ChanSur, ChanTotal, ChapterVIADeduction As String
        Public ChapterVIATotal, Children_Education, Code, Col, Col03, Col06, Col07, Col08, Col09, Col10 As String
        Public Col11, Col12, Col16, Col17, Col17B, Col18, Col18B, Col21, Col22, Col23, Col23B, Col24, Col24B As String
        Public Col25, Col26, Col27, Col28, Col29, Col31, Col34, Col35, Col36, Col37, Col38, Col39, Col41 As String
        Public Col42, Col43, Col44, Col45, Col46, Col47, Col48, Col49, Col51, Col52, Col53, Col54, Col55 As String
        Public Col56, Col57, Col58, Col59, Col60, Col61, Col62, Col63, Col64, Col65, Col66, Col67, Col68 As String
        Public Col69, Col70, Col71, Col72, Col73, Col74, Col75, Col76, Col77, Col78, ColNo, Commission As String
        Public Component1, Component2, Component3, Component4, Component5, Component6, Component7 As String
        Public Component8, Component9, Condclsn, Conveyance, CreditBranch, Cst_AdvTaxPaid, Cst_AmtTaxPay As String
        Public Cst_AnnualPayAadhaar, Cst_BankITNS, Cst_DefaultAmt, Cst_DiffAmt, Cst_EduCess, Cst_FeesSec As String
        Public Cst_FromOth, Cst_GrnTotIncome, Cst_INTROthA, Cst_IT1, Cst_IT2, Cst_IT3, Cst_IT4, Cst_IT5 As String
        Public Cst_IT6, Cst_IT6Amt, Cst_QuaterIncome1, Cst_QuaterIncome2, Cst_QuaterIncome3 As String
        Public Cst_QuaterIncome4, Cst_RegFees, Cst_Sec16b, Cst_Sec16c, Cst_Sec80C, Cst_Sec80C4, Cst_Sec80CCC As String
        Public Cst_Sec80CCCC, Cst_Sec80CCD, Cst_Sec80CCD1B, Cst_Sec80CCD2, Cst_Sec80CCDEmployer As String
        Public Cst_Sec80CCG, Cst_Sec80D, Cst_Sec80DA, Cst_Sec80DDB, Cst_Sec80DDBI, Cst_Sec80E, Cst_Sec80EE As String
        Public Cst_Sec80EEA, Cst_Sec80EEB, Cst_Sec80G, Cst_Sec80GCS, Cst_Sec80GGA, Cst_Sec80QQB As String
        Public Cst_Sec80RRB, Cst_Sec80TTA, Cst_Sec80U, Cst_SecAmt, Cst_SecOthDed, Cst_SecOthers, Cst_SecT As String
        Public Cst_SecTot, Cst_TDSCol, Cst_TDSDed, Cst_TTaxPayable, Cst_TotTaxPaid, Cst_contri As String
        Public CurrentEmployerTds, CustID, DA, DAY_DIS, DAY_DUE, DIS_BAL_DUE_UP_TO_DATE, DIS_BAL_NO_OF_INNST As String
        Public DMD_CO_BR_FOUR_TRANSC_MODE, DMD_CO_LDR_RACTN_AMT, DMD_CO_LDR_RACTN_DATE As String
        Public DMD_FC_LAST_TRANS_AMT, DMD_FC_LAST_TRANS_DATE, DPDayCo, DUE_UP_TO_DATE, DateFrom, DateTo As String
        Public DearnessAllowance, DeductionA, DeductionB, DeductionC, DeductionTyps, Discount, EDU_CESS_DA As String
        Public EDU_CESS_IT, EPF_Arrear, EducationCess, Education_Cess_prev_kst, Educational_Expenses, EmpID As String
        Public Empl_Name, EmployeeName, Employer_PF, EncshmntTyp, EntertainmentAllowance As String
        Public Excess_Deduc_ofTax_Pt_on_ROS, Excessrebate_of_Incometx_on_Ros, Exemption1, Exemption2 As String
        Public Exemption3, Exemption4, Exemption5, Exemption6, Exemption7, Exemption8, Exemption9 As String
        Public FC_LAST_TRANS_MODE, FIELDPARTIAL_CURRENT_MONTH, FIELD_COLLNOTPREPOST_COM As String
        Public FIELD_COLL_TCN_PENDENCY, FIELD_PARTIAL_LAST_YEAR, FIELD_SINGLE_PAYMENT_PARTIAL, FeesAmount As String
        Public Field12, Field17, Field18, Field21, Field22, Field23, Field24, Field25, Field26, Field27 As String
        Public Field28, Field29, Field3, Field31, Field35, Field36, Field37, Field38, Field39, Field40 As String
        Public Field41, Field42, Field43, Field44, Field45, Field46, Field47, Field48, Field49, Field50 As String
        Public Field51, Field52, Field53, Field6, Field61, Field62, Field63, Field64, Field65, Field66 As String
        Public Field7, Field72, Field75, Field76, Field77, Field78, Field8, Field9, FieldName As String
        Public FieldPartial_Pre_Year, FieldSingle_Pay_Partial_Pending, FillerChalanYr, Fix_Adv_income_loss As String
        Public Flat_Rebate_Areasoth_Order_OrdDt, Flat_Rebate_Areasoth_Order_OrdNo, Food, Food_Allow As String
        Public FromDate, FundAverageRate, FundDateFrom, FundDateTo, FundGrossIncome, FundName As String
        Public FundRepaidAmount, FundTaxDeducted, Gr_Tot_Income, Gratuity, Gross, GrossAmount, GrossSalary As String
        Public GrossTotalIncome, Gross_Salary_Rule_Cur_Month, HRA, HeadTDSDepoGond, HigherRateAmount As String
        Public HigherRateFlag, HigherRateTax, HkPrdAdDonationPolGov, HlthFmlyTaxPay, Hostel_Exp As String
        Public HouseLoanIntType, HouseLoanPrincipalAmt, HouseRent, House_Rent_Advance, House_Tax As String
        Public HousingLoanInterest, ICCPnsRlf, IFSC_Code, IPFromHP, IdDeprtProvidentFund, InRate As String
        Public Inc_Capital_Gain_Long_Term, Inc_Capital_Gain_Short_Term, Inc_fm_House_Property As String
        Public Inc_fm_Other_Sources, Incentive, IncomeTax, Income_Fm_Win_Race_Horse, IntCh As String
        Public IntInterestPerLitigation, IntUnearnedIncome8A, InterestAmount, InterestFlag, InterestValue As String
        Public Interest_on_Edu_Loan, Interest_on_HL, Is_SecondHouseProp, LabelAmount, LandlordName1 As String
        Public LandlordName2, LandlordName3, LandlordName4, LandlordPan1, LandlordPan2, LandlordPan3 As String
        Public LandlordPan4, LateFeeAmt, Leave_Encash, Leave_with_Salary, LenderName1, LenderName2 As String
        Public LenderName3, LenderName4, LenderPan1, LenderPan2, LenderPan3, LenderPan4, LoanGroup As String
        Public Loan_acc_number, Long_Term_15_Tax, Long_Term_with_tenPercentage As String
        Public Long_Term_with_twentyPercentage, MC_BS_COACT, MC_BS_PCALL, MC_UNIT_IDEN, MONTHLY_DUE As String
        Public MONTH_DIS, Maintenance_of_Family, Median, MedicalAllowance, Medical_Allow, MinAmount As String
        Public MonthlyEmerAllowance, NABFID1, NABFID2, NABFID3, NABFID4, NABFIT1, NABFIT2, NABFIT3, NABFIT4 As String
        Public NABFIT5, NABFIT6, NABFIT7, Net, NetAmtNonSac, NetAmtOthSources, NetAmtSac, NetTaxPayable As String
        Public Note102, Note103, Note104, Note105, Note106, Note107, Note107Value, Note108, Note109, Note110 As String
        Public Note111, Note112, Note113, Note114, Note115, Note116, Note117, Note117Value, Note118, Note119 As String
        Public Note120, Note121, Note122, Note123, Note124, Note125, Note126, Note127, Note128Date As String
        Public Note129Date, Note130, Note131, Note132, Note133, Note95, Note96, Note96Old, Note97 As String
        Public ODBranch_CO_FC, OD_BR_PRESENT_PENDENCY, OT_Bonus, OthInt, OthPrtHouseLnIntType, Oth_Ded_1 As String
        Public Oth_Ded_2, Oth_Ded_3, Oth_Income, Oth_hon_nam3, OtherAMount, OtherAllowance, OtherAmount1 As String
        Public OtherAmount10, OtherAmount11, OtherAmount12, OtherAmount2, OtherAmount3, OtherAmount4 As String
        Public OtherAmount5, OtherAmount6, OtherAmount7, OtherAmount8, OtherAmount9, OtherIncome As String
        Public Other_Benefits, Other_Salaries, Outstanding_Festival_Advance, PF, PF_Interest, PPP_BMS_DSC As String
        Public PREV_BALANCE, PREV_DISBURSE, PREV_DUE, PREV_PENALTY, PRI_NUMBER, PT, Pan, PanRefNo, Part1 As String
        Public Part2, Part3, PayMode, Pay_Mode, Perquisites, PhrtText, PreviousEmployerTds, Price As String
        Public ProfessionalTax, RA_BL_CHILD, RA_Y_CHILD, Rate, RcvdOthEmp, RecordKey, RefNo, Relief89 As String
        Public Remarks, RentFlag, RentValue, ReportColumn31, ResidentStatus, RunningTotal, SANCTION_CYCle As String
        Public SH_EDU_CESS_DA, SH_EDU_CESS_IT, SH_Edu_Cess_prev_Kst, SMSPP_A_DSC, SalaryColumn10 As String
        Public SalaryColumn11, SalaryColumn12, SalaryColumn16, SalaryColumn17, SalaryColumn17B As String
        Public SalaryColumn18, SalaryColumn18B, SalaryColumn21, SalaryColumn22, SalaryColumn23 As String
        Public SalaryColumn23B, SalaryColumn24, SalaryColumn24B, SalaryColumn25, SalaryColumn26 As String
        Public SalaryColumn27, SalaryColumn28, SalaryColumn29, SalaryColumn3, SalaryColumn34, SalaryColumn35 As String
        Public SalaryColumn36, SalaryColumn37, SalaryColumn38, SalaryColumn39, SalaryColumn41 As String
        Public SalaryColumn42, SalaryColumn43, SalaryColumn44, SalaryColumn45, SalaryColumn46 As String
        Public SalaryColumn47, SalaryColumn48, SalaryColumn49, SalaryColumn51, SalaryColumn52 As String
        Public SalaryColumn53, SalaryColumn54, SalaryColumn55, SalaryColumn56, SalaryColumn57 As String
        Public SalaryColumn58, SalaryColumn59, SalaryColumn6, SalaryColumn60, SalaryColumn61, SalaryColumn62 As String
        Public SalaryColumn63, SalaryColumn64, SalaryColumn65, SalaryColumn66, SalaryColumn67 As String
        Public SalaryColumn68, SalaryColumn69, SalaryColumn7, SalaryColumn70, SalaryColumn71, SalaryColumn72 As String
        Public SalaryColumn73, SalaryColumn74, SalaryColumn75, SalaryColumn76, SalaryColumn77 As String
        Public SalaryColumn78, SalaryColumn8, SalaryColumn9, SalaryIncome, SalaryItem1, SalaryItem10 As String
        Public SalaryItem10B, SalaryItem11, SalaryItem11B, SalaryItem11C, SalaryItem12, SalaryItem12B As String
        Public SalaryItem12C, SalaryItem2, SalaryItem3, SalaryItem3B, SalaryItem3C, SalaryItem4 As String
        Public SalaryItem4B, SalaryItem5, SalaryItem5B, SalaryItem6, SalaryItem6B, SalaryItem7, SalaryItem7B As String
        Public SalaryItem8, SalaryItem8B, SalaryItem9, SalaryItem9B, SalaryRowNumber, SalaryValueA As String
        Public SalaryValueB, SalaryValueC, Salary_Enhancement_Advance, ScoreAmount, Sec80ETTAP, Sec80GGA As String
        Public Section16Total, SelfAsstTax, SerialNo, SerialText, SetupFieldName, ShortfallAmount1 As String
        Public ShortfallAmount2, ShortfallAmount3, Soft_fr_QuestionPaper_Advance, SpacerAmount As String
        Public SpecialAllowance, SrialNo, SrlNoEmpl, StandardDeduction, Status, SuperannuationFlag As String
        Public Surcharge, Surcharge_prev_kst, SurchrgeAmnt, TDSDepo, TDSPayMoreThnOnelak, TDS_of_Prev_kst As String
        Public TaxDeducted, Tax_Exemptempl_House_Property, Tax_Relief_NR_sect89 As String
        Public Tax_Relief_u_s_89_1_A_iii_ack, Tax_Relief_u_s_89_1_A_iii_arrear As String
        Public Tax_Relief_u_s_89_1_A_iii_ass_yr, Tax_Relief_u_s_89_1_A_iii_recd_in_adv As String
        Public Tax_Relief_u_s_89_1_E, Tax_Relief_u_s_89_1_E_ass_yr, Tax_Relief_u_s_89_2_3_4_arrear As String
        Public Tax_Relief_u_s_89_2_3_4_ass_yr, TaxableIncome, Taxable_Income_Totalamt_Prev, TdsAmount1 As String
        Public TdsAmount2, TdsAmount3, ToDate, TotAmtTaxPayable, TotIncmUndChapVIA, Tot_Inc_House_Property As String
        Public TotalDepoAmt, TotalSalary, TotalTds, Total_Income_Assessed, Travelling_Concession, Type1, VPF As String
        Public Washing_Allow, Washing_Exp, account_no1, account_no2, account_no3, ag_date_rec, amount10 As String
        Public amount4, amount5, amount6, amount7, amount8, amount9, baseAmount1, baseAmount10, baseAmount2 As String
        Public baseAmount3, baseAmount4, baseAmount5, baseAmount6, baseAmount7, baseAmount8, baseAmount9 As String
        Public bnk_branch_nam1, bnk_branch_nam2, bnk_branch_nam3, bnk_brnchcode, bnk_chrg, bnk_chrg2 As String
        Public bnk_code, bnk_code1, bnk_code2, bnk_code3, bufrdForm, bufrdForm2, ccntNo2, ccntNo3, chanDate As String
        Public chlnIntrstpayble, chlnnoDC_234E, chlnnoDC_2_K, chlnnoDC_2_M, confirm_dat, confirm_dat2 As String
        Public dedHOHDOcalc1, deduction_Nam, desig_descrip, desig_descrip2, driver_allo, emp_nam, emp_nam2 As String
        Public empcontrb_Pfff, empcontrb_nonPFF, employee_id, employee_id2, empntornonempnt, grade As String
        Public inb_call_chrg_amt, inc_tax_base_amount, incrme_tax_rate, jb_cls, landline_nonPFF As String
        Public nameOftheBankStatePoTime, name_ofexec, numberPFF, oldAmount1, oldAmount2, oldAmount3 As String
        Public outb_call_chrg_amt, ppn, prayerdedfrmpay, pymntDat, refundofall_alw1, reimmidbrse, relation As String
        Public room_rent, sPAN, sanc_amt_dev, sanc_appr_from_dmd, slctdprdDedcn, strAverageAmount As String
        Public strBonusAmount, strCategory, strDiscountAmount, strFromDate, strGrossAmount, strLabelAmount As String
        Public strMedianAmount, strMinAmount, strName, strNetAmount, strNote101Amount1, strNote101Amount2 As String
        Public strNote101Amount3, strNote102Amount, strNote103Amount, strNote104Amount, strNote105Text As String
        Public strNote106Flag, strNote108Text, strNote109Text, strNote110Text, strNote111Text As String
        Public strNote112Text, strNote113Text, strNote114Text, strNote115Text, strNote116Flag As String
        Public strNote118Text, strNote119Text, strNote120Text, strNote121Text, strNote122Text As String
        Public strNote123Text, strNote124Text, strNote125Text, strNote126Flag, strNote127Text As String
        Public strNote128Date, strNote129Date, strNote130Amount, strNote131Rate, strNote132Amount As String
        Public strNote133Amount, strNote137Amount, strNote138Amount, strNote139Amount, strNote140Amount As String
        Public strNote141Amount, strNote142Amount, strNote143Amount, strNote144Amount, strNote145Amount As String
        Public strNote95Amount, strNote96Amount, strNote96OldAmount, strNote97Amount, strNote98Amount1 As String
        Public strNote98Amount2, strNote98Amount3, strOptingFlag, strPan, strPanRefNo, strPriceAmount As String
        Public strRateAmount, strScoreAmount, strSerialNo, strSpacerAmount, strTDSHead, strToDate, tax1 As String
        Public tax10, tax9, telco_NO, total_PFFnonPFF, undertaking, vat_bscamount, vat_perc, Column11 As String
        Public Column12, Column13, Column14, Column15, Column16, Column17, ConsiderAmount, DeducCode As String
        Public DeductorName, InstitutionName, Interest, Interest1, Interest2, Interest3, LateCutee, PayCode As String
        Public Period, SalaryAccountNO, Salarynumber, SourceType, TelepayNo, TransactionAmount, totalTP As String
        Public totalTP1, verification As String
        Public Col40, Col50, Flat_Rebate_Areasoth_Order, NO_OF_INSTALL, SalaryColumn40, SalaryColumn50 As Double
        Public Tax_Relief_u_s_89_1_A_iii, Total_Bonus, Total_Fill_4_PF, Total_Oth_Ded, Trancode7 As Double
        Public bnkAccnt_no, bnkAccnt_no2, total_PFF, TelePayamount As Double
    End Structure
    Public Structure ReportRow
        Public AccountName, AltField4, AltField7, Amount, Amount_Paid, BankCode, BatchNumber, Book_Entry As String
        Public Category, CertificateNo, Certificate_Date, CessAmount, ChallanExtra, ChallanNo As String
        Public ChallanSection, ChallanSerial, ChallanTax, Challan_Record_No, Challan_Ref, Challan_SrNo As String
        Public Correctionnature_of_payment, DDO_Aadhar_no, DDO_Account_no, DDO_code, DDo_Flag_Aadhar_no As String
        Public DeducteeFlag_Account_no, DeducteeFlag_aadhar, DeducteeKey, DeducteeSerial, Deductee_Aadhar_no As String
        Public Deductee_Account_no, Deductee_Code, Deductee_Flag_pan, Deductee_Name, Deductee_SrNo As String
        Public Deductee_Type, Deducteenature_Interest_Pay, DeductionDate, Deduction_Date As String
        Public Dedutee_Amount_Reason_for_Nondeduction, DepositRef, Deposit_Date, Designation, Drawing_Bank As String
        Public EntryDate, ErrorCount, ExtraField1, ExtraField2, ExtraField3, ExtraField4, Field10, Field11 As String
        Public Field16, Field18, Field21, Field26, Field27, Field28, Field29, Field3, Field30, Field31 As String
        Public Field4, Field5, Field6, Field7, Field8, Field9, Grossing_Up, Instrument_No, InterestAmount As String
        Public Interest_Section_Codestro, ItemColumn0, ItemColumn1, ItemColumn2, ItemColumn21, ItemColumn22 As String
        Public ItemColumn23, ItemColumn29, ItemColumn30, ItemColumn4, ItemColumn5, LEDGERCODE, Last_PAN As String
        Public Last_PAN_Ref, LineNumber, LinkCode, LinkedColumn20, LinkedColumn26, LinkedColumn3 As String
        Public MINDODQUARTER, MatchCount, NatureOf_Payment, NoOfDee, Notes, ObjectType, Other_Charges As String
        Public PAN_No, PAN_Ref, PadParty1, PaddressC, PaddressW, PageNo, PaidAmount, PartyId, PartyName As String
        Public PartyNumber, Payment_Date, Pcode, PicParty1, PipParty1, Pnamemincolm, PpanC, PpanC1 As String
        Public PpanParty1, PpanW, REMARK, Rate, Reason, RecordType, Record_No, Reference1, Reference2 As String
        Public Reference3, Reference4, Reference5, Reference6, Reference7, Reference8, Reference9, Remark1 As String
        Public Remark3, Remark_Code, ReportColumn10, ReportColumn11, ReportColumn12, ReportColumn16 As String
        Public ReportColumn18, ReportColumn21, ReportColumn22, ReportColumn23, ReportColumn24 As String
        Public ReportColumn25, ReportColumn26, ReportColumn27, ReportColumn28, ReportColumn3, ReportColumn31 As String
        Public ReportColumn4, ReportColumn6, ReportColumn7, ReportColumn7B, ReportColumn8, ReportColumn9 As String
        Public ReportSequence, Section, SerialCode, SheetName, Status, Status_of_Challan, SurchargeAmount As String
        Public TValue1, TValue10, TValue11, TValue14, TValue16, TValue17, TValue18, TValue19, TValue2 As String
        Public TValue26, TValue27, TValue3, TValue30, TValue4, TValue5, TValue6, TValue7, TValue8, TValue9 As String
        Public TaxAmount, Tax_Deposited, TaxableAmount, Total_TDS, c0C1Xseqnummer, c10BTWOpgegevencodes As String
        Public c11dagdoccdVanBelasting, c12VervoerMiddel, c12btwIngevoerd, c13BezemIdent, c13Sectie16Srl As String
        Public c14XAangifteSrl2, c16BTWinvoerd, c17PrijsOpdagdoc, c18OorsprFormule, c1AangiftePeriode As String
        Public c1LoonBelasting, c1PersoonlijkGebruik, c1VoorgangsNummer, c20Sectie2Gegevensind5b As String
        Public c21Xseqnummer, c22MRNGegevens, c233LankdIncremental, c2HoofdProcedure, c2Sectie1Srl As String
        Public c2Sectie6Srl, c3PrijsBetaald, c3PrijsIngevoerd, c3rdLandVB, c4InvoiceNRO, c5InvoiceDate As String
        Public c6NPCountry, c6VansOfVervoerMiddelNM, c7Ind4d7eBedrag, c7Sectie7Srl, c8Ind5aBedrag As String
        Public c9Ind5bBedrag, challan_No, dcremark, minITtax, minNatureofpayment, minPartyCode As String
        Public minPartyCodeNormal, minPartyNameOnCertificate, minSHCess, mincomments, mindateofchalan As String
        Public mindateofdeductbysingl, mindeccertiffromdeduct, mindeductedamount, mindeducteecode As String
        Public mindtypeduction, mineducationcess, mineducominpaydedu, minpartynameNormal As String
        Public mintaxchalanserillno, mintaxchalanserillno1, mintaxchalanserillno2, mintaxdepofreason As String
        Public mintaxic, pchlnCode, pclient, pclient1, pclientconsol, pinNumber, ppanParty1arr, rateoftax As String
        Public DeductedDate, DepositDate, PaidDate As Date
        Public Field25 As Double
    End Structure
    Public Structure ItemRow
        Public Ag_State_CO, Ag_bms_id_CO, AltField33, AltField34, AltField37, AmountDeductee, AmountPaid As String
        Public BSRCode, BatchNumber, BranchName, CHARGECOURSE, Category, CertificateNumber, CessAmount As String
        Public Challan_Date, Chq_DDNo, DRAWINGBANK, DeductedAmount, DeducteeCode, DeducteeName As String
        Public Deductee_Amount_Nature_of_Payment, Deductee_ID, Deductee_REFund_Amount, Deductee_Ref_No As String
        Public Deductee_Section_Code, Deducteenature_Interest_Pay, DeductionDate, Dedutee_Amount_Paid As String
        Public Dedutee_Amount_Reason_for_Nondeduction, Deno_Denocode, Deno_pmode, Deno_transid, FLAG As String
        Public FeeAmount, Field25, Field26, Field29, Field30, Field31, Field32, Field33, Field34, Field35 As String
        Public Field36, Field37, Field38, Field39, Field4, Field40, Field5, Field8, First_month_sch As String
        Public GrossAmount, InterestAmount, Interest_Section_Codestro, ItemColumn0, ItemColumn1 As String
        Public ItemColumn11, ItemColumn13, ItemColumn15, ItemColumn17, ItemColumn2, ItemColumn20 As String
        Public ItemColumn21, ItemColumn22, ItemColumn23, ItemColumn24, ItemColumn25, ItemColumn26 As String
        Public ItemColumn28, ItemColumn29, ItemColumn30, ItemColumn31, ItemColumn32, ItemColumn33 As String
        Public ItemColumn33B, ItemColumn34, ItemColumn34B, ItemColumn35, ItemColumn36, ItemColumn37 As String
        Public ItemColumn38, ItemColumn39, ItemColumn4, ItemColumn40, ItemColumn5, ItemColumn7, ItemColumn8 As String
        Public ItemColumnExtra, ItemField11, ItemField20, ItemField26, ItemField5, LEDGERCODE As String
        Public Last_credit_trans, LineNumber, Lower_Upper_Deductee_Code, Month_Flag_sch, NatureOf_Payment As String
        Public Nature_Of_Int_Payment, NoOfDee, Other_Charges, PCS_SLIP, PageNo, PanNumber, PanReference As String
        Public PaymentDate, Penlty, REMARK, RNDAMOUNT, RecordKey, RecordType, Record_No, Response, STATE As String
        Public SerialNumber, Sheetname, State_Code, Status, StatusCode, StatusMessage, Status_of_Challan As String
        Public Surcharge, SurchargeAmount, TAN_PAN, TPA, TPA_Code, TaxAmount, TotalAmount, TotalTaxDeposited As String
        Public Total_Challan_Amt, TypeOfInstrumentTransaction, Unique_Sr_No, Version, allocateAmount As String
        Public amountCredited, challan_No, datepayment, deno_noteno, ollocationbsinumber, process_date As String
        Public strBillNo, strBillamount, strCrAccountName, strCrAccountNo, strCrAmount, strCrTds As String
        Public strDrAmount, strExpOtherParty, strExpense, strGSTIN, strGrNumber, strGrossAmount As String
        Public strIncomeAccountName, strIncometaxrule, strLbrMris, strMaterialMris, strOtherAmt1 As String
        Public strOtherAmt2, strPartyName, strRefDate1, strState, strVoucherNo, strdeposittonumber As String
        Public Deno_Cnt, FORMNO, Field28, Field7, GapCount, ItemColumn3, ItemNumber, SNo, strRowNumber As Double
    End Structure
    Public Structure EntryRecord
        Public Achknowledgement, Aknow, BatchNumber, CompanyCode, Currency, DeductorTAN, Deductorpan, FY As String
        Public HeaderDate, HeaderNote, HeaderStatus, Quarter As String
    End Structure
    Public Structure ChallanRecord
        Public [Alias], Category, Channel, City, Code, Comment, Country, Department, Description, Discount As String
        Public DueDate, Email, Employer, EndDate, Fax, Gender, Header, Height, Landline, Memo, Mobile, Name2 As String
        Public Nationality, Nickname, Note, Notes, Occupation, Ordinal, Owner, Phone, Prefix, Quantity, Rate As String
        Public Reference, Region, Remarks, RowNumber, Salutation, ShortCode, StartDate, StatusText, Street As String
        Public Subtotal, Suffix, Tag, Tax, Title, Total, Unit, Website, Weight, Width2, Zip As String
    End Structure
    Public Structure DeducteeRecord
        Public Amount, Amount1, Amount2, Amount3, Amount4, Amount5, Amount6, Amount7, AmountFlag As String
        Public AmountOther, AmountText, ApprovalNo, Balance, Blank01, Blank02, Blank03, Blank04, Blank05 As String
        Public Blank06, Blank07, Blank08, Blank09, Blank1, Blank10, Blank11, Blank12, Blank13, Blank14 As String
        Public Blank15, Blank16, Blank17, Blank18, Blank19, Blank2, Blank20, Blank21, Blank22, Blank23 As String
        Public Blank24, Blank25, Blank3, Blank4, Blank5, Blank6, Blank7, Blank8, Blank9, BookEntryFlag As String
        Public BsrCode, BsrCodeText, BuyerPan, CertificateNo, CessAmount, CessText, ChallanCinText As String
        Public ChallanCode, ChallanDate, ChallanDateKey, ChallanNo, ChallanRef, ChallanRefText As String
        Public ChallanRefText2, ChallanSerialText, ChallanTotal, ChallanValue, ChequeNo, CodeText, DedDate As String
        Public DeducteeCount, DeducteeRef, DeducteeType, DeductionDate, DeductionMode, DeductorTan As String
        Public DepositDate, DepositDateKey, DepositDateText, DepositFlag, DepositedAmount, DetailValue As String
        Public DupAmount, EduCess, EntryFlag, EntryType, ExtraAmount, ExtraCode, FeeAmount, FeeText, Filler1 As String
        Public Filler10, Filler11, Filler12, Filler13, Filler14, Filler15, Filler16, Filler17, Filler18 As String
        Public Filler19, Filler2, Filler20, Filler21, Filler22, Filler23, Filler24, Filler25, Filler26 As String
        Public Filler3, Filler4, Filler5, Filler6, Filler7, Filler8, Filler9, Filtered1Text, Filtered2Text As String
        Public Filtered3Text, Filtered4Text, Filtered5Text, FirstDetailAmount, Interest, InterestAmount As String
        Public InterestApportionedText, InterestFlag, InterestText, ItemCode, KeyPayment, LastField As String
        Public LineType, LookupAmount, LowerRateReason, MatchCount, MatchFlag, MinorHeadText, ModeFlag As String
        Public NetByCode, NetByRegion, NetTotal, NetTotalByCode, NetTotalByRegion, NetTotalWithDeduction As String
        Public NetWithDeduction, OtherAmount, OtherAmountTotal, OthersApportionedText, OthersText, PaddedCin As String
        Public PartyCode, PartyName, PartyRef, PaymentDate, PaymentMode, PaymentReference, Rate, RateClass As String
        Public RecordType, RefNo, ReferenceText, Remarks, RemarksText, Reserved1, Reserved10, Reserved11 As String
        Public Reserved12, Reserved2, Reserved3, Reserved4, Reserved5, Reserved6, Reserved7, Reserved8 As String
        Public Reserved9, ResidentCode, ResidentStatus, RowKey, SectionCode, SectionCodeText, Separator1 As String
        Public Separator2, SerialNo, SerialValue, SrNo, State, StatusCode, StatusCodeText, StatusText As String
        Public SubmitValue, Surcharge, SurchargeAmount, SurchargeText, TanNo, TaxAmount, TaxText, TaxValue As String
        Public TaxableAmount, TotalAmount, TotalDepositedText, TotalTaxAmount, Trailer1, Trailer2 As String
        Public TransferNo, TransferNo2, TvAmount, tdsEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding As String
        Public tdsExcelSectionCodeColumn1, tdsReviseAggregatoAmtPaidCredited As String
        Public tdsReviseAggregatoAmtTdsReqDeposited, tdsReviseAmountDeductedDeclationUnderSection197122 As String
        Public tdsReviseAmountDeductedNilLowerRateCertificates, tdsReviseAmtDeductedFromSalary As String
        Public tdsReviseBSRCode16, tdsReviseSection12AmtDeducted, tdsReviseSection12DateOfDeduction As String
        Public tdsReviseSizeS19AmtCredited, tdsReviseSizeS19BalTdsDeducted As String
        Public tdsReviseSizeS19BalTdsDeductedBase, tdsReviseSizeS19BookentryCredited As String
        Public tdsReviseSizeS19BookentryDebited, tdsReviseSizeS19ConcessionalCode15 As String
        Public tdsReviseSizeS19PaidNatureOfPayment, tdsReviseSizeS19PaidTdsDeducted, tdsReviseSizeS19PanNo As String
        Public tdsReviseSizeS19Row, tdsReviseSizeS19TdsDeductedBase, tdsReviseSizeS19TdsDeposited As String
        Public tdsReviseSizeS19TdsDeposited27Excess, tdsReviseSizeS19TdsDeposited27pay As String
        Public tdsReviseSizeS19UtilizedAmt, tdsReviseSizeS19UtilizedCode, tdsReviseSizeS19dateofDeduction As String
        Public tdsReviseSizeS19dateofDeposit, tdsReviseSizeS19deducteECode1, tdsReviseSizeS19deducteECode2 As String
        Public tdsReviseTDSDeducted194b, tdsReviseTDSDeposited194b, tdsReviseTDSFees16 As String
        Public tdsReviseTDSInterest16, tdsReviseTDSOnInterestDedctcertificate As String
        Public tdsReviseTDSOnOtherSectionLowerDedc, tdsReviseTDSOnOtherSectionRate As String
        Public tdsReviseTDSdetailsSerialNoOfForm15g15h, tdsReviseaggreTDSDeposited194b As String
        Public tdsRevisededucteeCategoriesColumn9 As String
        Public RecordFlag As Double
    End Structure
    Public Structure ChallanDetail
        Public ActualHeadReconAmt As Double
        Public ActualHeadReconV As String
    End Structure
    Public Structure ReportLine
        Public DefaultSectionName, SalaryNoteFiftyEightText, SalaryNoteFiftyFiveText As String
        Public SalaryNoteFiftyNineText, SalaryNoteFiftyOneText, SalaryNoteFiftySevenText As String
        Public SalaryNoteFiftySixText, SalaryNoteFiftyText, SalaryNoteFiftyThreeText, SalaryNoteFiftyTwoText As String
        Public SalaryNoteFortyEightText, SalaryNoteFortyFiveText, SalaryNoteFortyFourText As String
        Public SalaryNoteFortyNineText, SalaryNoteFortyOneText, SalaryNoteFortySevenText As String
        Public SalaryNoteFortySixText, SalaryNoteFortyText, SalaryNoteFortyThreeText, SalaryNoteFortyTwoText As String
        Public SalaryNoteSixtyOneText, SalaryNoteSixtyText, SalaryNoteSixtyTwoText As String
        Public SalaryNoteThirtyEightText, SalaryNoteThirtyFiveText, SalaryNoteThirtyFourText As String
        Public SalaryNoteThirtyNineText, SalaryNoteThirtyOneText, SalaryNoteThirtySevenText As String
        Public SalaryNoteThirtySixText, SalaryNoteThirtyText, SalaryNoteThirtyThreeText As String
        Public SalaryNoteThirtyTwoText, SalaryNoteTwentyEightText, SalaryNoteTwentyFiveText As String
        Public SalaryNoteTwentyFourText, SalaryNoteTwentyNineText, SalaryNoteTwentyOneText As String
        Public SalaryNoteTwentySevenText, SalaryNoteTwentySixText, SalaryNoteTwentyThreeText As String
        Public SalaryNoteTwentyTwoText, SectionName, SectionTitle, _salaryNoteFiftyEightText As String
        Public _salaryNoteFiftyFiveText, _salaryNoteFiftyNineText, _salaryNoteFiftyOneText As String
        Public _salaryNoteFiftySevenText, _salaryNoteFiftySixText, _salaryNoteFiftyText As String
        Public _salaryNoteFiftyThreeText, _salaryNoteFiftyTwoText, _salaryNoteFortyEightText As String
        Public _salaryNoteFortyFiveText, _salaryNoteFortyFourText, _salaryNoteFortyNineText As String
        Public _salaryNoteFortyOneText, _salaryNoteFortySevenText, _salaryNoteFortySixText As String
        Public _salaryNoteFortyText, _salaryNoteFortyThreeText, _salaryNoteFortyTwoText As String
        Public _salaryNoteSixtyOneText, _salaryNoteSixtyText, _salaryNoteSixtyTwoText As String
        Public _salaryNoteThirtyEightText, _salaryNoteThirtyFiveText, _salaryNoteThirtyFourText As String
        Public _salaryNoteThirtyNineText, _salaryNoteThirtyOneText, _salaryNoteThirtySevenText As String
        Public _salaryNoteThirtySixText, _salaryNoteThirtyText, _salaryNoteThirtyThreeText As String
        Public _salaryNoteThirtyTwoText, _salaryNoteTwentyEightText, _salaryNoteTwentyFiveText As String
        Public _salaryNoteTwentyFourText, _salaryNoteTwentyNineText, _salaryNoteTwentyOneText As String
        Public _salaryNoteTwentySevenText, _salaryNoteTwentySixText, _salaryNoteTwentyThreeText As String
        Public _salaryNoteTwentyTwoText As String
    End Structure
    Public Structure ReportOptions
        Public MatchEntireCellContents As Boolean
    End Structure
    End Class
End Namespace
