-- The data of an XRechnung (class XRech) for a fee document (ID = WFP32_DOKUMENTE.ID), by TYP:
-- 'Rechnungsdaten': one row with the invoice (number, date, due date, purpose), the seller (the member's
--   FBG with its creditor id, account and e-mail), the buyer (the member, with mandate and IBAN when the
--   fee is collected by direct debit) and the totals (ZAHLBETRAG is the gross amount);
-- 'Rechnungspositionen': the fee line; 'RechnungsAbschlage': instalments already paid (fee documents have none).
SET check_function_bodies = false;

CREATE OR REPLACE FUNCTION cust_wfp_SEPA_XRECHNUNG_SEL(ID int, TYP varchar) RETURNS SETOF refcursor
LANGUAGE plpgsql AS $$
DECLARE c refcursor;
BEGIN
    IF TYP = 'Rechnungsdaten' THEN
        OPEN c FOR
        SELECT D.DOC_NUMMER AS RECHNUNGSNUMMER, D.DATUM AS RECHNUNGSDATUM, D.DATUM_FALLIG AS FAELLIGKEIT,
               'EUR'::varchar AS WAEHRUNG, D.BEMERKUNG AS VERWENDUNGSZWECK,
               COALESCE(F.NAME, F.KURZBEZEICHNUNG) AS VERKAEUFER_NAME, F.STRASSE AS VERKAEUFER_STRASSE,
               F.PLZ AS VERKAEUFER_PLZ, F.ORT AS VERKAEUFER_ORT,
               COALESCE(F.RECHNUNG_EMAIL, F.EMAIL) AS VERKAEUFER_EMAIL,
               FB.IBAN AS VERKAEUFER_IBAN, FZ.BIC AS VERKAEUFER_BIC, FB.GLAUBIGER_ID AS GLAUBIGER_ID,
               A.NUMMER AS KAEUFER_NUMMER,
               COALESCE(A.FIRMA, trim(concat(A.VORNAME || ' ', A.NAME))) AS KAEUFER_NAME,
               A.STRASSE AS KAEUFER_STRASSE, A.PLZ AS KAEUFER_PLZ, A.ORT AS KAEUFER_ORT,
               COALESCE(A.RECHNUNG_EMAIL, A.EMAIL) AS KAEUFER_EMAIL,
               CASE WHEN A.IST_BANKEINZUG_BEITRAG THEN AB.MANDAT_NR END AS MANDAT_NR,
               CASE WHEN A.IST_BANKEINZUG_BEITRAG THEN AB.IBAN END AS KAEUFER_IBAN,
               COALESCE(D.MWST_PROZENT, 0) AS MWST_PROZENT,
               D.ZAHLBETRAG AS BRUTTO
        FROM WFP32_DOKUMENTE D
        INNER JOIN ADR A ON A.ID = D.ID_ADR
        LEFT JOIN ADR_WB W ON W.ID_ADR = A.ID
        LEFT JOIN ADR F ON F.ID = W.ID_ADR_WBFBG
        LEFT JOIN LATERAL (SELECT * FROM ADR_BANK B WHERE B.ID_ADR = F.ID AND B.UNZULASSIG = false
                           ORDER BY B.BEITRAEGE DESC LIMIT 1) FB ON true
        LEFT JOIN T_BLZ FZ ON FZ.ID = FB.ID_T_BLZ
        LEFT JOIN LATERAL (SELECT * FROM ADR_BANK B WHERE B.ID_ADR = A.ID AND B.UNZULASSIG = false
                             AND B.BEITRAEGE = true AND COALESCE(B.DAT_BIS, D.DATUM) >= D.DATUM
                           ORDER BY B.DAT_VON DESC LIMIT 1) AB ON true
        WHERE D.ID = cust_wfp_SEPA_XRECHNUNG_SEL.ID
        LIMIT 1;
    ELSIF TYP = 'Rechnungspositionen' THEN
        OPEN c FOR
        SELECT 1 AS POSITION, D.ART AS BEZEICHNUNG, 1::numeric AS MENGE, 'C62'::varchar AS EINHEIT,
               round(D.ZAHLBETRAG / (1 + COALESCE(D.MWST_PROZENT, 0) / 100), 2) AS EINZELPREIS,
               COALESCE(D.MWST_PROZENT, 0) AS MWST_PROZENT,
               round(D.ZAHLBETRAG / (1 + COALESCE(D.MWST_PROZENT, 0) / 100), 2) AS NETTO
        FROM WFP32_DOKUMENTE D
        WHERE D.ID = cust_wfp_SEPA_XRECHNUNG_SEL.ID;
    ELSE
        OPEN c FOR
        SELECT 0 AS POSITION, ''::varchar AS BEZEICHNUNG, 0::numeric AS BETRAG, NULL::timestamp AS DATUM
        WHERE false;
    END IF;
    RETURN NEXT c;
END
$$;
