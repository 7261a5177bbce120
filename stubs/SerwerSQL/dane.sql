-- Dane przykładowe (ASCII: pod Mono Asc zamienia polskie litery na '?'). Daty względem dnia bieżącego.
SET search_path = dbo, public;
INSERT INTO pd_Uzytkownik VALUES (1, 'ADMIN', 'Szef', 'Adam', 'Szef1', true), (2, 'JKOWAL', 'Kowalski', 'Jan', 'Haslo2', true), (3, 'ANOWAK', 'Nowak', 'Anna', 'Haslo3', false);
INSERT INTO sl_Magazyn VALUES (1, 'MAG', 'Magazyn glowny', 'sprzedaz', true, 1), (2, 'SUR', 'Magazyn surowcow', 'skladniki', false, 1);
INSERT INTO sl_Kategoria VALUES (1, 'Hurt', 2), (2, 'Detal', 2), (3, 'Zakupy', 1);
INSERT INTO fl__Flagi VALUES (1, 4, 1, 'Pilne'), (2, 4, 2, 'Do wysylki'), (3, 6, 3, 'Kasa 1'), (4, 8, 4, 'Kompletowac'), (5, 8, 5, 'Wstrzymane'), (6, 12, 6, 'Sprawdzic'), (7, 9, 7, 'Dostawa');
INSERT INTO adr_Historia VALUES (1, 'ALFA', 'Firma Alfa', '123-456-32-18'), (2, 'BETA', 'Firma Beta', '5260001246'), (3, 'DETAL', 'Klient detaliczny', '');
INSERT INTO dok__Dokument (dok_Id, dok_Typ, dok_Podtyp, dok_Nr, dok_NrPelny, dok_NrPelnyOryg, dok_DataWyst, dok_MagId, dok_PlatnikId, dok_PlatnikAdreshId, dok_OdbiorcaId, dok_OdbiorcaAdreshId,
  dok_WartNetto, dok_WartBrutto, dok_Waluta, dok_WalutaKurs, dok_WalutaLiczbaJednostek, dok_Uwagi, dok_Status, dok_StatusEx, dok_KatId) VALUES
  (1, 2, 0, 1, 'FS 1/2026', 'ORYG-1', current_date - 1, 1, 1, 1, 2, 2, 100, 123, 'PLN', 1, 1, 'pilne', 1, 0, 1),
  (2, 2, 1, 2, 'FSd 2/2026', '', current_date - 3, 1, 3, 3, NULL, NULL, 50, 61.5, 'PLN', 1, 1, '', 1, 0, 2),
  (3, 2, 3, 1, 'FSzal 1/2026', '', current_date - 5, 2, 2, 2, NULL, NULL, 200, 246, 'PLN', 1, 1, '', 0, 0, NULL),
  (4, 2, 0, 3, 'FS 3/2026', '', current_date - 2, 2, 2, 2, NULL, NULL, 425, 522.75, 'EUR', 4.25, 1, 'eksport', 1, 0, 1),
  (5, 21, 0, 1, 'PA 1/2026', '', current_date - 1, 1, 3, 3, NULL, NULL, 10, 12.3, 'PLN', 1, 1, '', 1, 0, NULL),
  (6, 21, 1, 2, 'PAf 2/2026', '', current_date - 4, 1, 3, 3, NULL, NULL, 20, 24.6, 'PLN', 1, 1, '', 1, 0, 2),
  (7, 16, 0, 1, 'ZK 1/2026', '', current_date - 2, 1, 1, 1, NULL, NULL, 300, 369, 'PLN', 1, 1, 'rezerwacja', 1, 0, 1),
  (8, 16, 0, 2, 'ZK 2/2026', '', current_date - 6, 1, 2, 2, NULL, NULL, 80, 98.4, 'PLN', 1, 1, '', 1, 1, NULL),
  (9, 16, 0, 3, 'ZK 3/2026', '', current_date - 7, 2, 2, 2, NULL, NULL, 90, 110.7, 'PLN', 1, 1, '', 1, 2, NULL),
  (10, 16, 1, 4, 'ZKzal 4/2026', '', current_date - 8, 1, 1, 1, NULL, NULL, 500, 615, 'PLN', 1, 1, '', 1, 8, NULL),
  (11, 16, 0, 5, 'ZK 5/2026', '', current_date - 9, 1, 1, 1, NULL, NULL, 40, 49.2, 'PLN', 1, 1, '', 1, 16, NULL),
  (12, 15, 0, 1, 'ZD 1/2026', '', current_date - 3, 1, 2, 2, NULL, NULL, 70, 86.1, 'PLN', 1, 1, '', 1, 0, NULL),
  (13, 9, 0, 1, 'MM 1/2026', '', current_date - 2, 1, NULL, NULL, 2, NULL, 15, 15, 'PLN', 1, 1, '', 1, 0, NULL),
  (14, 11, 0, 1, 'WZ 1/2026', '', current_date - 1, 1, 1, 1, NULL, NULL, 60, 73.8, 'PLN', 1, 1, '', 1, 0, NULL),
  (15, 2, 0, 4, 'FS 4/2026', '', current_date - 45, 1, 1, 1, NULL, NULL, 30, 36.9, 'PLN', 1, 1, 'stara', 1, 0, NULL);
INSERT INTO fl_Wartosc (flw_IdObiektu, flw_IdGrupyFlag, flw_IdFlagi, flw_Komentarz) VALUES (1, 4, 1, ''), (7, 8, 4, 'pilny klient'), (5, 6, 3, NULL);
INSERT INTO dok_Rezerwacja VALUES (7);
INSERT INTO adr__Ewid VALUES (1, 1, 8, 'Firma Testowa', '123-456-32-18'), (2, 55, 5, 'Urzad Skarbowy Testowo', '');
INSERT INTO pd__Podmiot VALUES (1, '1234563218');
INSERT INTO pd_Blokada VALUES (1, current_date - 30, current_date - 60);
INSERT INTO ins_ident VALUES ('dok__Dokument', 100, 0);
INSERT INTO pw_Pole VALUES (12, 'pwd_Tekst01', 'Kolor', 'SELECT @ID', 'WHERE 1=1', NULL, 1, -14), (13, 'pwd_Liczba01', 'Waga', NULL, NULL, true, 2, -14);
INSERT INTO kh_parametrG VALUES ('Opiekun', '', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO tw_parametr VALUES ('Producent', 'Kolor', 'Rozmiar', NULL, NULL, NULL, NULL, NULL);
DO $$ DECLARE t text; BEGIN
  FOREACH t IN ARRAY ARRAY['sl_CechaKh','sl_CechaTw','sl_GrupaKh','sl_GrupaTw','sl_Rabat','sl_CrmRegion','sl_CrmBranza','sl_CechaPr','sl_GrupaPrac','sl_Wojewodztwo','sl_Gmina','sl_Dzial','sl_Stanowisko','plb_SzablonZP','sl_PrzyczynaKorekty'] LOOP
    EXECUTE format('INSERT INTO dbo.%s VALUES (7, %L)', t, 'Pozycja Testowa');
  END LOOP; END $$;
INSERT INTO sl_FormaPlatnosci VALUES (7, 'Przelew 14 dni', 2);
INSERT INTO sl_Panstwo VALUES (7, 'Niemcy', true, 'DE');
INSERT INTO sl_KrajPochodzenia VALUES (7, 'Francja', 'FR');
INSERT INTO vwPoziomyCenWaluty VALUES (7, 'Cena hurtowa', 'EUR');
SELECT setval(pg_get_serial_sequence('dbo.dok__dokument', 'dok_id'), 100);
