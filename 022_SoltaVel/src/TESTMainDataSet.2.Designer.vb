Partial Public Class TESTMainDataSet
    Inherits Global.System.Data.DataSet
    
    Partial Public Class tblCustomersDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnCustNo = MyBase.Columns("CustNo")
            Me.columnCustName = MyBase.Columns("CustName")
            Me.columnAddr1 = MyBase.Columns("Addr1")
            Me.columnAddr2 = MyBase.Columns("Addr2")
            Me.columnCity = MyBase.Columns("City")
            Me.columnStateCode = MyBase.Columns("StateCode")
            Me.columnZipCode = MyBase.Columns("ZipCode")
            Me.columnMailListCode = MyBase.Columns("MailListCode")
            Me.columnBillToCustNo = MyBase.Columns("BillToCustNo")
            Me.columnShipToCount = MyBase.Columns("ShipToCount")
            Me.columnAreaCode = MyBase.Columns("AreaCode")
            Me.columnPhoneNo = MyBase.Columns("PhoneNo")
            Me.columnSalesCategoryCode = MyBase.Columns("SalesCategoryCode")
            Me.columnSlsmnNo = MyBase.Columns("SlsmnNo")
            Me.columnBrkrNo = MyBase.Columns("BrkrNo")
            Me.columnRevisionDate = MyBase.Columns("RevisionDate")
            Me.columnLastPayDate = MyBase.Columns("LastPayDate")
            Me.columnDepositAmt = MyBase.Columns("DepositAmt")
            Me.columnBalDue = MyBase.Columns("BalDue")
            Me.columnInvOut = MyBase.Columns("InvOut")
            Me.columnOrdOut = MyBase.Columns("OrdOut")
            Me.columnOrdOutAmt = MyBase.Columns("OrdOutAmt")
            Me.columnAveragePaymentDays = MyBase.Columns("AveragePaymentDays")
            Me.columnDepositOrdAmt = MyBase.Columns("DepositOrdAmt")
            Me.columnInvForever = MyBase.Columns("InvForever")
            Me.columnCreditLimit = MyBase.Columns("CreditLimit")
            Me.columnCustStatusCode = MyBase.Columns("CustStatusCode")
            Me.columnCreditAllowedCode = MyBase.Columns("CreditAllowedCode")
            Me.columnAllocCode = MyBase.Columns("AllocCode")
            Me.columnSalesTaxStatusCode = MyBase.Columns("SalesTaxStatusCode")
            Me.columnResaleNumber = MyBase.Columns("ResaleNumber")
            Me.columnPricingClassCode = MyBase.Columns("PricingClassCode")
            Me.columnContactPerson = MyBase.Columns("ContactPerson")
            Me.columnMoreInfo = MyBase.Columns("MoreInfo")
            Me.columnDlvryInst1 = MyBase.Columns("DlvryInst1")
            Me.columnDlvryInst2 = MyBase.Columns("DlvryInst2")
            Me.columnDlvryInst3 = MyBase.Columns("DlvryInst3")
            Me.columnCustNameSortSeq = MyBase.Columns("CustNameSortSeq")
            Me.columnDateOfLastOrd = MyBase.Columns("DateOfLastOrd")
            Me.columnStatementCode = MyBase.Columns("StatementCode")
            Me.columnDlvryZone = MyBase.Columns("DlvryZone")
            Me.columnDateOfLastSale = MyBase.Columns("DateOfLastSale")
            Me.columnInactiveFlag = MyBase.Columns("InactiveFlag")
            Me.columnSpecialHandlingCode = MyBase.Columns("SpecialHandlingCode")
            Me.columnGeographicArea = MyBase.Columns("GeographicArea")
            Me.columnCustType = MyBase.Columns("CustType")
            Me.columnArLedgerCode = MyBase.Columns("ArLedgerCode")
            Me.columnPickslipPrices = MyBase.Columns("PickslipPrices")
            Me.columnDateSetup = MyBase.Columns("DateSetup")
            Me.columnDateLastContact = MyBase.Columns("DateLastContact")
            Me.columnDateNextContact = MyBase.Columns("DateNextContact")
            Me.columnArContactDaysPastDue = MyBase.Columns("ArContactDaysPastDue")
            Me.columnArHoldDaysPastDue = MyBase.Columns("ArHoldDaysPastDue")
            Me.columnFrghtCode = MyBase.Columns("FrghtCode")
            Me.columnArTermsCode = MyBase.Columns("ArTermsCode")
            Me.columnDateLastCrApp = MyBase.Columns("DateLastCrApp")
            Me.columnInvTypeCode = MyBase.Columns("InvTypeCode")
            Me.columnDefaultShipLoc = MyBase.Columns("DefaultShipLoc")
            Me.columndMmyySetup = MyBase.Columns("dMmyySetup")
            Me.columndMmyyLastActive = MyBase.Columns("dMmyyLastActive")
            Me.columndPartOrLabelSw = MyBase.Columns("dPartOrLabelSw")
            Me.columndScrnSortOption = MyBase.Columns("dScrnSortOption")
            Me.columnSalesRank = MyBase.Columns("SalesRank")
            Me.columnShipToOkFlag = MyBase.Columns("ShipToOkFlag")
            Me.columnDaClass = MyBase.Columns("DaClass")
            Me.columnCountryCode = MyBase.Columns("CountryCode")
            Me.columnMarketCode = MyBase.Columns("MarketCode")
            Me.columnRegionCode = MyBase.Columns("RegionCode")
            Me.columnDivisionCode = MyBase.Columns("DivisionCode")
            Me.columnopMmyySetup = MyBase.Columns("opMmyySetup")
            Me.columnopMmyyLastActive = MyBase.Columns("opMmyyLastActive")
            Me.columnrMmyySetup = MyBase.Columns("rMmyySetup")
            Me.columnrMmyyLastActive = MyBase.Columns("rMmyyLastActive")
            Me.columnWineOcDistListCode = MyBase.Columns("WineOcDistListCode")
            Me.columnPosOcDistListCode = MyBase.Columns("PosOcDistListCode")
            Me.columnSalesTypeCode = MyBase.Columns("SalesTypeCode")
            Me.columnCorporateCustNo = MyBase.Columns("CorporateCustNo")
            Me.columnGroupToCustNo = MyBase.Columns("GroupToCustNo")
            Me.columnDepleteToCustNo = MyBase.Columns("DepleteToCustNo")
            Me.columnFinancialCode = MyBase.Columns("FinancialCode")
            Me.columnLegalComplianceCode = MyBase.Columns("LegalComplianceCode")
            Me.columnShipVia = MyBase.Columns("ShipVia")
            Me.columnConvertToCust = MyBase.Columns("ConvertToCust")
            Me.columnInvUpcSw = MyBase.Columns("InvUpcSw")
            Me.columnTaxExemptCode = MyBase.Columns("TaxExemptCode")
            Me.columnDefaultToLoc = MyBase.Columns("DefaultToLoc")
            Me.columnParExemptSw = MyBase.Columns("ParExemptSw")
            Me.columnCarDate = MyBase.Columns("CarDate")
            Me.columnStateCustCat = MyBase.Columns("StateCustCat")
            Me.columnCRCRecValue = MyBase.Columns("CRCRecValue")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnCustNo = New Global.System.Data.DataColumn("CustNo", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCustNo)
            Me.columnCustName = New Global.System.Data.DataColumn("CustName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCustName)
            Me.columnAddr1 = New Global.System.Data.DataColumn("Addr1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAddr1)
            Me.columnAddr2 = New Global.System.Data.DataColumn("Addr2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAddr2)
            Me.columnCity = New Global.System.Data.DataColumn("City", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCity)
            Me.columnStateCode = New Global.System.Data.DataColumn("StateCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStateCode)
            Me.columnZipCode = New Global.System.Data.DataColumn("ZipCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnZipCode)
            Me.columnMailListCode = New Global.System.Data.DataColumn("MailListCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMailListCode)
            Me.columnBillToCustNo = New Global.System.Data.DataColumn("BillToCustNo", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBillToCustNo)
            Me.columnShipToCount = New Global.System.Data.DataColumn("ShipToCount", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnShipToCount)
            Me.columnAreaCode = New Global.System.Data.DataColumn("AreaCode", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAreaCode)
            Me.columnPhoneNo = New Global.System.Data.DataColumn("PhoneNo", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPhoneNo)
            Me.columnSalesCategoryCode = New Global.System.Data.DataColumn("SalesCategoryCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSalesCategoryCode)
            Me.columnSlsmnNo = New Global.System.Data.DataColumn("SlsmnNo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSlsmnNo)
            Me.columnBrkrNo = New Global.System.Data.DataColumn("BrkrNo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBrkrNo)
            Me.columnRevisionDate = New Global.System.Data.DataColumn("RevisionDate", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRevisionDate)
            Me.columnLastPayDate = New Global.System.Data.DataColumn("LastPayDate", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLastPayDate)
            Me.columnDepositAmt = New Global.System.Data.DataColumn("DepositAmt", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDepositAmt)
            Me.columnBalDue = New Global.System.Data.DataColumn("BalDue", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBalDue)
            Me.columnInvOut = New Global.System.Data.DataColumn("InvOut", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInvOut)
            Me.columnOrdOut = New Global.System.Data.DataColumn("OrdOut", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrdOut)
            Me.columnOrdOutAmt = New Global.System.Data.DataColumn("OrdOutAmt", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrdOutAmt)
            Me.columnAveragePaymentDays = New Global.System.Data.DataColumn("AveragePaymentDays", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAveragePaymentDays)
            Me.columnDepositOrdAmt = New Global.System.Data.DataColumn("DepositOrdAmt", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDepositOrdAmt)
            Me.columnInvForever = New Global.System.Data.DataColumn("InvForever", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInvForever)
            Me.columnCreditLimit = New Global.System.Data.DataColumn("CreditLimit", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCreditLimit)
            Me.columnCustStatusCode = New Global.System.Data.DataColumn("CustStatusCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCustStatusCode)
            Me.columnCreditAllowedCode = New Global.System.Data.DataColumn("CreditAllowedCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCreditAllowedCode)
            Me.columnAllocCode = New Global.System.Data.DataColumn("AllocCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAllocCode)
            Me.columnSalesTaxStatusCode = New Global.System.Data.DataColumn("SalesTaxStatusCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSalesTaxStatusCode)
            Me.columnResaleNumber = New Global.System.Data.DataColumn("ResaleNumber", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResaleNumber)
            Me.columnPricingClassCode = New Global.System.Data.DataColumn("PricingClassCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPricingClassCode)
            Me.columnContactPerson = New Global.System.Data.DataColumn("ContactPerson", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnContactPerson)
            Me.columnMoreInfo = New Global.System.Data.DataColumn("MoreInfo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMoreInfo)
            Me.columnDlvryInst1 = New Global.System.Data.DataColumn("DlvryInst1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDlvryInst1)
            Me.columnDlvryInst2 = New Global.System.Data.DataColumn("DlvryInst2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDlvryInst2)
            Me.columnDlvryInst3 = New Global.System.Data.DataColumn("DlvryInst3", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDlvryInst3)
            Me.columnCustNameSortSeq = New Global.System.Data.DataColumn("CustNameSortSeq", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCustNameSortSeq)
            Me.columnDateOfLastOrd = New Global.System.Data.DataColumn("DateOfLastOrd", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateOfLastOrd)
            Me.columnStatementCode = New Global.System.Data.DataColumn("StatementCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatementCode)
            Me.columnDlvryZone = New Global.System.Data.DataColumn("DlvryZone", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDlvryZone)
            Me.columnDateOfLastSale = New Global.System.Data.DataColumn("DateOfLastSale", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateOfLastSale)
            Me.columnInactiveFlag = New Global.System.Data.DataColumn("InactiveFlag", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInactiveFlag)
            Me.columnSpecialHandlingCode = New Global.System.Data.DataColumn("SpecialHandlingCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSpecialHandlingCode)
            Me.columnGeographicArea = New Global.System.Data.DataColumn("GeographicArea", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGeographicArea)
            Me.columnCustType = New Global.System.Data.DataColumn("CustType", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCustType)
            Me.columnArLedgerCode = New Global.System.Data.DataColumn("ArLedgerCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArLedgerCode)
            Me.columnPickslipPrices = New Global.System.Data.DataColumn("PickslipPrices", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPickslipPrices)
            Me.columnDateSetup = New Global.System.Data.DataColumn("DateSetup", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateSetup)
            Me.columnDateLastContact = New Global.System.Data.DataColumn("DateLastContact", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateLastContact)
            Me.columnDateNextContact = New Global.System.Data.DataColumn("DateNextContact", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateNextContact)
            Me.columnArContactDaysPastDue = New Global.System.Data.DataColumn("ArContactDaysPastDue", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArContactDaysPastDue)
            Me.columnArHoldDaysPastDue = New Global.System.Data.DataColumn("ArHoldDaysPastDue", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArHoldDaysPastDue)
            Me.columnFrghtCode = New Global.System.Data.DataColumn("FrghtCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFrghtCode)
            Me.columnArTermsCode = New Global.System.Data.DataColumn("ArTermsCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArTermsCode)
            Me.columnDateLastCrApp = New Global.System.Data.DataColumn("DateLastCrApp", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateLastCrApp)
            Me.columnInvTypeCode = New Global.System.Data.DataColumn("InvTypeCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInvTypeCode)
            Me.columnDefaultShipLoc = New Global.System.Data.DataColumn("DefaultShipLoc", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDefaultShipLoc)
            Me.columndMmyySetup = New Global.System.Data.DataColumn("dMmyySetup", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndMmyySetup)
            Me.columndMmyyLastActive = New Global.System.Data.DataColumn("dMmyyLastActive", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndMmyyLastActive)
            Me.columndPartOrLabelSw = New Global.System.Data.DataColumn("dPartOrLabelSw", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndPartOrLabelSw)
            Me.columndScrnSortOption = New Global.System.Data.DataColumn("dScrnSortOption", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndScrnSortOption)
            Me.columnSalesRank = New Global.System.Data.DataColumn("SalesRank", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSalesRank)
            Me.columnShipToOkFlag = New Global.System.Data.DataColumn("ShipToOkFlag", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnShipToOkFlag)
            Me.columnDaClass = New Global.System.Data.DataColumn("DaClass", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDaClass)
            Me.columnCountryCode = New Global.System.Data.DataColumn("CountryCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCountryCode)
            Me.columnMarketCode = New Global.System.Data.DataColumn("MarketCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMarketCode)
            Me.columnRegionCode = New Global.System.Data.DataColumn("RegionCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRegionCode)
            Me.columnDivisionCode = New Global.System.Data.DataColumn("DivisionCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDivisionCode)
            Me.columnopMmyySetup = New Global.System.Data.DataColumn("opMmyySetup", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnopMmyySetup)
            Me.columnopMmyyLastActive = New Global.System.Data.DataColumn("opMmyyLastActive", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnopMmyyLastActive)
            Me.columnrMmyySetup = New Global.System.Data.DataColumn("rMmyySetup", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnrMmyySetup)
            Me.columnrMmyyLastActive = New Global.System.Data.DataColumn("rMmyyLastActive", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnrMmyyLastActive)
            Me.columnWineOcDistListCode = New Global.System.Data.DataColumn("WineOcDistListCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWineOcDistListCode)
            Me.columnPosOcDistListCode = New Global.System.Data.DataColumn("PosOcDistListCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPosOcDistListCode)
            Me.columnSalesTypeCode = New Global.System.Data.DataColumn("SalesTypeCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSalesTypeCode)
            Me.columnCorporateCustNo = New Global.System.Data.DataColumn("CorporateCustNo", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCorporateCustNo)
            Me.columnGroupToCustNo = New Global.System.Data.DataColumn("GroupToCustNo", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGroupToCustNo)
            Me.columnDepleteToCustNo = New Global.System.Data.DataColumn("DepleteToCustNo", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDepleteToCustNo)
            Me.columnFinancialCode = New Global.System.Data.DataColumn("FinancialCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFinancialCode)
            Me.columnLegalComplianceCode = New Global.System.Data.DataColumn("LegalComplianceCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLegalComplianceCode)
            Me.columnShipVia = New Global.System.Data.DataColumn("ShipVia", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnShipVia)
            Me.columnConvertToCust = New Global.System.Data.DataColumn("ConvertToCust", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnConvertToCust)
            Me.columnInvUpcSw = New Global.System.Data.DataColumn("InvUpcSw", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInvUpcSw)
            Me.columnTaxExemptCode = New Global.System.Data.DataColumn("TaxExemptCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTaxExemptCode)
            Me.columnDefaultToLoc = New Global.System.Data.DataColumn("DefaultToLoc", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDefaultToLoc)
            Me.columnParExemptSw = New Global.System.Data.DataColumn("ParExemptSw", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParExemptSw)
            Me.columnCarDate = New Global.System.Data.DataColumn("CarDate", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCarDate)
            Me.columnStateCustCat = New Global.System.Data.DataColumn("StateCustCat", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStateCustCat)
            Me.columnCRCRecValue = New Global.System.Data.DataColumn("CRCRecValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCRCRecValue)
            Me.columnCustName.MaxLength = 30
            Me.columnAddr1.MaxLength = 30
            Me.columnAddr2.MaxLength = 30
            Me.columnCity.MaxLength = 24
            Me.columnStateCode.MaxLength = 2
            Me.columnZipCode.MaxLength = 10
            Me.columnMailListCode.MaxLength = 2
            Me.columnSalesCategoryCode.MaxLength = 2
            Me.columnSlsmnNo.MaxLength = 4
            Me.columnBrkrNo.MaxLength = 4
            Me.columnCustStatusCode.MaxLength = 4
            Me.columnCreditAllowedCode.MaxLength = 2
            Me.columnAllocCode.MaxLength = 2
            Me.columnSalesTaxStatusCode.MaxLength = 2
            Me.columnResaleNumber.MaxLength = 18
            Me.columnPricingClassCode.MaxLength = 2
            Me.columnContactPerson.MaxLength = 30
            Me.columnMoreInfo.MaxLength = 30
            Me.columnDlvryInst1.MaxLength = 30
            Me.columnDlvryInst2.MaxLength = 30
            Me.columnDlvryInst3.MaxLength = 30
            Me.columnCustNameSortSeq.MaxLength = 6
            Me.columnStatementCode.MaxLength = 2
            Me.columnDlvryZone.MaxLength = 2
            Me.columnInactiveFlag.MaxLength = 2
            Me.columnSpecialHandlingCode.MaxLength = 4
            Me.columnGeographicArea.MaxLength = 4
            Me.columnCustType.MaxLength = 4
            Me.columnArLedgerCode.MaxLength = 2
            Me.columnPickslipPrices.MaxLength = 2
            Me.columnFrghtCode.MaxLength = 2
            Me.columnArTermsCode.MaxLength = 2
            Me.columnInvTypeCode.MaxLength = 2
            Me.columnDefaultShipLoc.MaxLength = 2
            Me.columndPartOrLabelSw.MaxLength = 2
            Me.columndScrnSortOption.MaxLength = 2
            Me.columnShipToOkFlag.MaxLength = 2
            Me.columnDaClass.MaxLength = 4
            Me.columnCountryCode.MaxLength = 4
            Me.columnMarketCode.MaxLength = 4
            Me.columnRegionCode.MaxLength = 4
            Me.columnDivisionCode.MaxLength = 4
            Me.columnWineOcDistListCode.MaxLength = 2
            Me.columnPosOcDistListCode.MaxLength = 2
            Me.columnSalesTypeCode.MaxLength = 2
            Me.columnFinancialCode.MaxLength = 2
            Me.columnLegalComplianceCode.MaxLength = 2
            Me.columnShipVia.MaxLength = 20
            Me.columnConvertToCust.MaxLength = 10
            Me.columnInvUpcSw.MaxLength = 2
            Me.columnTaxExemptCode.MaxLength = 2
            Me.columnDefaultToLoc.MaxLength = 2
            Me.columnParExemptSw.MaxLength = 2
            Me.columnStateCustCat.MaxLength = 2
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewtblCustomersRow() As tblCustomersRow
            Return CType(Me.NewRow,tblCustomersRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New tblCustomersRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(tblCustomersRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent tblCustomersRowChanged(Me, New tblCustomersRowChangeEvent(CType(e.Row,tblCustomersRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent tblCustomersRowChanging(Me, New tblCustomersRowChangeEvent(CType(e.Row,tblCustomersRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent tblCustomersRowDeleted(Me, New tblCustomersRowChangeEvent(CType(e.Row,tblCustomersRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent tblCustomersRowDeleting(Me, New tblCustomersRowChangeEvent(CType(e.Row,tblCustomersRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemovetblCustomersRow(ByVal row As tblCustomersRow)
            Me.Rows.Remove(row)
        End Sub
        
    End Class
    
End Class
