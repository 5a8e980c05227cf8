-- Reporting structures of the collector's SQL Server storage, run after the flow table is created
-- (Create table dialog, "Create the reporting views and functions"). The dialog replaces
-- %DATATABLE% with the flow table, %VIEWFIELDS% with the address columns as text (each ending in a
-- comma), and the %PROTOCOL…%/%APPLICATION…% placeholders with the lookups of the protocol and the
-- application of each flow. Each batch ends with a GO line.
IF OBJECT_ID(N'dbo.IPProtocols', N'U') IS NULL
    CREATE TABLE dbo.IPProtocols (
        ID int NOT NULL PRIMARY KEY,
        Description varchar(50) NOT NULL)
GO
IF NOT EXISTS (SELECT 1 FROM dbo.IPProtocols)
    INSERT INTO dbo.IPProtocols (ID, Description) VALUES
        (1, 'ICMP'), (2, 'IGMP'), (6, 'TCP'), (17, 'UDP'), (41, 'IPv6'), (47, 'GRE'),
        (50, 'ESP'), (51, 'AH'), (58, 'ICMPv6'), (89, 'OSPF'), (132, 'SCTP')
GO
IF OBJECT_ID(N'dbo.IPApplications', N'U') IS NULL
    CREATE TABLE dbo.IPApplications (
        ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
        ProtocolID int NOT NULL,
        PortFrom int NOT NULL,
        PortTo int NOT NULL,
        Description varchar(100) NOT NULL)
GO
IF NOT EXISTS (SELECT 1 FROM dbo.IPApplications)
    INSERT INTO dbo.IPApplications (ProtocolID, PortFrom, PortTo, Description) VALUES
        (6, 20, 21, 'FTP'), (6, 22, 22, 'SSH'), (6, 23, 23, 'Telnet'), (6, 25, 25, 'SMTP'),
        (6, 53, 53, 'DNS'), (17, 53, 53, 'DNS'), (17, 67, 68, 'DHCP'), (6, 80, 80, 'HTTP'),
        (6, 110, 110, 'POP3'), (17, 123, 123, 'NTP'), (6, 143, 143, 'IMAP'), (17, 161, 162, 'SNMP'),
        (6, 389, 389, 'LDAP'), (6, 443, 443, 'HTTPS'), (6, 445, 445, 'SMB'), (6, 587, 587, 'SMTP submission'),
        (6, 993, 993, 'IMAPS'), (6, 995, 995, 'POP3S'), (6, 1433, 1433, 'SQL Server'), (6, 3306, 3306, 'MySQL'),
        (6, 3389, 3389, 'Remote Desktop'), (17, 5060, 5060, 'SIP'), (6, 5060, 5061, 'SIP'), (6, 8080, 8080, 'HTTP proxy')
GO
IF OBJECT_ID(N'dbo.IPAddressToString', N'FN') IS NOT NULL
    DROP FUNCTION dbo.IPAddressToString
GO
-- An IPv4 address stored as a number (big-endian: 3232235777 is 192.168.1.1) as dotted text.
CREATE FUNCTION dbo.IPAddressToString (@ip bigint)
RETURNS varchar(15)
AS
BEGIN
    IF @ip IS NULL RETURN NULL
    RETURN CAST((@ip / 16777216) % 256 AS varchar(3)) + '.' +
           CAST((@ip / 65536) % 256 AS varchar(3)) + '.' +
           CAST((@ip / 256) % 256 AS varchar(3)) + '.' +
           CAST(@ip % 256 AS varchar(3))
END
GO
IF OBJECT_ID(N'dbo.IPV6AddressToString', N'FN') IS NOT NULL
    DROP FUNCTION dbo.IPV6AddressToString
GO
-- An IPv6 address stored as 16 bytes as eight groups of hexadecimal digits.
CREATE FUNCTION dbo.IPV6AddressToString (@ip varbinary(16))
RETURNS varchar(39)
AS
BEGIN
    IF @ip IS NULL RETURN NULL
    DECLARE @result varchar(39) = '', @i int = 1
    WHILE @i < DATALENGTH(@ip)
    BEGIN
        SET @result = @result + CASE WHEN @i > 1 THEN ':' ELSE '' END
                    + LOWER(CONVERT(varchar(4), SUBSTRING(@ip, @i, 2), 2))
        SET @i = @i + 2
    END
    RETURN @result
END
GO
IF OBJECT_ID(N'dbo.[vw_%DATATABLE%]', N'V') IS NOT NULL
    DROP VIEW dbo.[vw_%DATATABLE%]
GO
-- The flows with their addresses as text and the names of their protocol and application.
CREATE VIEW dbo.[vw_%DATATABLE%]
AS
SELECT %VIEWFIELDS%
       %PROTOCOLFIELDS%
       %APPLICATIONFIELDS%
       [%DATATABLE%].*
FROM [%DATATABLE%]
%PROTOCOLJOIN%
%APPLICATIONJOIN%
GO
