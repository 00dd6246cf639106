-- deptdb: the department database that Service1.asmx reads and writes, with sample rows.
-- The phone columns (pfph, stuph) hold the address that a cancellation notice is mailed to.
CREATE TABLE appnt1_profinfo (pid int PRIMARY KEY, pfname varchar(50), pfusr varchar(20), prfpwd varchar(20), pfph varchar(50));
CREATE TABLE appnt1_stuinfo (sid int PRIMARY KEY, stuname varchar(50), stusr varchar(20), stupwd varchar(20), stuph varchar(50));
CREATE TABLE appnt1_dates (pfid int, weebeg varchar(30), daid serial PRIMARY KEY);
CREATE TABLE appnt1_appt (appid int, stid int, purpose varchar(200), slot varchar(50));

INSERT INTO appnt1_profinfo VALUES
  (1, 'Grace Hopper', 'ghopper', 'cobol59', '5550101@sms.example'),
  (2, 'Alan Turing', 'aturing', 'enigma36', '5550102@sms.example');
INSERT INTO appnt1_stuinfo VALUES
  (1, 'Alice Liddell', 'alice', 'wonderland', '5550201@sms.example'),
  (2, 'Bob Marley', 'bob', 'redemption', '5550202@sms.example');
