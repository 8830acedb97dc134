-- SurveyAdmin: tables and stored procedures for MariaDB (run as root: mariadb < SurveyAdmin.sql).
-- Caller lookups use SELECT MAX(..) INTO so a missing row gives NULLs without a no-data warning.
CREATE DATABASE SurveyAdmin CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
USE SurveyAdmin;
SET NAMES utf8mb4;
CREATE USER IF NOT EXISTS 'surveyadmin'@'localhost' IDENTIFIED BY 'surveyadmin';
CREATE USER IF NOT EXISTS 'surveyadmin'@'127.0.0.1' IDENTIFIED BY 'surveyadmin';
GRANT ALL ON SurveyAdmin.* TO 'surveyadmin'@'localhost';
GRANT ALL ON SurveyAdmin.* TO 'surveyadmin'@'127.0.0.1';

CREATE TABLE Roles (
  Id INT PRIMARY KEY,
  Name VARCHAR(50) NOT NULL
) ENGINE=InnoDB;
INSERT INTO Roles VALUES (1, 'AnonymousUser'), (2, 'SurveyAnalyst'), (3, 'SurveyOwner'), (4, 'SurveyAdministrator');

CREATE TABLE Users (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Alias VARCHAR(100) NOT NULL UNIQUE,
  Role INT NOT NULL,
  UserKey CHAR(36) NOT NULL UNIQUE,
  FOREIGN KEY (Role) REFERENCES Roles (Id)
) ENGINE=InnoDB;

CREATE TABLE Surveys (
  Id CHAR(36) PRIMARY KEY,
  Title VARCHAR(100) NOT NULL UNIQUE,
  OwnerId INT NOT NULL,
  FOREIGN KEY (OwnerId) REFERENCES Users (Id) ON DELETE CASCADE
) ENGINE=InnoDB;

-- Analysts granted a survey
CREATE TABLE SurveyAnalysts (
  SurveyId CHAR(36) NOT NULL,
  UserId INT NOT NULL,
  PRIMARY KEY (SurveyId, UserId),
  FOREIGN KEY (SurveyId) REFERENCES Surveys (Id) ON DELETE CASCADE,
  FOREIGN KEY (UserId) REFERENCES Users (Id) ON DELETE CASCADE
) ENGINE=InnoDB;

-- Type: 1 Edit, 2 RadioButton, 3 DropDown, 4 SSListBox, 5 MSListBox, 6 CheckBox; Position 1..n
CREATE TABLE Questions (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  SurveyId CHAR(36) NOT NULL,
  Text VARCHAR(1000) NOT NULL,
  Type INT NOT NULL,
  Position INT NOT NULL,
  FOREIGN KEY (SurveyId) REFERENCES Surveys (Id) ON DELETE CASCADE
) ENGINE=InnoDB;

CREATE TABLE Answers (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  QuestionId INT NOT NULL,
  Text VARCHAR(100) NOT NULL,
  Position INT NOT NULL,
  FOREIGN KEY (QuestionId) REFERENCES Questions (Id) ON DELETE CASCADE
) ENGINE=InnoDB;

-- One row per answer chosen (AnswerId) or text typed for an Edit question (Text)
CREATE TABLE Responses (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  QuestionId INT NOT NULL,
  AnswerId INT NULL,
  Text VARCHAR(1000) NULL,
  Given DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  FOREIGN KEY (QuestionId) REFERENCES Questions (Id) ON DELETE CASCADE,
  FOREIGN KEY (AnswerId) REFERENCES Answers (Id) ON DELETE CASCADE
) ENGINE=InnoDB;

INSERT INTO Users (Alias, Role, UserKey) VALUES ('administrator', 4, UUID());

DELIMITER //

CREATE PROCEDURE GetKey(OUT rv INT, IN pAlias VARCHAR(100), OUT pKey CHAR(36))
BEGIN
  SET pKey = (SELECT UserKey FROM Users WHERE Alias = pAlias);
  SET rv = IF(pKey IS NULL, 1003, 0);
