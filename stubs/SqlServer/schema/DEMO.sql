-- DEMO: the business database of the SqlServer stand-in (development and tests), empty.
-- T-SQL; the stand-in translates it for SQLite when it makes DEMO.db.
SET ANSI_NULLS ON
GO
SET QUOTED_IDENTIFIER ON
GO
CREATE TABLE [dbo].[Empresa](
	[Nome] [nvarchar](100) NULL,
	[NumContr] [nvarchar](20) NULL
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[Bancos](
	[Codigo] [nvarchar](4) NOT NULL,
	[Nome] [nvarchar](50) NULL,
 CONSTRAINT [PK_Bancos] PRIMARY KEY CLUSTERED ([Codigo] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[Clientes](
	[Codigo] [nvarchar](12) NOT NULL,
	[Nome] [nvarchar](100) NULL,
	[NContrib] [nvarchar](20) NULL,
	[Pais] [nvarchar](3) NULL,
 CONSTRAINT [PK_Clientes] PRIMARY KEY CLUSTERED ([Codigo] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[Fornec](
	[Codigo] [nvarchar](12) NOT NULL,
	[Nome] [nvarchar](100) NULL,
	[NContrib] [nvarchar](20) NULL,
	[Pais] [nvarchar](3) NULL,
 CONSTRAINT [PK_Fornec] PRIMARY KEY CLUSTERED ([Codigo] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[Paises](
	[Cod] [nvarchar](3) NOT NULL,
	[CodIntra] [nvarchar](2) NULL,
 CONSTRAINT [PK_Paises] PRIMARY KEY CLUSTERED ([Cod] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[DocccCab](
	[TpTerc] [smallint] NOT NULL,
	[TpDoc] [nvarchar](4) NOT NULL,
	[SeriePgt] [nvarchar](5) NOT NULL,
	[NumDoc] [int] NOT NULL,
	[Terceiro] [nvarchar](12) NULL,
	[Data] [datetime] NULL,
	[Ano] [smallint] NULL,
	[VlRegul] [money] NULL,
	[VlDesc] [money] NULL,
	[BncEmp] [nvarchar](4) NULL,
	[Moeda] [nvarchar](3) NULL,
	[NVias] [smallint] NULL,
	[AreaG] [smallint] NULL,
	[NatConta] [smallint] NULL,
	[SinalCt] [smallint] NULL,
 CONSTRAINT [PK_DocccCab] PRIMARY KEY CLUSTERED ([TpTerc] ASC, [TpDoc] ASC, [SeriePgt] ASC, [NumDoc] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[docgccab](
	[TpTerc] [smallint] NOT NULL,
	[TpDoc] [nvarchar](4) NOT NULL,
	[Serie] [nvarchar](5) NOT NULL,
	[NumDoc] [int] NOT NULL,
	[Terceiro] [nvarchar](12) NULL,
	[Data] [datetime] NULL,
	[TotDocMB] [money] NULL,
	[Moeda] [nvarchar](3) NULL,
	[NVias] [smallint] NULL,
	[AreaG] [smallint] NULL,
	[NatConta] [smallint] NULL,
	[SinalCt] [smallint] NULL,
 CONSTRAINT [PK_docgccab] PRIMARY KEY CLUSTERED ([TpTerc] ASC, [TpDoc] ASC, [Serie] ASC, [NumDoc] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[MovCtb](
	[Conta] [nvarchar](20) NOT NULL,
	[Ano] [smallint] NOT NULL,
	[Mes] [smallint] NOT NULL,
	[DataDoc] [datetime] NULL,
	[DbCr] [smallint] NULL,
	[Valor] [money] NULL,
	[Nat] [smallint] NULL,
	[StatAc] [smallint] NULL
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[Pendente](
	[TpTerc] [smallint] NOT NULL,
	[Terceiro] [nvarchar](12) NOT NULL,
	[TpCnt] [smallint] NULL,
	[DebCred] [smallint] NULL,
	[VlPende] [money] NULL,
	[VlTit] [money] NULL,
	[DataPgt] [datetime] NULL,
	[AreaGes] [smallint] NULL
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[velvovo_TES_Valores](
	[Data] [datetime] NOT NULL,
	[Ord] [nvarchar](15) NOT NULL,
	[Descr] [nvarchar](30) NULL,
	[Valor] [money] NULL,
	[Tipo] [smallint] NULL,
 CONSTRAINT [PK_velvovo_TES_Valores] PRIMARY KEY CLUSTERED ([Data] ASC, [Ord] ASC)
 WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
GO
