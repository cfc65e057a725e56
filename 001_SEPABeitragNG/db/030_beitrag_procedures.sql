-- The program's procedures and functions. Their bodies name the columns that AppMgr adds to
-- WFP32_DOKUMENTE at its first start, so they are checked when called, not when created.
SET check_function_bodies = false;

-- dbo.IncrementAlphanumeric(value, n): the value's trailing digits counted up by n, keeping their
-- width ('B0099', 2 -> 'B0101'; '1000', 0 -> '1000'); a value without trailing digits gets n appended
-- (n > 0) or stays as it is.
CREATE FUNCTION IncrementAlphanumeric(val varchar, n bigint) RETURNS varchar
LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE
        WHEN d = '' THEN CASE WHEN n > 0 THEN val || n::text ELSE val END
        ELSE p || lpad(x, greatest(length(d), length(x)), '0')
    END
    FROM (SELECT p, d, (NULLIF(d, '')::numeric + n)::text AS x
          FROM (SELECT substring(val FROM '^(.*?)[0-9]*$') AS p, substring(val FROM '([0-9]*)$') AS d) s0) s
$$;

-- Booking lines of a fee document for the journal's detail rows (ID_Rechkopf = WFP32_DOKUMENTE.ID).
CREATE FUNCTION cust_wfp_FIBU_ADDISON_Buchungsdatei(ID_Rechkopf int, kontrolle int DEFAULT 0)
RETURNS TABLE ("beleg-nummer" varchar, DATUM timestamp, KONTO varchar, BETRAG numeric, BUCHUNGSTEXT varchar)
LANGUAGE sql AS $$
    SELECT NULLIF(D.DOC_NUMMER, ''), D.DATUM, A.NUMMER, D.ZAHLBETRAG, D.BEMERKUNG
    FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR
    WHERE D.ID = cust_wfp_FIBU_ADDISON_Buchungsdatei.ID_Rechkopf
$$;

-- Hands a document (its PDF) to the mail dispatch.
CREATE FUNCTION cust_SEPA_MAILVERSAND(pID int, pID_ACL int, pID_USERS int, pDOCUMENT varchar,
                                      pDOCUMENT_FILE bytea, pIS_EMAIL boolean)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO MAILVERSAND (DATUM, ID_WFP32_DOKUMENTE, ID_ACL, ID_USERS, DOCUMENT, DOCUMENT_FILE, IS_EMAIL)
    VALUES (now(), pID, pID_ACL, pID_USERS, pDOCUMENT, pDOCUMENT_FILE, pIS_EMAIL)
$$;

-- The data of an XRechnung for a fee document (ID = WFP32_DOKUMENTE.ID), by TYP: 'Rechnungsdaten'
-- (invoice, seller = the member's FBG, buyer = the member), 'Rechnungspositionen' (the fee line),
-- 'RechnungsAbschlage' (instalments; fee documents have none).
CREATE FUNCTION cust_wfp_SEPA_XRECHNUNG_SEL(ID int, TYP varchar) RETURNS SETOF refcursor
LANGUAGE plpgsql AS $$
DECLARE c refcursor;
BEGIN
    IF TYP = 'Rechnungsdaten' THEN
        OPEN c FOR
        SELECT D.DOC_NUMMER AS RECHNUNGSNUMMER, D.DATUM AS RECHNUNGSDATUM, D.DATUM_FALLIG AS FAELLIGKEIT,
               'EUR'::varchar AS WAEHRUNG, D.BEMERKUNG AS VERWENDUNGSZWECK,
               F.KURZBEZEICHNUNG AS VERKAEUFER_NAME, F.STRASSE AS VERKAEUFER_STRASSE, F.PLZ AS VERKAEUFER_PLZ,
               F.ORT AS VERKAEUFER_ORT, FB.IBAN AS VERKAEUFER_IBAN, FZ.BIC AS VERKAEUFER_BIC,
               FB.GLAUBIGER_ID AS GLAUBIGER_ID,
               A.NUMMER AS KAEUFER_NUMMER,
               trim(concat(A.FIRMA || ' ', A.NAME || ' ', A.VORNAME)) AS KAEUFER_NAME,
               A.STRASSE AS KAEUFER_STRASSE, A.PLZ AS KAEUFER_PLZ, A.ORT AS KAEUFER_ORT,
               COALESCE(A.RECHNUNG_EMAIL, A.EMAIL) AS KAEUFER_EMAIL,
               round(D.ZAHLBETRAG / (1 + COALESCE(D.MWST_PROZENT, 0) / 100), 2) AS NETTO,
               COALESCE(D.MWST_PROZENT, 0) AS MWST_PROZENT,
               D.ZAHLBETRAG - round(D.ZAHLBETRAG / (1 + COALESCE(D.MWST_PROZENT, 0) / 100), 2) AS MWST_BETRAG,
               D.ZAHLBETRAG AS BRUTTO
        FROM WFP32_DOKUMENTE D
        INNER JOIN ADR A ON A.ID = D.ID_ADR
        LEFT JOIN ADR_WB W ON W.ID_ADR = A.ID
        LEFT JOIN ADR F ON F.ID = W.ID_ADR_WBFBG
        LEFT JOIN LATERAL (SELECT * FROM ADR_BANK B WHERE B.ID_ADR = F.ID AND B.UNZULASSIG = false
                           ORDER BY B.BEITRAEGE DESC LIMIT 1) FB ON true
        LEFT JOIN T_BLZ FZ ON FZ.ID = FB.ID_T_BLZ
        WHERE D.ID = cust_wfp_SEPA_XRECHNUNG_SEL.ID;
    ELSIF TYP = 'Rechnungspositionen' THEN
        OPEN c FOR
        SELECT 1 AS POSITION, D.ART AS BEZEICHNUNG, 1::numeric AS MENGE, 'C62'::varchar AS EINHEIT,
               round(D.ZAHLBETRAG / (1 + COALESCE(D.MWST_PROZENT, 0) / 100), 2) AS EINZELPREIS,
               COALESCE(D.MWST_PROZENT, 0) AS MWST_PROZENT,
               round(D.ZAHLBETRAG / (1 + COALESCE(D.MWST_PROZENT, 0) / 100), 2) AS NETTO,
               D.ZAHLBETRAG AS BRUTTO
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