END//

CREATE PROCEDURE GetRoles(OUT rv INT, IN pAlias VARCHAR(100))
BEGIN
  SET rv = 0;
  SELECT r.Name AS `Role` FROM Users u JOIN Roles r ON r.Id = u.Role WHERE u.Alias = pAlias;
END//

CREATE PROCEDURE GetSurveys(OUT rv INT, IN pKey CHAR(36))
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF vUser IS NULL THEN SET rv = 1004;
  ELSE
    SET rv = 0;
    SELECT s.Id AS `Id`, s.Title AS `Title`, o.Alias AS `Owner`
    FROM Surveys s JOIN Users o ON o.Id = s.OwnerId
    WHERE vRole = 4
       OR (vRole = 3 AND s.OwnerId = vUser)
       OR (vRole = 2 AND EXISTS (SELECT 1 FROM SurveyAnalysts g WHERE g.SurveyId = s.Id AND g.UserId = vUser))
    ORDER BY s.Title;
  END IF;
END//

CREATE PROCEDURE InsertSurvey(OUT rv INT, IN pKey CHAR(36), IN pName VARCHAR(100), OUT pId CHAR(36))
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF vUser IS NULL OR vRole NOT IN (3, 4) THEN SET rv = 1004;
  ELSEIF EXISTS (SELECT 1 FROM Surveys WHERE Title = pName) THEN SET rv = 1000;
  ELSE
    SET pId = UUID();
    INSERT INTO Surveys (Id, Title, OwnerId) VALUES (pId, pName, vUser);
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE DeleteSurvey(OUT rv INT, IN pKey CHAR(36), IN pId CHAR(36))
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = pId)) THEN SET rv = 1004;
  ELSE
    DELETE FROM Surveys WHERE Id = pId;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE GetSurveyQuestions(OUT rv INT, IN pId CHAR(36), OUT pName VARCHAR(100), OUT pCount INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSE
    SET pName = (SELECT Title FROM Surveys WHERE Id = pId);
    SET pCount = (SELECT COUNT(*) FROM Questions WHERE SurveyId = pId);
    SET rv = 0;
    SELECT Id AS `Id`, Position AS `Index`, Text AS `Text` FROM Questions WHERE SurveyId = pId ORDER BY Position;
  END IF;
END//

CREATE PROCEDURE InsertQuestion(OUT rv INT, IN pKey CHAR(36), IN pId CHAR(36), IN pQuestion VARCHAR(1000),
                                IN pType INT, IN pSequence INT, OUT pQuestionId INT)
BEGIN
  DECLARE vUser, vRole, vCount INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = pId)) THEN SET rv = 1004;
  ELSEIF EXISTS (SELECT 1 FROM Questions WHERE SurveyId = pId AND Text = pQuestion) THEN SET rv = 1006;
  ELSE
    SET vCount = (SELECT COUNT(*) FROM Questions WHERE SurveyId = pId);
    -- 0, NULL or past the end: last; else insert at that position
    IF pSequence IS NULL OR pSequence < 1 OR pSequence > vCount THEN SET pSequence = vCount + 1; END IF;
    UPDATE Questions SET Position = Position + 1 WHERE SurveyId = pId AND Position >= pSequence;
    INSERT INTO Questions (SurveyId, Text, Type, Position) VALUES (pId, pQuestion, pType, pSequence);
    SET pQuestionId = LAST_INSERT_ID();
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE UpdateQuestion(OUT rv INT, IN pKey CHAR(36), IN pId INT, IN pQuestion VARCHAR(1000),
                                IN pType INT, IN pSequence INT)
