-- ixledor.infragisticstools: tables of the grid and control tools (T-SQL for SQL Server).
-- One statement per block; each ends with a semicolon.

-- Grid tools: user layouts, control positions, grid strings, captions, ribbon configuration

CREATE TABLE [tbl_sys_user_settings_masks] (
    [IDUser] uniqueidentifier,
    [IDMandant] uniqueidentifier,
    [Form] nvarchar(255),
    [Object] nvarchar(255),
    [Value] int,
    [Description] nvarchar(max)
);

CREATE TABLE [tbl_sys_user_settings_objects] (
    [IDUser] uniqueidentifier,
    [IDMandant] uniqueidentifier,
    [Form] nvarchar(255),
    [Object] nvarchar(255),
    [Art] nvarchar(255),
    [X] int,
    [Y] int
);

CREATE TABLE [tbl_sys_user_settings_language] (
    [Field] nvarchar(255),
    [Description] nvarchar(max),
    [Language] nvarchar(255)
);

CREATE TABLE [tbl_sys_controls_language] (
    [control] nvarchar(255),
    [language] nvarchar(255),
    [field] nvarchar(255),
    [description] nvarchar(max)
);

CREATE TABLE [tbl_sys_inscriptions] (
    [form] nvarchar(255),
    [control] nvarchar(255),
    [name] nvarchar(255),
    [text] nvarchar(max),
    [name2] nvarchar(255),
    [text2] nvarchar(max),
    [band2] int,
    [at] nvarchar(255),
    [sorting] int,
    [language] nvarchar(255)
);

CREATE TABLE [tbl_sys_toolbarsmanager_configuration] (
    [Id] uniqueidentifier,
    [Id_tab] uniqueidentifier,
    [Id_group] uniqueidentifier,
    [Form] nvarchar(255),
    [Type] nvarchar(255),
    [Key] nvarchar(255),
    [Caption] nvarchar(255),
    [Order] int,
    [Image_large] varbinary(max),
    [Image_small] varbinary(max),
    [Size] int,
    [Visible] bit
);
