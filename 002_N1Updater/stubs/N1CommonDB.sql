-- Stand-in for the common database N1CommonDB: its users, the latest files and N1User_ExcelGet3.
CREATE DATABASE IF NOT EXISTS N1CommonDB;
USE N1CommonDB;

CREATE TABLE IF NOT EXISTS N1User (
    UserName VARCHAR(50) NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS N1LatestFile (
    SwRev DOUBLE NOT NULL,
    DestFolder VARCHAR(255) NOT NULL,
    FileName VARCHAR(255) NOT NULL,
    FileSize INT NOT NULL,
    FileDateTime DATETIME NOT NULL,
    PRIMARY KEY (DestFolder, FileName)
);

DROP PROCEDURE IF EXISTS N1User_ExcelGet3;
DELIMITER //
-- _Status is C_DbSetup.Munge(): registration name, user name, password and database,
-- a character of each in turn; the user name is every fourth character from the second.
CREATE PROCEDURE N1User_ExcelGet3(IN _UserName VARCHAR(16), IN _Password VARCHAR(16),
    IN _Database VARCHAR(16), IN _Status VARCHAR(200), IN _RegistrationKey VARCHAR(16),
    IN _UserIsAdminTF BIT, IN _UserExpirationDate DATE, IN _CurrentSoftwareRev DOUBLE)
BEGIN
    DECLARE sUser VARCHAR(50) DEFAULT '';
    DECLARE j INT DEFAULT 2;
    WHILE j <= CHAR_LENGTH(_Status) DO
        SET sUser = CONCAT(sUser, SUBSTRING(_Status, j, 1));
        SET j = j + 4;
    END WHILE;
    SET sUser = RTRIM(sUser);

    SELECT (SELECT MAX(SwRev) FROM N1LatestFile) AS SwRev FROM N1User WHERE UserName = sUser;
    SELECT SwRev, DestFolder, FileName, FileSize, FileDateTime FROM N1LatestFile ORDER BY FileName;
END //
DELIMITER ;

CREATE USER IF NOT EXISTS 'n1common'@'localhost' IDENTIFIED BY 'n1common';
CREATE USER IF NOT EXISTS 'n1common'@'127.0.0.1' IDENTIFIED BY 'n1common';
GRANT SELECT, EXECUTE ON N1CommonDB.* TO 'n1common'@'localhost';
GRANT SELECT, EXECUTE ON N1CommonDB.* TO 'n1common'@'127.0.0.1';

-- Sample rows: the user 'demo' and one file for each kind of destination folder.
REPLACE INTO N1User (UserName) VALUES ('demo');
REPLACE INTO N1LatestFile (SwRev, DestFolder, FileName, FileSize, FileDateTime) VALUES
    (43.25, '(AppRoaming)\\Microsoft\\Word\\STARTUP', 'N1Code.dot', 47, '2026-11-30 10:15:00'),
    (43.25, '(ProgramFiles)\\Lorlanex', 'N1Engine.xla', 49, '2026-11-30 10:20:00'),
    (43.25, '(ProgramFiles)\\Lorlanex', 'N1_Updater.exe', 1000, '2026-11-30 10:25:00'),
    (43.25, '(AppRoaming)\\Lorlanex', 'N1Settings.xml', 51, '2026-11-29 16:00:00'),
    (43.25, '(DefaultTemplates)', 'General Letter.dot', 54, '2026-11-28 09:30:00'),
    (43.25, '/tmp/Lorlanex/Data', 'N1Data.accdb', 49, '2026-11-27 08:45:00');
