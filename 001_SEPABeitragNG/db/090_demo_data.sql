-- Sample data (not real persons or accounts): one access group, two forestry associations (FBG), three
-- fee types with VAT rates, five members with forest areas, bank accounts and fees, and the option
-- values the program reads at start and in its exports. The start command runs the program for user 2
-- and ACL 1 against it.

INSERT INTO ACL (BEZEICHNUNG, ID_ACL_0) VALUES ('Forstverband', 1);

INSERT INTO T_KAT_ADRESS (TYP, LANG, IST_WALDBESITZER, IST_AUSGANGSRECHNUNG) VALUES
    ('WALDB', 'Waldbesitzer', true, true),
    ('WBFBG', 'Forstbetriebsgemeinschaft', false, false);

INSERT INTO T_BLZ (BLZ, KURZ, BIC) VALUES
    ('70050000', 'Landesbank Beispiel', 'BYLADEMMXXX'),
    ('74050000', 'Sparkasse Musterwald', 'BYLADEM1PAS');

INSERT INTO T_MWST (NUMMER, STEUERCODE, LANG, PROZENT, LDNR) VALUES
    ('0', 'V0', 'steuerfrei', 0, 1),
    ('7', 'V7', 'ermäßigt 7 %', 7, 2),
    ('19', 'V19', 'Regelsatz 19 %', 19, 3);

INSERT INTO T_MITGLIEDSART (NUMMER, LANG) VALUES ('1', 'ordentliches Mitglied'), ('2', 'Fördermitglied');

INSERT INTO T_BEITRAGTYP (NUMMER, LANG, LDNR) VALUES
    ('MB', 'Mitgliedsbeitrag', 1),
    ('FB', 'Flächenbeitrag', 2),
    ('VB', 'Verwaltungsbeitrag', 3);

-- The two FBG and the members.
INSERT INTO ADR (NUMMER, KURZBEZEICHNUNG, FIRMA, NAME, VORNAME, STRASSE, PLZ, ORT, EMAIL, RECHNUNG_EMAIL,
                 IST_BANKEINZUG_BEITRAG, IST_RECHNUNG_BEITRAG, XRECH_ERHALTEN) VALUES
    ('9001', 'FBG Oberland', NULL, 'Forstbetriebsgemeinschaft Oberland w.V.', NULL, 'Waldweg 1', '83646', 'Bad Beispiel', 'info@fbg-oberland.example', NULL, false, false, false),
    ('9002', 'FBG Unterland', NULL, 'Forstbetriebsgemeinschaft Unterland w.V.', NULL, 'Am Forsthaus 5', '94032', 'Musterau', 'info@fbg-unterland.example', NULL, false, false, false),
    ('1001', 'Huber Josef', NULL, 'Huber', 'Josef', 'Dorfstraße 3', '83646', 'Bad Beispiel', 'josef.huber@example.org', NULL, true, false, false),
    ('1002', 'Maier Anna', NULL, 'Maier', 'Anna', 'Bergstraße 12', '83661', 'Lenggries-Beispiel', 'anna.maier@example.org', NULL, true, false, false),
    ('1003', 'Gut Lindenhof', 'Gut Lindenhof GbR', NULL, NULL, 'Lindenhof 1', '83646', 'Bad Beispiel', 'buero@lindenhof.example', 'rechnung@lindenhof.example', false, true, true),
    ('1004', 'Schmid Georg', NULL, 'Schmid', 'Georg', 'Innstraße 40', '94032', 'Musterau', 'georg.schmid@example.org', NULL, true, false, false),
    ('1005', 'Bauer Maria', NULL, 'Bauer', 'Maria', 'Feldweg 7', '94034', 'Musterau', 'maria.bauer@example.org', NULL, false, true, false);

INSERT INTO ADR_KAT (ID_ADR, ID_T_KAT_ADRESS)
SELECT A.ID, T.ID FROM ADR A, T_KAT_ADRESS T
WHERE T.TYP = CASE WHEN A.NUMMER LIKE '9%' THEN 'WBFBG' ELSE 'WALDB' END;

