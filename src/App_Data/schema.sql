-- The database the site runs on, in the SQL that SQLite runs (the SQL Server stand-in in stubs/SqlServer
-- attaches the data file as [dbo] and creates it from this file when it is missing).
-- Dates are text 'yyyy-MM-dd HH:mm:ss'; bit columns hold 0/1.

CREATE TABLE [dbo].[UserLevels] ([UserLevelID] INTEGER PRIMARY KEY, [UserLevelName] nvarchar(255));
INSERT INTO [dbo].[UserLevels] VALUES (1, 'Administrator'), (2, 'Guest');

CREATE TABLE [dbo].[Users] ([UserID] INTEGER PRIMARY KEY, [UserName] nvarchar(50), [Password] nvarchar(50),
    [FullName] nvarchar(255), [UserLevelID] int);
INSERT INTO [dbo].[Users] VALUES (1, 'admin', 'admin', 'Administrator', 1), (2, 'guest', 'guest', 'Guest User', 2);

-- Permission bits: 1 add, 2 delete, 4 edit, 8 list. Level 2 (Guest) has no rows, so no rights.
CREATE TABLE [dbo].[UserLevelPermissions] ([UserLevelID] int, [TableName] nvarchar(255), [Permission] int);
INSERT INTO [dbo].[UserLevelPermissions] VALUES (1, 'CompanyApplicationServices', 15),
    (1, 'CompanyApplicationServices_Archive', 15), (1, 'MailingList', 15), (1, 'Main_Slider', 15), (1, 'Client', 15),
    (1, 'Company_AboutDictionary', 15);

CREATE TABLE [dbo].[Company] ([CompanyID] INTEGER PRIMARY KEY, [Name_Unused] nvarchar(255));
INSERT INTO [dbo].[Company] VALUES (1, 'Blue Sky Travel'), (2, 'Desert Tours'), (3, 'Gulf Holidays');

CREATE TABLE [dbo].[Application] ([ApplicationID] INTEGER PRIMARY KEY, [ApplicationName] nvarchar(255));
INSERT INTO [dbo].[Application] VALUES (1, 'Booking'), (2, 'Hotels'), (3, 'Visas');

CREATE TABLE [dbo].[ApplicationServices] ([ApplicationServiceID] INTEGER PRIMARY KEY, [ServiceName] nvarchar(255),
    [ApplicationID] int);
INSERT INTO [dbo].[ApplicationServices] VALUES (1, 'Flight Booking', 1), (2, 'Car Rental', 1), (3, 'Hotel Search', 2),
    (4, 'Room Reservation', 2), (5, 'Tourist Visa', 3), (6, 'Business Visa', 3);

CREATE TABLE [dbo].[Currency] ([CurrencyID] INTEGER PRIMARY KEY, [Name_Unused] nvarchar(50));
INSERT INTO [dbo].[Currency] VALUES (1, 'USD'), (2, 'EUR'), (3, 'SAR');

CREATE TABLE [dbo].[City] ([CityID] INTEGER PRIMARY KEY, [CityName] nvarchar(255));
INSERT INTO [dbo].[City] VALUES (1, 'Riyadh'), (2, 'Jeddah'), (3, 'Dubai');

CREATE TABLE [dbo].[Language] ([LanguageID] INTEGER PRIMARY KEY, [LanguageName] nvarchar(50));
INSERT INTO [dbo].[Language] VALUES (1, 'English'), (2, 'Arabic');

CREATE TABLE [dbo].[Company_About] ([AboutID] INTEGER PRIMARY KEY, [CompanyID] int, [AboutName] nvarchar(255));
INSERT INTO [dbo].[Company_About] VALUES (1, 1, 'About Blue Sky Travel'), (2, 2, 'About Desert Tours');

CREATE TABLE [dbo].[CompanyApplicationServices] ([ComAppServ_ID] INTEGER PRIMARY KEY, [CompanyID] int,
    [ApplicationID] int, [ApplicationServiceID] int, [FromDate] datetime, [ToDate] datetime, [IsActive] bit,
    [Price] money, [CurrencyID] int, [IsPaid] bit, [PayDate] datetime, [Email] nvarchar(255), [Notes] ntext,
    [UserID_Add] int, [Date_Add] datetime, [UserID_Edit] int, [Date_Edit] datetime);
