Option Strict Off
Option Explicit On

Namespace TESTMainDataSetTableAdapters
    
    '''<summary>
    '''Represents the connection and commands used to retrieve and save data.
    '''</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
     Global.System.ComponentModel.ToolboxItem(true),  _
     Global.System.ComponentModel.DataObjectAttribute(true),  _
     Global.System.ComponentModel.DesignerAttribute("Microsoft.VSDesigner.DataSource.Design.TableAdapterDesigner, Microsoft.VSDesigner"& _ 
        ", Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Class tblCustomersTableAdapter
        Inherits Global.System.ComponentModel.Component
        
        Private WithEvents _adapter As Global.System.Data.SqlClient.SqlDataAdapter
        
        Private _connection As Global.System.Data.SqlClient.SqlConnection
        
        Private _commandCollection() As Global.System.Data.SqlClient.SqlCommand
        
        Private _clearBeforeFill As Boolean
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.ClearBeforeFill = true
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private ReadOnly Property Adapter() As Global.System.Data.SqlClient.SqlDataAdapter
            Get
                If (Me._adapter Is Nothing) Then
                    Me.InitAdapter
                End If
                Return Me._adapter
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Property Connection() As Global.System.Data.SqlClient.SqlConnection
            Get
                If (Me._connection Is Nothing) Then
                    Me.InitConnection
                End If
                Return Me._connection
            End Get
            Set
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then
                    Me.Adapter.InsertCommand.Connection = value
                End If
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then
                    Me.Adapter.DeleteCommand.Connection = value
                End If
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then
                    Me.Adapter.UpdateCommand.Connection = value
                End If
                Dim i As Integer = 0
                Do While (i < Me.CommandCollection.Length)
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then
                        CType(Me.CommandCollection(i),Global.System.Data.SqlClient.SqlCommand).Connection = value
                    End If
                    i = (i + 1)
                Loop
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected ReadOnly Property CommandCollection() As Global.System.Data.SqlClient.SqlCommand()
            Get
                If (Me._commandCollection Is Nothing) Then
                    Me.InitCommandCollection
                End If
                Return Me._commandCollection
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set
                Me._clearBeforeFill = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.SqlClient.SqlDataAdapter()
            Dim tableMapping As Global.System.Data.Common.DataTableMapping = New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "tblCustomers"
            tableMapping.ColumnMappings.Add("CustNo", "CustNo")
            tableMapping.ColumnMappings.Add("CustName", "CustName")
            tableMapping.ColumnMappings.Add("Addr1", "Addr1")
            tableMapping.ColumnMappings.Add("Addr2", "Addr2")
            tableMapping.ColumnMappings.Add("City", "City")
            tableMapping.ColumnMappings.Add("StateCode", "StateCode")
            tableMapping.ColumnMappings.Add("ZipCode", "ZipCode")
            tableMapping.ColumnMappings.Add("MailListCode", "MailListCode")
            tableMapping.ColumnMappings.Add("BillToCustNo", "BillToCustNo")
            tableMapping.ColumnMappings.Add("ShipToCount", "ShipToCount")
            tableMapping.ColumnMappings.Add("AreaCode", "AreaCode")
            tableMapping.ColumnMappings.Add("PhoneNo", "PhoneNo")
            tableMapping.ColumnMappings.Add("SalesCategoryCode", "SalesCategoryCode")
            tableMapping.ColumnMappings.Add("SlsmnNo", "SlsmnNo")
            tableMapping.ColumnMappings.Add("BrkrNo", "BrkrNo")
            tableMapping.ColumnMappings.Add("RevisionDate", "RevisionDate")
            tableMapping.ColumnMappings.Add("LastPayDate", "LastPayDate")
            tableMapping.ColumnMappings.Add("DepositAmt", "DepositAmt")
            tableMapping.ColumnMappings.Add("BalDue", "BalDue")
            tableMapping.ColumnMappings.Add("InvOut", "InvOut")
            tableMapping.ColumnMappings.Add("OrdOut", "OrdOut")
            tableMapping.ColumnMappings.Add("OrdOutAmt", "OrdOutAmt")
            tableMapping.ColumnMappings.Add("AveragePaymentDays", "AveragePaymentDays")
            tableMapping.ColumnMappings.Add("DepositOrdAmt", "DepositOrdAmt")
            tableMapping.ColumnMappings.Add("InvForever", "InvForever")
            tableMapping.ColumnMappings.Add("CreditLimit", "CreditLimit")
            tableMapping.ColumnMappings.Add("CustStatusCode", "CustStatusCode")
            tableMapping.ColumnMappings.Add("CreditAllowedCode", "CreditAllowedCode")
            tableMapping.ColumnMappings.Add("AllocCode", "AllocCode")
            tableMapping.ColumnMappings.Add("SalesTaxStatusCode", "SalesTaxStatusCode")
            tableMapping.ColumnMappings.Add("ResaleNumber", "ResaleNumber")
            tableMapping.ColumnMappings.Add("PricingClassCode", "PricingClassCode")
            tableMapping.ColumnMappings.Add("ContactPerson", "ContactPerson")
            tableMapping.ColumnMappings.Add("MoreInfo", "MoreInfo")
            tableMapping.ColumnMappings.Add("DlvryInst1", "DlvryInst1")
            tableMapping.ColumnMappings.Add("DlvryInst2", "DlvryInst2")
            tableMapping.ColumnMappings.Add("DlvryInst3", "DlvryInst3")
            tableMapping.ColumnMappings.Add("CustNameSortSeq", "CustNameSortSeq")
            tableMapping.ColumnMappings.Add("DateOfLastOrd", "DateOfLastOrd")
            tableMapping.ColumnMappings.Add("StatementCode", "StatementCode")
            tableMapping.ColumnMappings.Add("DlvryZone", "DlvryZone")
            tableMapping.ColumnMappings.Add("DateOfLastSale", "DateOfLastSale")
            tableMapping.ColumnMappings.Add("InactiveFlag", "InactiveFlag")
            tableMapping.ColumnMappings.Add("SpecialHandlingCode", "SpecialHandlingCode")
            tableMapping.ColumnMappings.Add("GeographicArea", "GeographicArea")
            tableMapping.ColumnMappings.Add("CustType", "CustType")
            tableMapping.ColumnMappings.Add("ArLedgerCode", "ArLedgerCode")
            tableMapping.ColumnMappings.Add("PickslipPrices", "PickslipPrices")
            tableMapping.ColumnMappings.Add("DateSetup", "DateSetup")
            tableMapping.ColumnMappings.Add("DateLastContact", "DateLastContact")
            tableMapping.ColumnMappings.Add("DateNextContact", "DateNextContact")
            tableMapping.ColumnMappings.Add("ArContactDaysPastDue", "ArContactDaysPastDue")
            tableMapping.ColumnMappings.Add("ArHoldDaysPastDue", "ArHoldDaysPastDue")
            tableMapping.ColumnMappings.Add("FrghtCode", "FrghtCode")
            tableMapping.ColumnMappings.Add("ArTermsCode", "ArTermsCode")
            tableMapping.ColumnMappings.Add("DateLastCrApp", "DateLastCrApp")
            tableMapping.ColumnMappings.Add("InvTypeCode", "InvTypeCode")
            tableMapping.ColumnMappings.Add("DefaultShipLoc", "DefaultShipLoc")
            tableMapping.ColumnMappings.Add("dMmyySetup", "dMmyySetup")
            tableMapping.ColumnMappings.Add("dMmyyLastActive", "dMmyyLastActive")
            tableMapping.ColumnMappings.Add("dPartOrLabelSw", "dPartOrLabelSw")
            tableMapping.ColumnMappings.Add("dScrnSortOption", "dScrnSortOption")
            tableMapping.ColumnMappings.Add("SalesRank", "SalesRank")
            tableMapping.ColumnMappings.Add("ShipToOkFlag", "ShipToOkFlag")
            tableMapping.ColumnMappings.Add("DaClass", "DaClass")
            tableMapping.ColumnMappings.Add("CountryCode", "CountryCode")
            tableMapping.ColumnMappings.Add("MarketCode", "MarketCode")
            tableMapping.ColumnMappings.Add("RegionCode", "RegionCode")
            tableMapping.ColumnMappings.Add("DivisionCode", "DivisionCode")
            tableMapping.ColumnMappings.Add("opMmyySetup", "opMmyySetup")
            tableMapping.ColumnMappings.Add("opMmyyLastActive", "opMmyyLastActive")
            tableMapping.ColumnMappings.Add("rMmyySetup", "rMmyySetup")
            tableMapping.ColumnMappings.Add("rMmyyLastActive", "rMmyyLastActive")
            tableMapping.ColumnMappings.Add("WineOcDistListCode", "WineOcDistListCode")
            tableMapping.ColumnMappings.Add("PosOcDistListCode", "PosOcDistListCode")
            tableMapping.ColumnMappings.Add("SalesTypeCode", "SalesTypeCode")
            tableMapping.ColumnMappings.Add("CorporateCustNo", "CorporateCustNo")
            tableMapping.ColumnMappings.Add("GroupToCustNo", "GroupToCustNo")
            tableMapping.ColumnMappings.Add("DepleteToCustNo", "DepleteToCustNo")
            tableMapping.ColumnMappings.Add("FinancialCode", "FinancialCode")
            tableMapping.ColumnMappings.Add("LegalComplianceCode", "LegalComplianceCode")
            tableMapping.ColumnMappings.Add("ShipVia", "ShipVia")
            tableMapping.ColumnMappings.Add("ConvertToCust", "ConvertToCust")
            tableMapping.ColumnMappings.Add("InvUpcSw", "InvUpcSw")
            tableMapping.ColumnMappings.Add("TaxExemptCode", "TaxExemptCode")
            tableMapping.ColumnMappings.Add("DefaultToLoc", "DefaultToLoc")
            tableMapping.ColumnMappings.Add("ParExemptSw", "ParExemptSw")
            tableMapping.ColumnMappings.Add("CarDate", "CarDate")
            tableMapping.ColumnMappings.Add("StateCustCat", "StateCustCat")
            tableMapping.ColumnMappings.Add("CRCRecValue", "CRCRecValue")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.InsertCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            Me._adapter.InsertCommand.CommandText = "INSERT INTO [dbo].[tblCustomers] ([CustNo], [CustName], [Addr1], [Addr2], [City],"& _ 
                " [StateCode], [ZipCode], [MailListCode], [BillToCustNo], [ShipToCount], [AreaCod"& _ 
                "e], [PhoneNo], [SalesCategoryCode], [SlsmnNo], [BrkrNo], [RevisionDate], [LastPa"& _ 
                "yDate], [DepositAmt], [BalDue], [InvOut], [OrdOut], [OrdOutAmt], [AveragePayment"& _ 
                "Days], [DepositOrdAmt], [InvForever], [CreditLimit], [CustStatusCode], [CreditAl"& _ 
                "lowedCode], [AllocCode], [SalesTaxStatusCode], [ResaleNumber], [PricingClassCode"& _ 
                "], [ContactPerson], [MoreInfo], [DlvryInst1], [DlvryInst2], [DlvryInst3], [CustN"& _ 
                "ameSortSeq], [DateOfLastOrd], [StatementCode], [DlvryZone], [DateOfLastSale], [I"& _ 
                "nactiveFlag], [SpecialHandlingCode], [GeographicArea], [CustType], [ArLedgerCode"& _ 
                "], [PickslipPrices], [DateSetup], [DateLastContact], [DateNextContact], [ArContac"& _ 
                "tDaysPastDue], [ArHoldDaysPastDue], [FrghtCode], [ArTermsCode], [DateLastCrApp],"& _ 
                " [InvTypeCode], [DefaultShipLoc], [dMmyySetup], [dMmyyLastActive], [dPartOrLabel"& _ 
                "Sw], [dScrnSortOption], [SalesRank], [ShipToOkFlag], [DaClass], [CountryCode], ["& _ 
                "MarketCode], [RegionCode], [DivisionCode], [opMmyySetup], [opMmyyLastActive], [r"& _ 
                "MmyySetup], [rMmyyLastActive], [WineOcDistListCode], [PosOcDistListCode], [Sales"& _ 
                "TypeCode], [CorporateCustNo], [GroupToCustNo], [DepleteToCustNo], [FinancialCode"& _ 
                "], [LegalComplianceCode], [ShipVia], [ConvertToCust], [InvUpcSw], [TaxExemptCode"& _ 
                "], [DefaultToLoc], [ParExemptSw], [CarDate], [StateCustCat], [CRCRecValue]) VALU"& _ 
                "ES (@CustNo, @CustName, @Addr1, @Addr2, @City, @StateCode, @ZipCode, @MailListCo"& _ 
                "de, @BillToCustNo, @ShipToCount, @AreaCode, @PhoneNo, @SalesCategoryCode, @Slsmn"& _ 
                "No, @BrkrNo, @RevisionDate, @LastPayDate, @DepositAmt, @BalDue, @InvOut, @OrdOut"& _ 
                ", @OrdOutAmt, @AveragePaymentDays, @DepositOrdAmt, @InvForever, @CreditLimit, @C"& _ 
                "ustStatusCode, @CreditAllowedCode, @AllocCode, @SalesTaxStatusCode, @ResaleNumbe"& _ 
                "r, @PricingClassCode, @ContactPerson, @MoreInfo, @DlvryInst1, @DlvryInst2, @Dlvr"& _ 
                "yInst3, @CustNameSortSeq, @DateOfLastOrd, @StatementCode, @DlvryZone, @DateOfLas"& _ 
                "tSale, @InactiveFlag, @SpecialHandlingCode, @GeographicArea, @CustType, @ArLedge"& _ 
                "rCode, @PickslipPrices, @DateSetup, @DateLastContact, @DateNextContact, @ArConta"& _ 
                "ctDaysPastDue, @ArHoldDaysPastDue, @FrghtCode, @ArTermsCode, @DateLastCrApp, @In"& _ 
                "vTypeCode, @DefaultShipLoc, @dMmyySetup, @dMmyyLastActive, @dPartOrLabelSw, @dSc"& _ 
                "rnSortOption, @SalesRank, @ShipToOkFlag, @DaClass, @CountryCode, @MarketCode, @R"& _ 
                "egionCode, @DivisionCode, @opMmyySetup, @opMmyyLastActive, @rMmyySetup, @rMmyyLa"& _ 
                "stActive, @WineOcDistListCode, @PosOcDistListCode, @SalesTypeCode, @CorporateCus"& _ 
                "tNo, @GroupToCustNo, @DepleteToCustNo, @FinancialCode, @LegalComplianceCode, @Sh"& _ 
                "ipVia, @ConvertToCust, @InvUpcSw, @TaxExemptCode, @DefaultToLoc, @ParExemptSw, @C"& _ 
                "arDate, @StateCustCat, @CRCRecValue)"
            Me._adapter.InsertCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CustNo", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CustNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CustName", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CustName", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Addr1", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Addr1", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Addr2", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Addr2", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@City", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "City", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@StateCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "StateCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ZipCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ZipCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@MailListCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "MailListCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@BillToCustNo", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "BillToCustNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ShipToCount", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ShipToCount", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@AreaCode", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "AreaCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@PhoneNo", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "PhoneNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SalesCategoryCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SalesCategoryCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SlsmnNo", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SlsmnNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@BrkrNo", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "BrkrNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@RevisionDate", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "RevisionDate", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@LastPayDate", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "LastPayDate", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DepositAmt", Global.System.Data.SqlDbType.Decimal, 0, Global.System.Data.ParameterDirection.Input, 18, 2, "DepositAmt", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@BalDue", Global.System.Data.SqlDbType.Decimal, 0, Global.System.Data.ParameterDirection.Input, 18, 2, "BalDue", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InvOut", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InvOut", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@OrdOut", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "OrdOut", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@OrdOutAmt", Global.System.Data.SqlDbType.Decimal, 0, Global.System.Data.ParameterDirection.Input, 18, 2, "OrdOutAmt", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@AveragePaymentDays", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "AveragePaymentDays", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DepositOrdAmt", Global.System.Data.SqlDbType.Decimal, 0, Global.System.Data.ParameterDirection.Input, 18, 2, "DepositOrdAmt", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InvForever", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InvForever", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CreditLimit", Global.System.Data.SqlDbType.Decimal, 0, Global.System.Data.ParameterDirection.Input, 18, 2, "CreditLimit", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CustStatusCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CustStatusCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CreditAllowedCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CreditAllowedCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@AllocCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "AllocCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SalesTaxStatusCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SalesTaxStatusCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ResaleNumber", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ResaleNumber", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@PricingClassCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "PricingClassCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ContactPerson", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ContactPerson", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@MoreInfo", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "MoreInfo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DlvryInst1", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DlvryInst1", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DlvryInst2", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DlvryInst2", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DlvryInst3", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DlvryInst3", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CustNameSortSeq", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CustNameSortSeq", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DateOfLastOrd", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DateOfLastOrd", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@StatementCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "StatementCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DlvryZone", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DlvryZone", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DateOfLastSale", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DateOfLastSale", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InactiveFlag", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InactiveFlag", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SpecialHandlingCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SpecialHandlingCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@GeographicArea", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "GeographicArea", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CustType", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CustType", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ArLedgerCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ArLedgerCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@PickslipPrices", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "PickslipPrices", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DateSetup", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DateSetup", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DateLastContact", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DateLastContact", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DateNextContact", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DateNextContact", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ArContactDaysPastDue", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ArContactDaysPastDue", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ArHoldDaysPastDue", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ArHoldDaysPastDue", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FrghtCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FrghtCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ArTermsCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ArTermsCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DateLastCrApp", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DateLastCrApp", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InvTypeCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InvTypeCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DefaultShipLoc", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DefaultShipLoc", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@dMmyySetup", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "dMmyySetup", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@dMmyyLastActive", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "dMmyyLastActive", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@dPartOrLabelSw", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "dPartOrLabelSw", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@dScrnSortOption", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "dScrnSortOption", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SalesRank", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SalesRank", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ShipToOkFlag", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ShipToOkFlag", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DaClass", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DaClass", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CountryCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CountryCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@MarketCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "MarketCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@RegionCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "RegionCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DivisionCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DivisionCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@opMmyySetup", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "opMmyySetup", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@opMmyyLastActive", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "opMmyyLastActive", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@rMmyySetup", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "rMmyySetup", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@rMmyyLastActive", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "rMmyyLastActive", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@WineOcDistListCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "WineOcDistListCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@PosOcDistListCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "PosOcDistListCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SalesTypeCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SalesTypeCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CorporateCustNo", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CorporateCustNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@GroupToCustNo", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "GroupToCustNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DepleteToCustNo", Global.System.Data.SqlDbType.SmallInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DepleteToCustNo", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FinancialCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FinancialCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@LegalComplianceCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "LegalComplianceCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ShipVia", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ShipVia", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ConvertToCust", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ConvertToCust", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InvUpcSw", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InvUpcSw", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TaxExemptCode", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TaxExemptCode", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@DefaultToLoc", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "DefaultToLoc", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ParExemptSw", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ParExemptSw", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CarDate", Global.System.Data.SqlDbType.SmallDateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CarDate", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@StateCustCat", Global.System.Data.SqlDbType.[Char], 0, Global.System.Data.ParameterDirection.Input, 0, 0, "StateCustCat", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CRCRecValue", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CRCRecValue", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitConnection()
            Me._connection = New Global.System.Data.SqlClient.SqlConnection()
            Me._connection.ConnectionString = Global.SoltaVel.My.MySettings.Default.TESTMainConnectionString
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.SqlClient.SqlCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.SqlClient.SqlCommand()
            Me._commandCollection(0).Connection = Me.Connection
            Me._commandCollection(0).CommandText = "SELECT CustNo, CustName, Addr1, Addr2, City, StateCode, ZipCode, MailListCode, Bi"& _ 
                "llToCustNo, ShipToCount, AreaCode, PhoneNo, SalesCategoryCode, SlsmnNo, BrkrNo, "& _ 
                "RevisionDate, LastPayDate, DepositAmt, BalDue, InvOut, OrdOut, OrdOutAmt, Averag"& _ 
                "ePaymentDays, DepositOrdAmt, InvForever, CreditLimit, CustStatusCode, CreditAllo"& _ 
                "wedCode, AllocCode, SalesTaxStatusCode, ResaleNumber, PricingClassCode, ContactP"& _ 
                "erson, MoreInfo, DlvryInst1, DlvryInst2, DlvryInst3, CustNameSortSeq, DateOfLast"& _ 
                "Ord, StatementCode, DlvryZone, DateOfLastSale, InactiveFlag, SpecialHandlingCode"& _ 
                ", GeographicArea, CustType, ArLedgerCode, PickslipPrices, DateSetup, DateLastCon"& _ 
                "tact, DateNextContact, ArContactDaysPastDue, ArHoldDaysPastDue, FrghtCode, ArTer"& _ 
                "msCode, DateLastCrApp, InvTypeCode, DefaultShipLoc, dMmyySetup, dMmyyLastActive,"& _ 
                " dPartOrLabelSw, dScrnSortOption, SalesRank, ShipToOkFlag, DaClass, CountryCode,"& _ 
                " MarketCode, RegionCode, DivisionCode, opMmyySetup, opMmyyLastActive, rMmyySetup"& _ 
                ", rMmyyLastActive, WineOcDistListCode, PosOcDistListCode, SalesTypeCode, Corpora"& _ 
                "teCustNo, GroupToCustNo, DepleteToCustNo, FinancialCode, LegalComplianceCode, Sh"& _ 
                "ipVia, ConvertToCust, InvUpcSw, TaxExemptCode, DefaultToLoc, ParExemptSw, CarDat"& _ 
                "e, StateCustCat, CRCRecValue FROM dbo.tblCustomers"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, true)>  _
        Public Overloads Overridable Function Fill(ByVal dataTable As TESTMainDataSet.tblCustomersDataTable) As Integer
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            If (Me.ClearBeforeFill = true) Then
                dataTable.Clear
            End If
            Dim returnValue As Integer = Me.Adapter.Fill(dataTable)
            Return returnValue
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.[Select], true)>  _
        Public Overloads Overridable Function GetData() As TESTMainDataSet.tblCustomersDataTable
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            Dim dataTable As TESTMainDataSet.tblCustomersDataTable = New TESTMainDataSet.tblCustomersDataTable()
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataTable As TESTMainDataSet.tblCustomersDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataSet As TESTMainDataSet) As Integer
            Return Me.Adapter.Update(dataSet, "tblCustomers")
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Insert, true)>  _
        Public Overloads Overridable Function Insert( _
                    ByVal CustNo As Global.System.Nullable(Of Short),  _
                    ByVal CustName As String,  _
                    ByVal Addr1 As String,  _
                    ByVal Addr2 As String,  _
                    ByVal City As String,  _
                    ByVal StateCode As String,  _
                    ByVal ZipCode As String,  _
                    ByVal MailListCode As String,  _
                    ByVal BillToCustNo As Global.System.Nullable(Of Short),  _
                    ByVal ShipToCount As Global.System.Nullable(Of Short),  _
                    ByVal AreaCode As Global.System.Nullable(Of Short),  _
                    ByVal PhoneNo As Global.System.Nullable(Of Integer),  _
                    ByVal SalesCategoryCode As String,  _
                    ByVal SlsmnNo As String,  _
                    ByVal BrkrNo As String,  _
                    ByVal RevisionDate As Global.System.Nullable(Of Date),  _
                    ByVal LastPayDate As Global.System.Nullable(Of Date),  _
                    ByVal DepositAmt As Global.System.Nullable(Of Decimal),  _
                    ByVal BalDue As Global.System.Nullable(Of Decimal),  _
                    ByVal InvOut As Global.System.Nullable(Of Short),  _
                    ByVal OrdOut As Global.System.Nullable(Of Short),  _
                    ByVal OrdOutAmt As Global.System.Nullable(Of Decimal),  _
                    ByVal AveragePaymentDays As Global.System.Nullable(Of Short),  _
                    ByVal DepositOrdAmt As Global.System.Nullable(Of Decimal),  _
                    ByVal InvForever As Global.System.Nullable(Of Integer),  _
                    ByVal CreditLimit As Global.System.Nullable(Of Decimal),  _
                    ByVal CustStatusCode As String,  _
                    ByVal CreditAllowedCode As String,  _
                    ByVal AllocCode As String,  _
                    ByVal SalesTaxStatusCode As String,  _
                    ByVal ResaleNumber As String,  _
                    ByVal PricingClassCode As String,  _
                    ByVal ContactPerson As String,  _
                    ByVal MoreInfo As String,  _
                    ByVal DlvryInst1 As String,  _
                    ByVal DlvryInst2 As String,  _
                    ByVal DlvryInst3 As String,  _
                    ByVal CustNameSortSeq As String,  _
                    ByVal DateOfLastOrd As Global.System.Nullable(Of Date),  _
                    ByVal StatementCode As String,  _
                    ByVal DlvryZone As String,  _
                    ByVal DateOfLastSale As Global.System.Nullable(Of Date),  _
                    ByVal InactiveFlag As String,  _
                    ByVal SpecialHandlingCode As String,  _
                    ByVal GeographicArea As String,  _
                    ByVal CustType As String,  _
                    ByVal ArLedgerCode As String,  _
                    ByVal PickslipPrices As String,  _
                    ByVal DateSetup As Global.System.Nullable(Of Date),  _
                    ByVal DateLastContact As Global.System.Nullable(Of Date),  _
                    ByVal DateNextContact As Global.System.Nullable(Of Date),  _
                    ByVal ArContactDaysPastDue As Global.System.Nullable(Of Short),  _
                    ByVal ArHoldDaysPastDue As Global.System.Nullable(Of Short),  _
                    ByVal FrghtCode As String,  _
                    ByVal ArTermsCode As String,  _
                    ByVal DateLastCrApp As Global.System.Nullable(Of Date),  _
                    ByVal InvTypeCode As String,  _
                    ByVal DefaultShipLoc As String,  _
                    ByVal dMmyySetup As Global.System.Nullable(Of Date),  _
                    ByVal dMmyyLastActive As Global.System.Nullable(Of Date),  _
                    ByVal dPartOrLabelSw As String,  _
                    ByVal dScrnSortOption As String,  _
                    ByVal SalesRank As Global.System.Nullable(Of Short),  _
                    ByVal ShipToOkFlag As String,  _
                    ByVal DaClass As String,  _
                    ByVal CountryCode As String,  _
                    ByVal MarketCode As String,  _
                    ByVal RegionCode As String,  _
                    ByVal DivisionCode As String,  _
                    ByVal opMmyySetup As Global.System.Nullable(Of Date),  _
                    ByVal opMmyyLastActive As Global.System.Nullable(Of Date),  _
                    ByVal rMmyySetup As Global.System.Nullable(Of Date),  _
                    ByVal rMmyyLastActive As Global.System.Nullable(Of Date),  _
                    ByVal WineOcDistListCode As String,  _
                    ByVal PosOcDistListCode As String,  _
                    ByVal SalesTypeCode As String,  _
                    ByVal CorporateCustNo As Global.System.Nullable(Of Short),  _
                    ByVal GroupToCustNo As Global.System.Nullable(Of Short),  _
                    ByVal DepleteToCustNo As Global.System.Nullable(Of Short),  _
                    ByVal FinancialCode As String,  _
                    ByVal LegalComplianceCode As String,  _
                    ByVal ShipVia As String,  _
                    ByVal ConvertToCust As String,  _
                    ByVal InvUpcSw As String,  _
                    ByVal TaxExemptCode As String,  _
                    ByVal DefaultToLoc As String,  _
                    ByVal ParExemptSw As String,  _
                    ByVal CarDate As Global.System.Nullable(Of Date),  _
                    ByVal StateCustCat As String,  _
                    ByVal CRCRecValue As Global.System.Nullable(Of Integer)) As Integer
            If (CustNo.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(0).Value = CType(CustNo.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(0).Value = Global.System.DBNull.Value
            End If
            If (CustName Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(1).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(1).Value = CType(CustName,String)
            End If
            If (Addr1 Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(2).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(2).Value = CType(Addr1,String)
            End If
            If (Addr2 Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(3).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(3).Value = CType(Addr2,String)
            End If
            If (City Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(4).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(4).Value = CType(City,String)
            End If
            If (StateCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(5).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(5).Value = CType(StateCode,String)
            End If
            If (ZipCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(6).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(6).Value = CType(ZipCode,String)
            End If
            If (MailListCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(7).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(7).Value = CType(MailListCode,String)
            End If
            If (BillToCustNo.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(8).Value = CType(BillToCustNo.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(8).Value = Global.System.DBNull.Value
            End If
            If (ShipToCount.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(9).Value = CType(ShipToCount.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(9).Value = Global.System.DBNull.Value
            End If
            If (AreaCode.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(10).Value = CType(AreaCode.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(10).Value = Global.System.DBNull.Value
            End If
            If (PhoneNo.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(11).Value = CType(PhoneNo.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(11).Value = Global.System.DBNull.Value
            End If
            If (SalesCategoryCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(12).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(12).Value = CType(SalesCategoryCode,String)
            End If
            If (SlsmnNo Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(13).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(13).Value = CType(SlsmnNo,String)
            End If
            If (BrkrNo Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(14).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(14).Value = CType(BrkrNo,String)
            End If
            If (RevisionDate.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(15).Value = CType(RevisionDate.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(15).Value = Global.System.DBNull.Value
            End If
            If (LastPayDate.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(16).Value = CType(LastPayDate.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(16).Value = Global.System.DBNull.Value
            End If
            If (DepositAmt.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(17).Value = CType(DepositAmt.Value,Decimal)
            Else
                Me.Adapter.InsertCommand.Parameters(17).Value = Global.System.DBNull.Value
            End If
            If (BalDue.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(18).Value = CType(BalDue.Value,Decimal)
            Else
                Me.Adapter.InsertCommand.Parameters(18).Value = Global.System.DBNull.Value
            End If
            If (InvOut.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(19).Value = CType(InvOut.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(19).Value = Global.System.DBNull.Value
            End If
            If (OrdOut.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(20).Value = CType(OrdOut.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(20).Value = Global.System.DBNull.Value
            End If
            If (OrdOutAmt.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(21).Value = CType(OrdOutAmt.Value,Decimal)
            Else
                Me.Adapter.InsertCommand.Parameters(21).Value = Global.System.DBNull.Value
            End If
            If (AveragePaymentDays.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(22).Value = CType(AveragePaymentDays.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(22).Value = Global.System.DBNull.Value
            End If
            If (DepositOrdAmt.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(23).Value = CType(DepositOrdAmt.Value,Decimal)
            Else
                Me.Adapter.InsertCommand.Parameters(23).Value = Global.System.DBNull.Value
            End If
            If (InvForever.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(24).Value = CType(InvForever.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(24).Value = Global.System.DBNull.Value
            End If
            If (CreditLimit.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(25).Value = CType(CreditLimit.Value,Decimal)
            Else
                Me.Adapter.InsertCommand.Parameters(25).Value = Global.System.DBNull.Value
            End If
            If (CustStatusCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(26).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(26).Value = CType(CustStatusCode,String)
            End If
            If (CreditAllowedCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(27).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(27).Value = CType(CreditAllowedCode,String)
            End If
            If (AllocCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(28).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(28).Value = CType(AllocCode,String)
            End If
            If (SalesTaxStatusCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(29).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(29).Value = CType(SalesTaxStatusCode,String)
            End If
            If (ResaleNumber Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(30).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(30).Value = CType(ResaleNumber,String)
            End If
            If (PricingClassCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(31).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(31).Value = CType(PricingClassCode,String)
            End If
            If (ContactPerson Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(32).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(32).Value = CType(ContactPerson,String)
            End If
            If (MoreInfo Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(33).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(33).Value = CType(MoreInfo,String)
            End If
            If (DlvryInst1 Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(34).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(34).Value = CType(DlvryInst1,String)
            End If
            If (DlvryInst2 Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(35).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(35).Value = CType(DlvryInst2,String)
            End If
            If (DlvryInst3 Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(36).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(36).Value = CType(DlvryInst3,String)
            End If
            If (CustNameSortSeq Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(37).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(37).Value = CType(CustNameSortSeq,String)
            End If
            If (DateOfLastOrd.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(38).Value = CType(DateOfLastOrd.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(38).Value = Global.System.DBNull.Value
            End If
            If (StatementCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(39).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(39).Value = CType(StatementCode,String)
            End If
            If (DlvryZone Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(40).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(40).Value = CType(DlvryZone,String)
            End If
            If (DateOfLastSale.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(41).Value = CType(DateOfLastSale.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(41).Value = Global.System.DBNull.Value
            End If
            If (InactiveFlag Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(42).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(42).Value = CType(InactiveFlag,String)
            End If
            If (SpecialHandlingCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(43).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(43).Value = CType(SpecialHandlingCode,String)
            End If
            If (GeographicArea Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(44).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(44).Value = CType(GeographicArea,String)
            End If
            If (CustType Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(45).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(45).Value = CType(CustType,String)
            End If
            If (ArLedgerCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(46).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(46).Value = CType(ArLedgerCode,String)
            End If
            If (PickslipPrices Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(47).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(47).Value = CType(PickslipPrices,String)
            End If
            If (DateSetup.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(48).Value = CType(DateSetup.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(48).Value = Global.System.DBNull.Value
            End If
            If (DateLastContact.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(49).Value = CType(DateLastContact.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(49).Value = Global.System.DBNull.Value
            End If
            If (DateNextContact.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(50).Value = CType(DateNextContact.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(50).Value = Global.System.DBNull.Value
            End If
            If (ArContactDaysPastDue.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(51).Value = CType(ArContactDaysPastDue.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(51).Value = Global.System.DBNull.Value
            End If
            If (ArHoldDaysPastDue.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(52).Value = CType(ArHoldDaysPastDue.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(52).Value = Global.System.DBNull.Value
            End If
            If (FrghtCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(53).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(53).Value = CType(FrghtCode,String)
            End If
            If (ArTermsCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(54).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(54).Value = CType(ArTermsCode,String)
            End If
            If (DateLastCrApp.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(55).Value = CType(DateLastCrApp.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(55).Value = Global.System.DBNull.Value
            End If
            If (InvTypeCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(56).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(56).Value = CType(InvTypeCode,String)
            End If
            If (DefaultShipLoc Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(57).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(57).Value = CType(DefaultShipLoc,String)
            End If
            If (dMmyySetup.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(58).Value = CType(dMmyySetup.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(58).Value = Global.System.DBNull.Value
            End If
            If (dMmyyLastActive.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(59).Value = CType(dMmyyLastActive.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(59).Value = Global.System.DBNull.Value
            End If
            If (dPartOrLabelSw Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(60).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(60).Value = CType(dPartOrLabelSw,String)
            End If
            If (dScrnSortOption Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(61).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(61).Value = CType(dScrnSortOption,String)
            End If
            If (SalesRank.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(62).Value = CType(SalesRank.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(62).Value = Global.System.DBNull.Value
            End If
            If (ShipToOkFlag Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(63).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(63).Value = CType(ShipToOkFlag,String)
            End If
            If (DaClass Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(64).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(64).Value = CType(DaClass,String)
            End If
            If (CountryCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(65).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(65).Value = CType(CountryCode,String)
            End If
            If (MarketCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(66).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(66).Value = CType(MarketCode,String)
            End If
            If (RegionCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(67).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(67).Value = CType(RegionCode,String)
            End If
            If (DivisionCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(68).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(68).Value = CType(DivisionCode,String)
            End If
            If (opMmyySetup.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(69).Value = CType(opMmyySetup.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(69).Value = Global.System.DBNull.Value
            End If
            If (opMmyyLastActive.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(70).Value = CType(opMmyyLastActive.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(70).Value = Global.System.DBNull.Value
            End If
            If (rMmyySetup.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(71).Value = CType(rMmyySetup.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(71).Value = Global.System.DBNull.Value
            End If
            If (rMmyyLastActive.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(72).Value = CType(rMmyyLastActive.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(72).Value = Global.System.DBNull.Value
            End If
            If (WineOcDistListCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(73).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(73).Value = CType(WineOcDistListCode,String)
            End If
            If (PosOcDistListCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(74).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(74).Value = CType(PosOcDistListCode,String)
            End If
            If (SalesTypeCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(75).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(75).Value = CType(SalesTypeCode,String)
            End If
            If (CorporateCustNo.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(76).Value = CType(CorporateCustNo.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(76).Value = Global.System.DBNull.Value
            End If
            If (GroupToCustNo.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(77).Value = CType(GroupToCustNo.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(77).Value = Global.System.DBNull.Value
            End If
            If (DepleteToCustNo.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(78).Value = CType(DepleteToCustNo.Value,Short)
            Else
                Me.Adapter.InsertCommand.Parameters(78).Value = Global.System.DBNull.Value
            End If
            If (FinancialCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(79).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(79).Value = CType(FinancialCode,String)
            End If
            If (LegalComplianceCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(80).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(80).Value = CType(LegalComplianceCode,String)
            End If
            If (ShipVia Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(81).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(81).Value = CType(ShipVia,String)
            End If
            If (ConvertToCust Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(82).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(82).Value = CType(ConvertToCust,String)
            End If
            If (InvUpcSw Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(83).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(83).Value = CType(InvUpcSw,String)
            End If
            If (TaxExemptCode Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(84).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(84).Value = CType(TaxExemptCode,String)
            End If
            If (DefaultToLoc Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(85).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(85).Value = CType(DefaultToLoc,String)
            End If
            If (ParExemptSw Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(86).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(86).Value = CType(ParExemptSw,String)
            End If
            If (CarDate.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(87).Value = CType(CarDate.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(87).Value = Global.System.DBNull.Value
            End If
            If (StateCustCat Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(88).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(88).Value = CType(StateCustCat,String)
            End If
            If (CRCRecValue.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(89).Value = CType(CRCRecValue.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(89).Value = Global.System.DBNull.Value
            End If
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.InsertCommand.Connection.State
            If ((Me.Adapter.InsertCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.InsertCommand.Connection.Open
            End If
            Try 
                Dim returnValue As Integer = Me.Adapter.InsertCommand.ExecuteNonQuery
                Return returnValue
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.InsertCommand.Connection.Close
                End If
            End Try
        End Function
    End Class
    
End Namespace