BEGIN
  DECLARE vUser, vRole, vCount, vOld INT;
  DECLARE vSurvey CHAR(36);
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  SELECT MAX(SurveyId), MAX(Position) INTO vSurvey, vOld FROM Questions WHERE Id = pId;
  IF vSurvey IS NULL THEN SET rv = 1002;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = vSurvey)) THEN SET rv = 1004;
  ELSEIF pQuestion IS NOT NULL
     AND EXISTS (SELECT 1 FROM Questions WHERE SurveyId = vSurvey AND Text = pQuestion AND Id <> pId) THEN SET rv = 1006;
  ELSE
    IF pQuestion IS NOT NULL THEN
      UPDATE Questions SET Text = pQuestion, Type = COALESCE(pType, Type) WHERE Id = pId;
    END IF;
    IF pSequence > 0 THEN
      SET vCount = (SELECT COUNT(*) FROM Questions WHERE SurveyId = vSurvey);
      SET pSequence = LEAST(pSequence, vCount);
      UPDATE Questions SET Position = Position + 1 WHERE SurveyId = vSurvey AND Position >= pSequence AND Position < vOld;
      UPDATE Questions SET Position = Position - 1 WHERE SurveyId = vSurvey AND Position > vOld AND Position <= pSequence;
      UPDATE Questions SET Position = pSequence WHERE Id = pId;
    END IF;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE DeleteQuestion(OUT rv INT, IN pKey CHAR(36), IN pId INT)
BEGIN
  DECLARE vUser, vRole, vOld INT;
  DECLARE vSurvey CHAR(36);
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  SELECT MAX(SurveyId), MAX(Position) INTO vSurvey, vOld FROM Questions WHERE Id = pId;
  IF vSurvey IS NULL THEN SET rv = 1002;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = vSurvey)) THEN SET rv = 1004;
  ELSE
    DELETE FROM Questions WHERE Id = pId;
    UPDATE Questions SET Position = Position - 1 WHERE SurveyId = vSurvey AND Position > vOld;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE GetAnswers(OUT rv INT, IN pId INT, OUT pName VARCHAR(100), OUT pType INT, OUT pCount INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Questions WHERE Id = pId) THEN SET rv = 1002;
  ELSE
    SELECT Text, Type INTO pName, pType FROM Questions WHERE Id = pId;
    SET pCount = (SELECT COUNT(*) FROM Answers WHERE QuestionId = pId);
    SET rv = 0;
    SELECT Id AS `Id`, Position AS `Index`, Text AS `Text` FROM Answers WHERE QuestionId = pId ORDER BY Position;
  END IF;
END//