INSERT INTO [dbo].[CompanyApplicationServices] VALUES
    (1, 1, 1, 1, '2024-01-01 00:00:00', '2024-12-31 00:00:00', 1, 1500.5, 1, 1, '2024-01-05 00:00:00',
     'billing@bluesky.example', 'Yearly booking service', 1, '2024-01-01 09:30:00', NULL, NULL),
    (2, 2, 2, 3, '2024-03-01 00:00:00', '2025-02-28 00:00:00', 0, 800, 2, 0, NULL,
     'accounts@deserttours.example', NULL, 1, '2024-02-20 14:00:00', 1, '2024-02-21 10:15:00');

CREATE TABLE [dbo].[CompanyApplicationServices_Archive] ([ArchiveID] INTEGER PRIMARY KEY, [ComAppServ_ID] int,
    [FromDate] datetime, [ToDate] datetime, [Price] money, [IsPaid] bit, [PayDate] datetime);
INSERT INTO [dbo].[CompanyApplicationServices_Archive] VALUES
    (1, 1, '2022-01-01 00:00:00', '2022-12-31 00:00:00', 1200, 1, '2022-01-10 00:00:00'),
    (2, 1, '2023-01-01 00:00:00', '2023-12-31 00:00:00', 1350.75, 1, '2023-01-08 00:00:00'),
    (3, 2, '2023-03-01 00:00:00', '2024-02-29 00:00:00', 750, 0, NULL);

CREATE TABLE [dbo].[MailingList] ([MailingID] INTEGER PRIMARY KEY, [RegisterDate] datetime, [Name] nvarchar(255),
    [CompanyName] nvarchar(255), [MobileNo] nvarchar(50), [Email] nvarchar(255), [Active] bit, [Remove] bit);
INSERT INTO [dbo].[MailingList] VALUES
    (1, '2024-05-01 00:00:00', 'Sara Ahmed', 'Blue Sky Travel', '0501234567', 'sara@bluesky.example', 1, 0),
    (2, '2024-06-15 00:00:00', 'Omar Khalid', 'Desert Tours', '0559876543', 'omar@deserttours.example', 0, 1);

CREATE TABLE [dbo].[Main_Slider] ([SliderID] INTEGER PRIMARY KEY, [TitleAR] nvarchar(255), [TitleEN] nvarchar(255),
    [EndDate] datetime, [SortAR] int, [SortEN] int, [ShowEN] bit, [ShowAR] bit);
INSERT INTO [dbo].[Main_Slider] VALUES
    (1, 'عروض الصيف', 'Summer Offers', '2025-09-30 00:00:00', 1, 1, 1, 1),
    (2, 'رحلات العمرة', 'Umrah Trips', '2025-12-31 00:00:00', 2, 2, 1, 1),
    (3, 'فنادق دبي', 'Dubai Hotels', '2025-06-30 00:00:00', 3, 3, 1, 0),
    (4, 'تأشيرات سياحية', 'Tourist Visas', NULL, 4, 4, 0, 1);

CREATE TABLE [dbo].[Client] ([ClientID] INTEGER PRIMARY KEY, [CompanyID] int, [RegisteredFromApplicationID] int,
    [ClientName] nvarchar(255), [ClientCityID] int, [ClientMail] nvarchar(255), [RegisterDate] datetime, [UserID] int);
INSERT INTO [dbo].[Client] VALUES
    (1, 1, 1, 'Ali Hassan', 1, 'ali@example.com', '2024-02-10 00:00:00', 1),
    (2, 1, 2, 'Mona Saleh', 2, 'mona@example.com', '2024-04-22 00:00:00', 1),
    (3, 2, 3, 'John Smith', 3, 'john@example.com', '2024-07-01 00:00:00', 2);

CREATE TABLE [dbo].[Company_AboutDictionary] ([DictionaryID] INTEGER PRIMARY KEY, [AboutID] int, [LanguageID] int,
    [Title] nvarchar(500), [Description] ntext);
INSERT INTO [dbo].[Company_AboutDictionary] VALUES
    (1, 1, 1, 'Who we are', 'Blue Sky Travel books flights and hotels across the Gulf.'),
    (2, 1, 2, 'من نحن', 'بلو سكاي للسفر تحجز الرحلات والفنادق في الخليج.');
