CREATE TABLE BankingResponseFile (
    RequestID INTEGER PRIMARY KEY,
    FileName TEXT NOT NULL
);
CREATE TABLE RequestResponseXML (
    RequestID INTEGER NOT NULL,
    XmlType INTEGER NOT NULL,
    XmlText TEXT
);