CREATE PROCEDURE GetAnswerText(OUT rv INT, IN pKey CHAR(36), IN pId INT, OUT pAnswer VARCHAR(100))
BEGIN
  DECLARE vUser, vRole, vOwner INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  SET vOwner = (SELECT s.OwnerId FROM Answers a JOIN Questions q ON q.Id = a.QuestionId
                JOIN Surveys s ON s.Id = q.SurveyId WHERE a.Id = pId);
  IF vOwner IS NULL THEN SET rv = 1005;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = vOwner) THEN SET rv = 1004;
  ELSE
    SET pAnswer = (SELECT Text FROM Answers WHERE Id = pId);
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE InsertAnswer(OUT rv INT, IN pKey CHAR(36), IN pQuestionId INT, IN pAnswer VARCHAR(100), IN pSequence INT)
BEGIN
  DECLARE vUser, vRole, vOwner, vCount INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  SET vOwner = (SELECT s.OwnerId FROM Questions q JOIN Surveys s ON s.Id = q.SurveyId WHERE q.Id = pQuestionId);
  IF vOwner IS NULL THEN SET rv = 1002;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = vOwner) THEN SET rv = 1004;
  ELSEIF EXISTS (SELECT 1 FROM Answers WHERE QuestionId = pQuestionId AND Text = pAnswer) THEN SET rv = 1007;
  ELSE
    SET vCount = (SELECT COUNT(*) FROM Answers WHERE QuestionId = pQuestionId);
    IF pSequence IS NULL OR pSequence < 1 OR pSequence > vCount THEN SET pSequence = vCount + 1; END IF;
    UPDATE Answers SET Position = Position + 1 WHERE QuestionId = pQuestionId AND Position >= pSequence;
    INSERT INTO Answers (QuestionId, Text, Position) VALUES (pQuestionId, pAnswer, pSequence);
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE UpdateAnswer(OUT rv INT, IN pKey CHAR(36), IN pId INT, IN pAnswer VARCHAR(100), IN pSequence INT)
BEGIN
  DECLARE vUser, vRole, vOwner, vQuestion, vOld, vCount INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  SELECT MAX(a.QuestionId), MAX(a.Position), MAX(s.OwnerId) INTO vQuestion, vOld, vOwner
    FROM Answers a JOIN Questions q ON q.Id = a.QuestionId JOIN Surveys s ON s.Id = q.SurveyId WHERE a.Id = pId;
  IF vQuestion IS NULL THEN SET rv = 1005;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = vOwner) THEN SET rv = 1004;
  ELSEIF pAnswer IS NOT NULL
     AND EXISTS (SELECT 1 FROM Answers WHERE QuestionId = vQuestion AND Text = pAnswer AND Id <> pId) THEN SET rv = 1007;
  ELSE
    IF pAnswer IS NOT NULL THEN UPDATE Answers SET Text = pAnswer WHERE Id = pId; END IF;
    IF pSequence > 0 THEN
      SET vCount = (SELECT COUNT(*) FROM Answers WHERE QuestionId = vQuestion);
      SET pSequence = LEAST(pSequence, vCount);
      UPDATE Answers SET Position = Position + 1 WHERE QuestionId = vQuestion AND Position >= pSequence AND Position < vOld;
      UPDATE Answers SET Position = Position - 1 WHERE QuestionId = vQuestion AND Position > vOld AND Position <= pSequence;
      UPDATE Answers SET Position = pSequence WHERE Id = pId;
    END IF;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE DeleteAnswer(OUT rv INT, IN pKey CHAR(36), IN pId INT)
BEGIN
  DECLARE vUser, vRole, vOwner, vQuestion, vOld INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  SELECT MAX(a.QuestionId), MAX(a.Position), MAX(s.OwnerId) INTO vQuestion, vOld, vOwner
    FROM Answers a JOIN Questions q ON q.Id = a.QuestionId JOIN Surveys s ON s.Id = q.SurveyId WHERE a.Id = pId;
  IF vQuestion IS NULL THEN SET rv = 1005;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = vOwner) THEN SET rv = 1004;
  ELSE
    DELETE FROM Answers WHERE Id = pId;
    UPDATE Answers SET Position = Position - 1 WHERE QuestionId = vQuestion AND Position > vOld;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE GetAnalysts(OUT rv INT, IN pKey CHAR(36), IN pId CHAR(36))
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = pId)) THEN SET rv = 1004;
  ELSE
    SET rv = 0;
    SELECT u.Id AS `Id`, u.Alias AS `Alias`, CAST(g.UserId IS NOT NULL AS SIGNED) AS `Permission`
    FROM Users u LEFT JOIN SurveyAnalysts g ON g.UserId = u.Id AND g.SurveyId = pId
    WHERE u.Role = 2 ORDER BY u.Alias;
  END IF;
END//

CREATE PROCEDURE GrantAnalyst(OUT rv INT, IN pKey CHAR(36), IN pId CHAR(36), IN pUserId INT)
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = pId)) THEN SET rv = 1004;
  ELSEIF NOT EXISTS (SELECT 1 FROM Users WHERE Id = pUserId AND Role = 2) THEN SET rv = 1003;
  ELSE
    IF NOT EXISTS (SELECT 1 FROM SurveyAnalysts WHERE SurveyId = pId AND UserId = pUserId) THEN
      INSERT INTO SurveyAnalysts (SurveyId, UserId) VALUES (pId, pUserId);
    END IF;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE RevokeAnalyst(OUT rv INT, IN pKey CHAR(36), IN pId CHAR(36), IN pUserId INT)
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = pId)) THEN SET rv = 1004;
  ELSEIF NOT EXISTS (SELECT 1 FROM Users WHERE Id = pUserId AND Role = 2) THEN SET rv = 1003;
  ELSE
    DELETE FROM SurveyAnalysts WHERE SurveyId = pId AND UserId = pUserId;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE GetUsers(OUT rv INT, IN pKey CHAR(36))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Users WHERE UserKey = pKey AND Role = 4) THEN SET rv = 1004;
  ELSE
    SET rv = 0;
    SELECT Id AS `Id`, Role AS `Role`, Alias AS `Alias` FROM Users ORDER BY Alias;
  END IF;
