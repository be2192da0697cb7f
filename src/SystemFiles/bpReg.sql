-- bpReg.nbs: the licence notes, in the Access stand-in's storage (see stubs/). Built into bin by sqlite3.
CREATE TABLE LicenseNote (LoginUserName VARCHAR(255), ComputerName VARCHAR(255), TrialLimitDate DATETIME);