-- Bank accounts: the FBG's with its creditor id, the members' with their mandate.
INSERT INTO ADR_BANK (ID_ADR, ID_T_BLZ, IBAN, KONTOINHABER, MANDAT_NR, GLAUBIGER_ID, BEITRAEGE, DAT_VON)
SELECT A.ID, Z.ID, V.IBAN, V.INHABER, V.MANDAT, V.GLAUBIGER, true, DATE '2020-01-01'
FROM (VALUES
    ('9001', '70050000', 'DE89370400440532013000', NULL, NULL, 'DE98ZZZ09999999999'),
    ('9002', '74050000', 'DE02120300000000202051', NULL, NULL, 'DE76ZZZ00000123456'),
    ('1001', '70050000', 'DE12500105170648489890', 'Josef Huber', 'M1001', NULL),
    ('1002', '70050000', 'DE27100777770209299700', 'Anna Maier', 'M1002', NULL),
    ('1003', '74050000', 'DE75512108001245126199', 'Gut Lindenhof GbR', 'M1003', NULL),
    ('1004', '74050000', 'DE68210501700012345678', 'Georg Schmid', 'M1004', NULL),
    ('1005', '74050000', 'DE44500105175407324931', 'Maria Bauer', 'M1005', NULL)
) V (NUMMER, BLZ, IBAN, INHABER, MANDAT, GLAUBIGER)
INNER JOIN ADR A ON A.NUMMER = V.NUMMER
INNER JOIN T_BLZ Z ON Z.BLZ = V.BLZ;

-- Forest owner data: FBG, membership, forest area.
INSERT INTO ADR_WB (ID_ADR, ID_ADR_WBFBG, ID_T_MITGLIEDSART, FLAECHE_WALD, DATUM_EINTRITT)
SELECT A.ID, F.ID, M.ID, V.FLAECHE, DATE '2015-01-01'
FROM (VALUES ('1001', '9001', '1', 12.5), ('1002', '9001', '1', 3.2), ('1003', '9001', '1', 48.75),
             ('1004', '9002', '1', 7.0), ('1005', '9002', '2', 1.4)) V (NUMMER, FBG, ART, FLAECHE)
INNER JOIN ADR A ON A.NUMMER = V.NUMMER
INNER JOIN ADR F ON F.NUMMER = V.FBG
INNER JOIN T_MITGLIEDSART M ON M.NUMMER = V.ART;

-- Fees per member and fee type: fixed part, area part, minimum.
INSERT INTO ADR_BEITRAEGE (ID_ADR, ID_T_BEITRAGTYP, FIXBEITRAG, FLACHE, FLACHENBEIRTRAG, WEITERE, ANGEFANGENE, MIN_BEITRAG)
SELECT A.ID, T.ID, V.FIX, V.FLACHE, V.PRO_HA, V.WEITERE, V.ANGEFANGENE, V.MINIMUM
FROM (VALUES
    ('MB', 25.00, NULL, NULL, NULL, false, 25.00),
    ('FB', 0.00, 10.0, 2.50, 1.50, true, 10.00),
    ('VB', 5.00, NULL, NULL, NULL, false, 0.00)
) V (TYP, FIX, FLACHE, PRO_HA, WEITERE, ANGEFANGENE, MINIMUM)
INNER JOIN T_BEITRAGTYP T ON T.NUMMER = V.TYP
CROSS JOIN ADR A
WHERE A.NUMMER LIKE '1%' AND (V.TYP <> 'VB' OR A.NUMMER IN ('1003', '1004'));

-- Options the program reads (C_Optionen): purpose text and the folders of its exports.
INSERT INTO OPTIONEN (PROPERTY_NAME, TEXT_VALUE, NUMBER_VALUE, DOUBLE_VALUE) VALUES
    ('SEPA_MGBEITRAG_VERWENDUNGSZWECK', 'Beitrag %BEMERKUNG%', NULL, NULL),
    ('SEPA_MGBEITRAG_EXPORT_PFAD', '/tmp/SEPABeitragNG/export', NULL, NULL),
    ('SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD', '/tmp/SEPABeitragNG/sicherung', NULL, NULL),
    ('SEPA_MGBEITRAG_PDF_EXPORT_PFAD', '/tmp/SEPABeitragNG/pdf', NULL, NULL),
    ('PFAD_FIBU_UMSETZUNG', '/tmp/SEPABeitragNG/fibu', NULL, NULL),
    ('PFAD_FIBU_ADR', '/tmp/SEPABeitragNG/fibu', NULL, NULL),
    ('PFAD_FIBU_BMD', '/tmp/SEPABeitragNG/fibu', NULL, NULL),
    ('SEPA_GEBUEHREN_ZUSAMMENFASSEN', NULL, 0, NULL),
    ('SEPA_PDF_EINZEL_PRO_BELEG', NULL, 1, NULL),
    ('SEPA_PDF_IN_DB_SPEICHERN', NULL, 0, NULL),
    ('SEPA_MGBEITRAG_INKLUSIVE', NULL, 0, NULL),
    ('SEPA_MGBEITRAG_MWST_PROZENT', NULL, NULL, 0);
