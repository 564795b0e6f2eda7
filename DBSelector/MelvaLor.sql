CREATE DATABASE [MelvaLor]
GO
CREATE TABLE Location (
    LocationID int NOT NULL PRIMARY KEY,
    Name varchar(50) NOT NULL,
    BumpCode int NOT NULL DEFAULT 0,
    Corporate bit NOT NULL DEFAULT 0
)
GO
CREATE TABLE SystemOptions (
    OptionName varchar(50) NOT NULL PRIMARY KEY,
    OptionValue varchar(255) NULL
)
GO
