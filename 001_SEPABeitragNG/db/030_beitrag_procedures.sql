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

