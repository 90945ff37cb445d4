-- Własne tabele programu w bazie firmy Optimy (SQL Server): pracownicy i umowy zaimportowane z HRAppki.
CREATE TABLE JK_HRappka_Pracownicy (
    HRappka_Pracownicy_ID INT IDENTITY(1,1) PRIMARY KEY,
    HRappka_Pracownicy_PracownikID BIGINT NOT NULL,
    HRappka_Pracownicy_DataImportu DATETIME NOT NULL,
    HRappka_Pracownicy_DataModyfikacji DATETIME NULL
);

CREATE TABLE JK_HRappka_Umowy (
    HRappka_Umowy_ID INT IDENTITY(1,1) PRIMARY KEY,
    HRappka_Umowy_UmowaID BIGINT NOT NULL,
    HRappka_Umowy_DataImportu DATETIME NOT NULL,
    HRappka_Umowy_DataModyfikacji DATETIME NULL
);
