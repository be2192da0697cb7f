-- bppLog.nbs: the logs and the mail already received, in the Access stand-in's storage (see stubs/).
CREATE TABLE eventLog (ID INTEGER PRIMARY KEY AUTOINCREMENT, "Date" DATETIME, Account VARCHAR(255),
  Result VARCHAR(255), subject VARCHAR(255), rtnOK LONG DEFAULT 0, rtnNG LONG DEFAULT 0, delOK LONG DEFAULT 0,
  delNG LONG DEFAULT 0);
CREATE TABLE errorLog (ID INTEGER PRIMARY KEY AUTOINCREMENT, "Date" DATETIME, ErrorCode LONG, subject VARCHAR(255),
  "From" VARCHAR(255), "To" VARCHAR(255), Header MEMO TEXT, Body MEMO TEXT);
CREATE TABLE receiveLog (MailNo LONG, ErrorCode VARCHAR(50), HeaderFrom VARCHAR(255), HeaderSubject VARCHAR(255),
  HeaderDate VARCHAR(255), HeaderType VARCHAR(50), MailSize LONG, HeaderTo VARCHAR(255), MessageID VARCHAR(255));
CREATE TABLE uidl (Ruleid LONG, MsgNo LONG, Uidl VARCHAR(255));
CREATE TABLE last_uidl (Ruleid LONG, MsgNo LONG, Uidl VARCHAR(255));
CREATE TABLE last_msgid (MessageID VARCHAR(255));
