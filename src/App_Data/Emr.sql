-- The site's SQLite schema and sample rows; the start command makes Emr.db from this file.
CREATE TABLE HospitalSettings (EnablePACSButton INTEGER NOT NULL, PacsLink TEXT NOT NULL, PacsLinkFormat TEXT NOT NULL, PacsUserName TEXT NOT NULL, PacsPassword TEXT NOT NULL);
CREATE TABLE Doctor (DoCode TEXT PRIMARY KEY, SalutAlieas TEXT, DoctorName TEXT, Speciality TEXT);
CREATE TABLE OpVisit (OPN_KEY INTEGER PRIMARY KEY, pt_no TEXT NOT NULL, DoCode TEXT NOT NULL REFERENCES Doctor, VisitDate DATE NOT NULL, VisitSlNo INTEGER NOT NULL, ExaminationNotes TEXT);

INSERT INTO HospitalSettings VALUES (1, 'http://pacs.example/viewer?', 'Format-4', 'pacsuser', 'pacspass');
INSERT INTO Doctor VALUES ('D01', 'Dr.', 'Asha Menon', 'General Medicine'), ('D02', 'Dr.', 'Ravi Nair', 'Cardiology');
INSERT INTO OpVisit VALUES (1, '1001', 'D01', '2026-01-12', 1, 'Fever for two days, throat congested. Temp 38.2 C.'),
    (2, '1001', 'D02', '2026-03-04', 1, 'BP 150/95 & pulse 88, ECG normal. Salt < 5 g a day.'), (3, '1001', 'D01', '2026-06-20', 2, NULL);
