-- A few sample rows for the example program.
USE HR
GO
INSERT INTO TIK_TANSIRKET VALUES (1, N'Anadolu Tekstil A.Ş.', 'Aktif'), (2, N'Ege Gıda Ltd.', 'Aktif'), (3, N'Eski Ticaret', 'Pasif');
INSERT INTO TIK_SICIL VALUES (1, N'Anadolu Tekstil Merkez', 'Aktif', 1), (2, N'Anadolu Tekstil Fabrika', 'Aktif', 1), (3, N'Ege Gıda İzmir', 'Aktif', 2);
INSERT INTO TIK_PERSONEL VALUES (1, N'Ali', N'Kaya', 32500.50, N'Net', N'Ziraat Bankası', N'Kızılay', '0123', N'4A'),
    (2, N'Ayşe', N'Yılmaz', 41000, N'Brüt', N'Halkbank', N'Alsancak', '0456', N'4A');
GO
USE HRMASTER
GO
INSERT INTO BOLGE VALUES (N'Ankara', 2, N'TÜRKİYE', '', 1), (N'İzmir', 2, N'TÜRKİYE', '', 2),
    (N'Çankaya', 3, N'TÜRKİYE', N'Ankara', 1), (N'Keçiören', 3, N'TÜRKİYE', N'Ankara', 2),
    (N'Bornova', 3, N'TÜRKİYE', N'İzmir', 1), (N'Konak', 3, N'TÜRKİYE', N'İzmir', 2);
GO
