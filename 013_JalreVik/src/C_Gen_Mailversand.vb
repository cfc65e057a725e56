''' <summary>
''' Provides the generator columns for the mail dispatch log, whose base table is MAILVERSAND.
''' ComboTypArr offers ids with localized captions, GetColumn maps each id to a column expression
''' and a display format, and GetFrom adds the ACL, USERS or document-count join that an id needs.
''' The same id must be passed to GetColumn and GetFrom, so that the alias used in the expression is
''' actually joined.
''' </summary>
Public Class C_Gen_Mailversand
    Inherits C_Gen

    ''' <summary>
    ''' Registers the selectable columns under the single caption group "3394". Ids left out here,
    ''' such as 22, can still be resolved by GetColumn and GetFrom if requested.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)


        Dim c As StringsColumn = C_Gen.LoadGeneratorColString(pNodeTag, 1, "3394").Item("3394") 'Column
        ' Dictionary.Item throws if a key is missing, so every caption key read below has to be in
        ' this list.
        Dim dicOt As Dictionary(Of String, StringsColumn) = C_Gen.LoadGeneratorColString(pNodeTag, _
             2, " 60, 61, 62, 63, 90,91,192,947,721,1806,1132,3393,1134,3392,1135,1133,1136,3381,3376,3390,3391,3384,3383," & _
             "3388,3387,3389,3382,3380,3379,3386,3385,1130,3378,3377,3373,3375,3374,1131,3395")  'Column



        C_Gen.Addlv(pArrComboByRef, 1, New StringsColumn("ID"), c, False) 'ID

        C_Gen.Addlv(pArrComboByRef, 3, dicOt.Item("90"), c, False)
        C_Gen.Addlv(pArrComboByRef, 4, dicOt.Item("947"), c, False) 'AKL Lang
        C_Gen.Addlv(pArrComboByRef, 5, dicOt.Item("3383"), c, False)
        C_Gen.Addlv(pArrComboByRef, 6, dicOt.Item("192"), c, False) 'Sachbearbeiter
        C_Gen.Addlv(pArrComboByRef, 10, dicOt.Item("1806"), c, False) '1806	Modul
        C_Gen.Addlv(pArrComboByRef, 11, dicOt.Item("3385"), c, False) 'Datum Senden Start
        C_Gen.Addlv(pArrComboByRef, 12, dicOt.Item("3387"), c, False) 'Datum Senden Fehler
        C_Gen.Addlv(pArrComboByRef, 13, dicOt.Item("3389"), c, False) ' Fehler
        C_Gen.Addlv(pArrComboByRef, 14, dicOt.Item("3390"), c, False) 'Datum erfolgreich versand
        C_Gen.Addlv(pArrComboByRef, 15, dicOt.Item("1132"), c, False) '1132	An
        C_Gen.Addlv(pArrComboByRef, 16, dicOt.Item("1133"), c, False) '1133	CC
        C_Gen.Addlv(pArrComboByRef, 17, dicOt.Item("1134"), c, False) '1134	BCC 
        C_Gen.Addlv(pArrComboByRef, 18, dicOt.Item("1135"), c, False) 'Betreff
        C_Gen.Addlv(pArrComboByRef, 19, dicOt.Item("3395"), c, False) 'Inhalt Text
        C_Gen.Addlv(pArrComboByRef, 20, dicOt.Item("3392"), c, False) 'Ist Email
        C_Gen.Addlv(pArrComboByRef, 21, dicOt.Item("3393"), c, False) ' Bemerkung Intern

    End Sub

    ''' <summary>
    ''' Returns an empty expression, with both ByRef outputs cleared, for any id without a case. No
    ''' column here sets an aggregate.
    ''' </summary>
    Public Function GetColumn(pTyp As String, ByVal pId As Integer, ByVal pAgregate As Boolean, pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String
        Dim dic As Microsoft.VisualBasic.Collection = WfpLoc.C_Loc.LoadColString(0, "1294,1295")
        Dim s As String = ""

        pstrAgregateByRef = ""
        pstrFormatByRef = ""
        Select Case pId
            Case 1
                s = "MAILVERSAND.ID"
                pstrFormatByRef = "0x"
            Case 3
                s = "ACL.KURZ" 'Arbeitskreis Kurz
            Case 4
                s = "ACL.LANG" 'Arbeitskreis Lang 
            Case 5
                ' Datum der Mailversands 
                s = "MAILVERSAND.DATUM"
                ' Timestamp columns use a date-and-time format, while the Lager generator uses
                ' date only.
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 6
                s = "USERS.KURZ" 'User 
            Case 10
                s = "MAILVERSAND.MODUL" 'Module
            Case 11
                ' Datum Senden Start 
                s = "MAILVERSAND.DATUM_SENDEN_START"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 12
                s = "MAILVERSAND.DATUM_FEHLER"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 13
                ' Fehler
                s = "MAILVERSAND.FEHLER" 'Fehler
            Case 14
                ' Datum Versand erfolgreich

                s = "MAILVERSAND.DATUM_ERFOLGREICH_VERSANDT"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 15 ' "An"
                s = "MAILVERSAND.AN" 'An
            Case 16
                s = "MAILVERSAND.CC" 'CC
            Case 17
                s = "MAILVERSAND.BCC" 'BCC
            Case 18
                s = "MAILVERSAND.BETREFF" 'Betreff
            Case 19
                s = "MAILVERSAND.INHALT_TEXT" 'Inhalt Text 
            Case 20
                s = "MAILVERSAND.IST_EMAIL" 'ist Email
            Case 21
                s = "MAILVERSAND.BEMERKUNG_INTERN" ' Bemerkung intern
            ' MAIL_DOC comes from GetFrom id 22; because that join is a LEFT JOIN, a mail without
            ' documents gives NULL here, not 0.
            Case 22
                s = "MAIL_DOC.ANZAHL" 'Anzahl
                pstrFormatByRef = "0"


        End Select

        Return s
    End Function

    ''' <summary>
    ''' Appends the join for the given id to pStrFrom, skipping it if the identical text is already
    ''' present. Ids without a case add nothing.
    ''' </summary>
    Public Function GetFrom(pTyp As String, ByVal pId As Integer, ByVal pStrFrom As String, ByRef pBasicTableByRef As String) As String

        Dim s As String = ""

        pBasicTableByRef = "MAILVERSAND"

        Select Case pId

            ' Both ACL columns use one join text, so choosing both adds ACL only once.
            Case 3, 4
                s = " LEFT JOIN ACL  ON ACL.ID = MAILVERSAND.ID_ACL "

            Case 6
                s = " LEFT JOIN USERS ON USERS.ID = MAILVERSAND.ID_USERS "

            ' Counts the documents per mail in a grouped subquery, so that joining it keeps one
            ' row per MAILVERSAND entry.
            Case 22
                ' Anzahl
                s = " LEFT JOIN ( SELECT COUNT(ID) ANZAHL, MAILVERSAND_DOKUMENTE.ID_MAILVERSAND FROM " & _
                    "  MAILVERSAND_DOKUMENTE GROUP BY MAILVERSAND_DOKUMENTE.ID_MAILVERSAND ) MAIL_DOC ON MAIL_DOC.ID_MAILVERSAND = MAILVERSAND.ID "

        End Select

        ' Starts the FROM clause with MAILVERSAND when the caller passes an empty string.
        If pStrFrom = "" Then pStrFrom = pBasicTableByRef

        Return pStrFrom & If(InStr(pStrFrom, s) = 0, s, "")


    End Function

End Class
