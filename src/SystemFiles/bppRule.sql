-- bppRule.nbs: the receive rules, in the Access stand-in's storage (see stubs/). Built into bin by sqlite3.
CREATE TABLE ConnectRule (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  SettingName VARCHAR(255), MailSubject VARCHAR(255), ReceiveMethod LONG NOT NULL DEFAULT 0,
  Validity BIT NOT NULL DEFAULT 0, SettingState LONG DEFAULT 0,
  Pop3Server VARCHAR(255), Pop3Account VARCHAR(255), Pop3Password VARCHAR(255), POP3Port LONG NOT NULL DEFAULT 110,
  POPSSL BIT NOT NULL DEFAULT 0, Apop BIT NOT NULL DEFAULT 0, ConvertFolder VARCHAR(255),
  MailDelete BIT NOT NULL DEFAULT 0, NewMsgOnly BIT NOT NULL DEFAULT 0,
  TableMode LONG NOT NULL DEFAULT 1, TeigiOption BIT NOT NULL DEFAULT 0, Separator LONG NOT NULL DEFAULT 0,
  dbFileType LONG NOT NULL DEFAULT 1, FileName VARCHAR(255), TableName VARCHAR(255), ExcelFileName VARCHAR(255),
  ServerName VARCHAR(255), DatabaseName VARCHAR(255), dbUserID VARCHAR(255), dbPassword VARCHAR(255),
  MessageFld VARCHAR(255), HeaderFld VARCHAR(255), CollateType LONG NOT NULL DEFAULT 0, CollateFld VARCHAR(255),
  MarkFld VARCHAR(255), SubjectMode LONG NOT NULL DEFAULT 0, ContentTypeCheck BIT NOT NULL DEFAULT 0,
  CharsetText VARCHAR(255), HeaderPickOut BIT NOT NULL DEFAULT 0,
  subTableFlag BIT NOT NULL DEFAULT 0, subLinkName VARCHAR(255), subExcelFileName VARCHAR(255),
  subTableName VARCHAR(255), mainLinkName VARCHAR(255),
  subTableFlag2 BIT NOT NULL DEFAULT 0, subTable2LinkName VARCHAR(255), subExcelFileName2 VARCHAR(255),
  subTableName2 VARCHAR(255), subTable1LinkName VARCHAR(255),
  AttachFolder VARCHAR(255), AttachField1 VARCHAR(255), AttachField2 VARCHAR(255), AttachField3 VARCHAR(255),
  AttachField4 VARCHAR(255), AttachField5 VARCHAR(255),
  SendErrorMail BIT NOT NULL DEFAULT 0, FromAddress VARCHAR(255), ToAddress VARCHAR(255), SMTPServer VARCHAR(255),
  SMTPAuth BIT NOT NULL DEFAULT 0, SMTPAccount VARCHAR(255), SMTPPasswd VARCHAR(255), SMTPPort LONG NOT NULL DEFAULT 25
);
