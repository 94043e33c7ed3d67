-- ElviLor schema (T-SQL, SQL Server): the fixed tables that src/*.vb read or write but do not create (the yearly Tab*<year> tables and the VTab* views come from the files' own Create* methods).
CREATE TABLE [dbo].[TabCode](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[SysGroupName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[SysGroupText] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Toptype] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Sort] [int] NULL,
	CONSTRAINT [PK_TabCode] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabTwo](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[GroupOneID] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Code] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Enable] [bit] NULL,
	[Visible] [bit] NULL,
	CONSTRAINT [PK_TabTwo] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabToolStrip](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[CodeName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CodeText] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[CodeImage] [image] NULL,
	CONSTRAINT [PK_TabToolStrip] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabToolTwo](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[GroupId] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Code] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Enable] [bit] NULL,
	[Visible] [bit] NULL,
	CONSTRAINT [PK_TabToolTwo] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMCode](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[SysGroupName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[SysGroupText] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Toptype] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Sort] [int] NULL,
	CONSTRAINT [PK_TabHRMCode] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMTwo](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[GroupOneID] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Code] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Enable] [bit] NULL,
	[Visible] [bit] NULL,
	CONSTRAINT [PK_TabHRMTwo] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabOne](
	[SysGroupOneID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[SysGroupOneName] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabOne] PRIMARY KEY CLUSTERED ([SysGroupOneID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabGroupBeerMachineReportTwo](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[GroupOneID] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[TabName] [varchar](128) COLLATE Chinese_PRC_CI_AS NULL,
	[Code] [varchar](128) COLLATE Chinese_PRC_CI_AS NULL,
	[Visible] [int] NULL,
	[Sort] [int] NULL,
	CONSTRAINT [PK_TabGroupBeerMachineReportTwo] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabGroupTabName](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[GroupId] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[TabName] [varchar](128) COLLATE Chinese_PRC_CI_AS NULL,
	[SQLValue] [varchar](4000) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabGroupTabName] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabWP](
	[WPX_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_GG] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_YS] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_TM] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[dw] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPL_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[UpNumber] [decimal](18, 4) NULL,
	[DownNumber] [decimal](18, 4) NULL,
	CONSTRAINT [PK_TabWP] PRIMARY KEY CLUSTERED ([WPX_ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabWPType](
	[WPL_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[WPL_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabWPType] PRIMARY KEY CLUSTERED ([WPL_ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabCKS](
	[CK_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[CK_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabCKS] PRIMARY KEY CLUSTERED ([CK_ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabEmployees](
	[EmployeeID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[LastName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabEmployees] PRIMARY KEY CLUSTERED ([EmployeeID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabDepatement](
	[DP_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[DP_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabDepatement] PRIMARY KEY CLUSTERED ([DP_ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabAuthors](
	[QY_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[AU_jName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabAuthors] PRIMARY KEY CLUSTERED ([QY_ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabPD](
	[PD_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[PD_Psn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PD_PsnII] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PD_DateTime] [datetime] NULL,
	CONSTRAINT [PK_TabPD] PRIMARY KEY CLUSTERED ([PD_ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabEngNum](
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NOT NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[DD_Number] [decimal](18, 4) NULL,
	[StartDate] [datetime] NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabEngNum] PRIMARY KEY CLUSTERED ([EngNum]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabEngNumPlan](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[StartDate] [datetime] NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[MaterialId] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Materials] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Sfts] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Customer] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Number] [decimal](18, 4) NULL,
	[Staus] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabEngNumPlan] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabEngNumAlgorithm](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[TotalAllNum] [decimal](18, 4) NULL,
	[price] [money] NULL,
	CONSTRAINT [PK_TabEngNumAlgorithm] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabEngNumWPX](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Ingredients] [int] NULL,
	[TotalConsumption] [decimal](18, 4) NULL,
	CONSTRAINT [PK_TabEngNumWPX] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabItemsPrice](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Dpt] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[B_Price] [money] NULL,
	[B_Money] [money] NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabItemsPrice] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabDptQuote](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Dpt] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DD_Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[B_Price] [money] NULL,
	[B_Money] [money] NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabDptQuote] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabDptQuoteWorkers](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Dpt] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[B_Price] [money] NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabDptQuoteWorkers] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabQuotationSubject](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[DP_Name] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabQuotationSubject] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabProductiondp](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[DP_Name] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabProductiondp] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabProductionRecords](
	[ID] [int] IDENTITY (1, 1) NOT NULL,
	[Production] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[StartDate] [datetime] NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](230) COLLATE Chinese_PRC_CI_AS NULL,
	[DW] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DD_Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Create_Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[All_Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[G_X] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[G_Price] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[G_Money] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[B_Price] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[B_Money] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[HitVersionNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[H_Price] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[H_Money] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[AllMony] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[BatsNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PF] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PsnNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[P_B] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[KLNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Gauges] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Num] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[LinkTrue] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PandNlink] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[AllLink] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[GroupB] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[finishProject] [int] NULL DEFAULT (0),
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL DEFAULT (getdate()),
	[finishPsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabProductionRecords] PRIMARY KEY CLUSTERED ([ID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabScreenSum01](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[KLNum] [decimal](18, 4) NULL,
	[All_GX] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[AllLink] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[G_Price] [money] NULL,
	[GroupB] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Monthly] [varchar](10) COLLATE Chinese_PRC_CI_AS NULL,
	[DW] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Checkout] [int] NULL DEFAULT (0),
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabScreenSum01] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabTaskAgt](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[Documentary] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[GroupB] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[G_X] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[TaskMonth] [varchar](10) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabTaskAgt] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabTaskArrangement](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[GroupB] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PdtDate] [varchar](10) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateNumber] [int] NULL,
	[TaskMonth] [varchar](10) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabTaskArrangement] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabMtlt](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[StartDate] [datetime] NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Dnum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DnumA] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[NumY] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabMtlt] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabMpt](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[StartDate] [datetime] NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_ID] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[NumY] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Dnum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabMpt] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabCptalone](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[StartDate] [datetime] NULL,
	[Customer] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[CptaloneNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Price] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Money] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Dty] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Groupb] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Reason] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[Responsible] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Materials] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[MaterialNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[MtlPrice] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Stainmoney] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[MaterialsMoney] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mpl] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[MplMoney] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabCptalone] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabSalessingle](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[Num] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Customer] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[StartDate] [datetime] NULL,
	[ATTN] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DeliveryStaff] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[BillingStaff] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Statistician] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabSalessingle] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabSalesDetail](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[Num] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[EngNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[SalesOrder] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WPX_Name] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[dw] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Number] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Price] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Money] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PriceType] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Sore] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabSalesDetail] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMCPY_dpt](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[CPY_dptName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CPY_dptText] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[CPY_dptToptype] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[sort] [int] NULL,
	[Disablelogo] [bit] NULL,
	[Top_CPY] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabHRMCPY_dpt] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMSkillsGroup](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[SkillsName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[SkillsText] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[SkillsTopType] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Top_Skills] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DisableLoge] [bit] NULL,
	[Sort] [int] NULL,
	CONSTRAINT [PK_TabHRMSkillsGroup] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMSkillsDY](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[SkillsName] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[SkillsGroup] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabHRMSkillsDY] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMPlan](
	[IDII] [int] IDENTITY (1, 1) NOT NULL,
	[PostDP] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[adress] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[PostName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[PsnNumber] [int] NULL,
	[planygxs] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[starDate] [datetime] NULL,
	[EndDate] [datetime] NULL,
	[PlanStatus] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabHRMPlan] PRIMARY KEY CLUSTERED ([IDII]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMPlanCZ](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[PlanID] [int] NULL,
	[CZdate] [datetime] NULL,
	CONSTRAINT [PK_TabHRMPlanCZ] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMCandidates](
	[CDID] [int] IDENTITY (1, 1) NOT NULL,
	[ZPPsnName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[phone] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[XL] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[WriteDate] [datetime] NULL,
	[WritePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[YPStaus] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CDPlans] [int] NULL,
	CONSTRAINT [PK_TabHRMCandidates] PRIMARY KEY CLUSTERED ([CDID]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMYPStatusCZ](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[PsnID] [int] NULL,
	[PsnNewStadus] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabHRMYPStatusCZ] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMOvertimeType](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[Coding] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Name] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabHRMOvertimeType] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMFileType](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[Coding] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Name] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabHRMFileType] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMTripType](
	[IdII] [int] IDENTITY (1, 1) NOT NULL,
	[Id] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[TipName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabHRMTripType] PRIMARY KEY CLUSTERED ([IdII]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMLeaveType](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[Coding] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[LeaveName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[CreateDate] [datetime] NULL DEFAULT (getdate()),
	CONSTRAINT [PK_TabHRMLeaveType] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHrmWage](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[JobNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[SubjectName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Money] [money] NULL,
	[WageId] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabHrmWage] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMPay](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[EmId] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[EmDpt] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[EmName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabHRMPay] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMPayslip](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[DDate] [datetime] NULL,
	[DNum] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[DTitle] [varchar](100) COLLATE Chinese_PRC_CI_AS NULL,
	[PayMonths] [varchar](20) COLLATE Chinese_PRC_CI_AS NULL,
	[PayLb] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	[Mark] [varchar](200) COLLATE Chinese_PRC_CI_AS NULL,
	[CreatePsn] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabHRMPayslip] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
CREATE TABLE [dbo].[TabHRMWageSubject](
	[Id] [int] IDENTITY (1, 1) NOT NULL,
	[SubjectName] [varchar](50) COLLATE Chinese_PRC_CI_AS NULL,
	CONSTRAINT [PK_TabHRMWageSubject] PRIMARY KEY CLUSTERED ([Id]) ON [PRIMARY]
) ON [PRIMARY];
