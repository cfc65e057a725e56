-- The procedures of the command-line exports to the FiBu (AppMgr.Main): EXPORT_UMSETZUNG writes every
-- column of cust_wfp_FIBU_ADDISON_Umsetzung_Export under a header of their names to
-- <OPTIONEN PFAD_FIBU_UMSETZUNG>\Kostenstellen.csv; EXPORT_ADR <selection> writes every column of
-- cust_wfp_FIBU_ADDISON_DebiKredi '<selection>', 1 without a header to <OPTIONEN PFAD_FIBU_ADR>\
-- yyyyMMdd_hhmmss_Adressen.csv. Both separate the columns with ';'.

-- Cost centres (Kostenstellen): one per forestry association (address category TYP 'WBFBG').
CREATE FUNCTION cust_wfp_FIBU_ADDISON_Umsetzung_Export()
RETURNS TABLE (KOSTENSTELLE varchar, BEZEICHNUNG varchar)
LANGUAGE sql AS $$
    SELECT A.NUMMER, A.KURZBEZEICHNUNG
    FROM ADR A
    INNER JOIN ADR_KAT K ON K.ID_ADR = A.ID
    INNER JOIN T_KAT_ADRESS T ON T.ID = K.ID_T_KAT_ADRESS AND T.TYP = 'WBFBG'
    WHERE A.UNZULASSIG = false
    ORDER BY A.NUMMER
$$;

-- Debtor addresses: the addresses of the category whose TYP is SELEKTION (all categories when empty),
-- each once, with the bank account valid today (the fee account first). ART is 1 (debtors), the only
-- value the program passes.
CREATE FUNCTION cust_wfp_FIBU_ADDISON_DebiKredi(SELEKTION varchar DEFAULT '', ART int DEFAULT 1)
RETURNS TABLE (KONTO varchar, NAME varchar, VORNAME varchar, STRASSE varchar, PLZ varchar, ORT varchar,
               IBAN varchar, BIC varchar)
LANGUAGE sql AS $$
    SELECT DISTINCT ON (A.NUMMER, A.ID) A.NUMMER, COALESCE(A.FIRMA, A.NAME), A.VORNAME, A.STRASSE, A.PLZ, A.ORT,
           B.IBAN, Z.BIC
    FROM ADR A
    INNER JOIN ADR_KAT K ON K.ID_ADR = A.ID
    INNER JOIN T_KAT_ADRESS T ON T.ID = K.ID_T_KAT_ADRESS
    LEFT JOIN ADR_BANK B ON B.ID_ADR = A.ID AND B.UNZULASSIG = false
        AND (B.DAT_VON IS NULL OR B.DAT_VON <= current_date) AND (B.DAT_BIS IS NULL OR B.DAT_BIS >= current_date)
    LEFT JOIN T_BLZ Z ON Z.ID = B.ID_T_BLZ
    WHERE A.UNZULASSIG = false
      AND (COALESCE(cust_wfp_FIBU_ADDISON_DebiKredi.SELEKTION, '') = '' OR T.TYP = cust_wfp_FIBU_ADDISON_DebiKredi.SELEKTION)
    ORDER BY A.NUMMER, A.ID, B.BEITRAEGE DESC
$$;
