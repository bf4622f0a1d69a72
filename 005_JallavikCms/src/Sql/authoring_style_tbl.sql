-- The styles authors apply in the content editor (005's StyleManager, through StyleDal), in the
-- site database: a name, the type (0 inline, 1 block), the tags the style applies to, its CSS
-- value and a sample text.
IF OBJECT_ID(N'dbo.authoring_style_tbl', N'U') IS NULL
CREATE TABLE dbo.authoring_style_tbl (
    style_id bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    style_name nvarchar(50) NOT NULL,
    style_type int NOT NULL DEFAULT 0,
    style_taglist nvarchar(max) NULL,
    style_value nvarchar(max) NULL,
    style_sample_value nvarchar(max) NULL
);
