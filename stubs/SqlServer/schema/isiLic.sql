-- isiLic: the licence database of the SqlServer stand-in (development and tests). Its tables stay
-- empty of licences: no script, test or run adds one, so every licence check is refused.
-- T-SQL; the stand-in translates it for SQLite when it makes isiLic.db.
CREATE TABLE [dbo].[isi_Licenca](
	[Licenca_Id] [int] NOT NULL,
	[Aplicacao_Id] [int] NOT NULL,
	[Cliente_Id] [int] NULL,
	[Dist_Id] [int] NULL,
	[Licenca_Versao] [nvarchar](20) NULL,
	[Licenca_NPostos] [int] NULL,
	[Licenca_DataValidade] [datetime] NULL,
	[Licenca_Modulos] [nvarchar](255) NULL,
	[Licenca_Senha] [nvarchar](50) NULL,
 CONSTRAINT [PK_isi_Licenca] PRIMARY KEY CLUSTERED ([Aplicacao_Id] ASC, [Licenca_Id] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[isi_Equipamentos](
	[Aplicacao_Id] [int] NOT NULL,
	[Licenca_Id] [int] NOT NULL,
	[Equipamento_MotherBoard_SerialNumber] [nvarchar](100) NOT NULL,
	[Equipamento_Processador_SerialNumber] [nvarchar](100) NOT NULL,
	[Equipamento_Disco_SerialNumber] [nvarchar](100) NOT NULL,
	[Equipamento_NomeMaquina] [nvarchar](100) NULL,
 CONSTRAINT [PK_isi_Equipamentos] PRIMARY KEY CLUSTERED ([Aplicacao_Id] ASC, [Equipamento_MotherBoard_SerialNumber] ASC,
	[Equipamento_Processador_SerialNumber] ASC, [Equipamento_Disco_SerialNumber] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[isi_Cliente](
	[Cliente_Id] [int] NOT NULL,
	[Cliente_Nome] [nvarchar](100) NULL,
 CONSTRAINT [PK_isi_Cliente] PRIMARY KEY CLUSTERED ([Cliente_Id] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[isi_Distribuidores](
	[Distribuidor_Id] [int] NOT NULL,
	[Distribuidor_Nome] [nvarchar](100) NULL,
 CONSTRAINT [PK_isi_Distribuidores] PRIMARY KEY CLUSTERED ([Distribuidor_Id] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[isi_Acesso](
	[Acesso_Processador_SerialNumber] [nvarchar](100) NULL,
	[Acesso_MotherBoard_SerialNumber] [nvarchar](100) NULL,
	[Acesso_Disco_SerialNumber] [nvarchar](100) NULL,
	[Acesso_Data] [datetime] NULL,
	[Aplicacao_Id] [int] NULL,
	[Acesso_Versao] [nvarchar](50) NULL,
	[Acesso_VersaoOS] [nvarchar](200) NULL
) ON [PRIMARY]
GO
CREATE TABLE [dbo].[isi_Aplicacao](
	[Aplicacao_Id] [int] NOT NULL,
	[Aplicacao_UltimaVersao] [nvarchar](50) NULL,
 CONSTRAINT [PK_isi_Aplicacao] PRIMARY KEY CLUSTERED ([Aplicacao_Id] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