END//

CREATE PROCEDURE InsertUser(OUT rv INT, IN pKey CHAR(36), IN pAlias VARCHAR(100), IN pType INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Users WHERE UserKey = pKey AND Role = 4) THEN SET rv = 1004;
  ELSEIF EXISTS (SELECT 1 FROM Users WHERE Alias = pAlias) THEN SET rv = 1008;
  ELSE
    INSERT INTO Users (Alias, Role, UserKey) VALUES (pAlias, pType, UUID());
    SET rv = 0;
  END IF;
END//

-- Surveys he owns go with him (cascade), with their questions, answers, grants and responses
CREATE PROCEDURE DeleteUser(OUT rv INT, IN pKey CHAR(36), IN pUserId INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Users WHERE UserKey = pKey AND Role = 4) THEN SET rv = 1004;
  ELSEIF NOT EXISTS (SELECT 1 FROM Users WHERE Id = pUserId) THEN SET rv = 1003;
  ELSE
    DELETE FROM Users WHERE Id = pUserId;
    SET rv = 0;
  END IF;
END//

CREATE PROCEDURE GetResults(OUT rv INT, IN pKey CHAR(36), IN pId CHAR(36), OUT pTitle VARCHAR(100),
                            IN pBeginning DATETIME, IN pEnding DATETIME)
BEGIN
  DECLARE vUser, vRole INT;
  SELECT MAX(Id), MAX(Role) INTO vUser, vRole FROM Users WHERE UserKey = pKey;
  IF NOT EXISTS (SELECT 1 FROM Surveys WHERE Id = pId) THEN SET rv = 1001;
  ELSEIF vUser IS NULL OR NOT (vRole = 4 OR vUser = (SELECT OwnerId FROM Surveys WHERE Id = pId)
         OR EXISTS (SELECT 1 FROM SurveyAnalysts WHERE SurveyId = pId AND UserId = vUser)) THEN SET rv = 1004;
  ELSE
    SET pTitle = (SELECT Title FROM Surveys WHERE Id = pId);
    SET rv = 0;
    -- listed answers with their counts (zero too), then typed texts (AnswerId NULL) after them
    SELECT `Question`, `Answer`, `Count` FROM (
      SELECT q.Position AS qp, 0 AS kind, a.Position AS ap, q.Text AS `Question`, a.Text AS `Answer`,
             CAST(COUNT(r.Id) AS SIGNED) AS `Count`
      FROM Questions q JOIN Answers a ON a.QuestionId = q.Id
      LEFT JOIN Responses r ON r.AnswerId = a.Id
        AND (pBeginning IS NULL OR r.Given >= pBeginning) AND (pEnding IS NULL OR r.Given <= pEnding)
      WHERE q.SurveyId = pId GROUP BY q.Id, a.Id
      UNION ALL
      SELECT q.Position, 1, 0, q.Text, r.Text, CAST(COUNT(*) AS SIGNED)
      FROM Questions q JOIN Responses r ON r.QuestionId = q.Id AND r.AnswerId IS NULL AND r.Text IS NOT NULL
        AND (pBeginning IS NULL OR r.Given >= pBeginning) AND (pEnding IS NULL OR r.Given <= pEnding)
      WHERE q.SurveyId = pId GROUP BY q.Id, r.Text
    ) t ORDER BY qp, kind, ap, `Answer`;
  END IF;
END//

DELIMITER ;
