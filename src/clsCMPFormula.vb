' Picks and runs one of several staff-specific queries for prescription formula groups, formulas
' or formula details, or their acupuncture counterparts. It also builds filter text that narrows a
' formula list by the first letter of a name or pinyin column, or by a stroke-count range. Both
' Refresh query methods share the class-level db field: each call replaces it only when a query is
' chosen and returns it either way. A call with no selector therefore returns whatever an earlier
' call, or field initialisation, left there. The language passed to the constructor decides
' whether stroke mode in the filter builder uses name initials instead.
Imports System.Windows.Forms
Imports System.Drawing

Public Class clsCMPFormula

    ''' <summary>
    ''' Receives any exception raised while building the filter text in RefreshFormulaStrokesPinYin.
    ''' </summary>
    Protected ErrorLog As New DLL_Error_Log.clsErrorLog
    Protected OtherUtils As New DLL_Others.clsOther

    ''' <summary>
    ''' Supplies the query text handed to each new clsDB in the two Refresh query methods.
    ''' </summary>
    Dim clsSQL As New DLL_SQL.clsSQL
    ''' <summary>
    ''' Shared result holder: both Refresh query methods overwrite it only when a selector argument
    ''' is non-empty and return it either way, so its contents carry over between calls.
    ''' </summary>
    Dim db As New DLL_Connection.clsDB

    Dim encryptKey As String = "<encryption-key>"
    Dim cSelectForeColor As Color = Color.LightSalmon

    ''' <summary>
    ''' Language code read by RefreshFormulaStrokesPinYin; "en" switches stroke mode to name-initial
    ''' filtering. The constructor replaces this default.
    ''' </summary>
    Dim msLang As String = "tc"
    Dim miGuard As Integer = 0

    ''' <summary>
    ''' Stores the language code that later drives RefreshFormulaStrokesPinYin, along with the guard
    ''' value.
    ''' </summary>
    Public Sub New(ByVal psLang As String, ByVal piGuard As Integer)
        msLang = psLang
        miGuard = piGuard
    End Sub

    ''' <summary>
    ''' The three optional strings act only as flags: their content is never passed on, only whether
    ''' each is non-empty. They are tested in the order group, formula, detail, so the first
    ''' non-empty one wins; for example RefreshPresFormula(staff, "", "1") runs
    ''' frmConsultation_GetCMPFomula for that staff number. With all three empty no query runs and
    ''' the existing db is returned unchanged.
    ''' </summary>
    Public Function RefreshPresFormula(ByVal sStaffNo As String, Optional ByVal dbPresFormulaGrp As String = "", Optional ByVal dbPresFormula As String = "", Optional ByVal dbPresFormulaDtl As String = "") As DLL_Connection.clsDB

        If dbPresFormulaGrp <> "" Then
            db = New DLL_Connection.clsDB(clsSQL.frmConsultation_GetCMPFomulaGrp(sStaffNo))
        ElseIf dbPresFormula <> "" Then
            db = New DLL_Connection.clsDB(clsSQL.frmConsultation_GetCMPFomula(sStaffNo))
        ElseIf dbPresFormulaDtl <> "" Then
            db = New DLL_Connection.clsDB(clsSQL.frmConsultation_GetCMPFomulaDtl(sStaffNo))
        End If

        ' Returned even when no branch ran, so the caller may receive the object from an earlier
        ' call.
        Return db

    End Function

    ''' <summary>
    ''' Same selection as RefreshPresFormula but against the acupuncture queries: group takes
    ''' precedence over formula, formula over detail, and all-empty returns the current db
    ''' untouched.
    ''' </summary>
    Public Function RefreshAcupFormula(ByVal sStaffNo As String, Optional ByVal dbAcupFormulaGrp As String = "", Optional ByVal dbAcupFormula As String = "", Optional ByVal dbAcupFormulaDtl As String = "") As DLL_Connection.clsDB

        If dbAcupFormulaGrp <> "" Then
            db = New DLL_Connection.clsDB(clsSQL.frmConsultation_GetCMPAcupFomulaGrp(sStaffNo))
        ElseIf dbAcupFormula <> "" Then
            db = New DLL_Connection.clsDB(clsSQL.frmConsultation_GetCMPAcupFomula(sStaffNo))
        ElseIf dbAcupFormulaDtl <> "" Then
            db = New DLL_Connection.clsDB(clsSQL.frmConsultation_GetCMPAcupFomulaDtl(sStaffNo))
        End If

        Return db

    End Function

    ''' <summary>
    ''' Returns a condition fragment that begins with " AND ", for the caller to append to an
    ''' existing filter. iMode 0 selects stroke filtering and iMode 1 pinyin filtering, and the
    ''' clicked control's name picks the bucket. Returns an empty string when no control is given or
    ''' when building fails.
    ''' </summary>
    Public Function RefreshFormulaStrokesPinYin(ByVal iMode As Integer, ByVal stblName As String, Optional ByVal ctrlName As Control = Nothing) As String

        Dim lsFormula As String = ""

        Try
            ' Without a control there is no bucket to pick, so the method returns the empty
            ' lsFormula.
            If ctrlName IsNot Nothing Then
                ' The control stays disabled only while the text is built; the Finally block
                ' re-enables and focuses it even after a logged error.
                ctrlName.Enabled = False

                Dim lsCol As String = ""
                ' The column name is the table prefix plus a suffix, e.g. stblName "formula" with
                ' iMode 1 gives "formula_pinyin". Any other iMode leaves lsCol empty, so none of
                ' the branches below match.
                If iMode = 0 Then
                    lsCol = stblName & "_stk_no"
                ElseIf iMode = 1 Then
                    lsCol = stblName & "_pinyin"
                End If

                ' Added before the bucket test, so an iMode or control name with no match yields
                ' just " AND ".
                lsFormula = lsFormula & " AND "
                ' In English, stroke mode filters the name column by initial letter instead of by
                ' stroke count. Letters are grouped in threes per label, and the last label covers
                ' only Y and Z. Pinyin mode is unaffected by language.
                If msLang = "en" And lsCol = stblName & "_stk_no" Then
                    Select Case ctrlName.Name
                        Case "lblAllFormula"
                            lsFormula = lsFormula & " ( " & stblName & "_name like '*')"
                        Case "lblAFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'A*' or "
                            lsFormula = lsFormula & stblName & "_name like 'B*' or "
                            lsFormula = lsFormula & stblName & "_name like 'C*' )"
                        Case "lblBFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'D*' or "
                            lsFormula = lsFormula & stblName & "_name like 'E*' or "
                            lsFormula = lsFormula & stblName & "_name like 'F*' )"
                        Case "lblCFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'G*' or "
                            lsFormula = lsFormula & stblName & "_name like 'H*' or "
                            lsFormula = lsFormula & stblName & "_name like 'I*' )"
                        Case "lblDFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'J*' or "
                            lsFormula = lsFormula & stblName & "_name like 'K*' or "
                            lsFormula = lsFormula & stblName & "_name like 'L*' )"
                        Case "lblEFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'M*' or "
                            lsFormula = lsFormula & stblName & "_name like 'N*' or "
                            lsFormula = lsFormula & stblName & "_name like 'O*' )"
                        Case "lblFFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'P*' or "
                            lsFormula = lsFormula & stblName & "_name like 'Q*' or "
                            lsFormula = lsFormula & stblName & "_name like 'R*' )"
                        Case "lblGFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'S*' or "
                            lsFormula = lsFormula & stblName & "_name like 'T*' or "
                            lsFormula = lsFormula & stblName & "_name like 'U*' )"
                        Case "lblHFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'V*' or "
                            lsFormula = lsFormula & stblName & "_name like 'W*' or "
                            lsFormula = lsFormula & stblName & "_name like 'X*' )"
                        Case "lblMoreFormula"
                            lsFormula = lsFormula & " (" & stblName & "_name like 'Y*' or "
                            lsFormula = lsFormula & stblName & "_name like 'Z*' )"
                    End Select
                Else
                    ' Pinyin mode uses the same letter buckets as the English branch but against
                    ' the pinyin column. For example, stblName "formula" and control "lblBFormula"
                    ' give " AND  (formula_pinyin like 'D*' or formula_pinyin like 'E*' or
                    ' formula_pinyin like 'F*' )".
                    If lsCol = stblName & "_pinyin" Then
                        Select Case ctrlName.Name
                            Case "lblAllFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like '*')"
                            Case "lblAFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'A*' or "
                                lsFormula = lsFormula & lsCol & " like 'B*' or "
                                lsFormula = lsFormula & lsCol & " like 'C*' )"
                            Case "lblBFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'D*' or "
                                lsFormula = lsFormula & lsCol & " like 'E*' or "
                                lsFormula = lsFormula & lsCol & " like 'F*' )"
                            Case "lblCFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'G*' or "
                                lsFormula = lsFormula & lsCol & " like 'H*' or "
                                lsFormula = lsFormula & lsCol & " like 'I*' )"
                            Case "lblDFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'J*' or "
                                lsFormula = lsFormula & lsCol & " like 'K*' or "
                                lsFormula = lsFormula & lsCol & " like 'L*' )"
                            Case "lblEFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'M*' or "
                                lsFormula = lsFormula & lsCol & " like 'N*' or "
                                lsFormula = lsFormula & lsCol & " like 'O*' )"
                            Case "lblFFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'P*' or "
                                lsFormula = lsFormula & lsCol & " like 'Q*' or "
                                lsFormula = lsFormula & lsCol & " like 'R*' )"
                            Case "lblGFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'S*' or "
                                lsFormula = lsFormula & lsCol & " like 'T*' or "
                                lsFormula = lsFormula & lsCol & " like 'U*' )"
                            Case "lblHFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'V*' or "
                                lsFormula = lsFormula & lsCol & " like 'W*' or "
                                lsFormula = lsFormula & lsCol & " like 'X*' )"
                            Case "lblMoreFormula"
                                lsFormula = lsFormula & " (" & lsCol & " like 'Y*' or "
                                lsFormula = lsFormula & lsCol & " like 'Z*' )"
                        End Select
                    ElseIf lsCol = stblName & "_stk_no" Then
                        Select Case ctrlName.Name
                            Case "lblAllFormula"
                                ' The "all" bucket matches any positive stroke count rather than
                                ' every row.
                                lsFormula = lsFormula & "(" & lsCol & " > 0 )"
                            Case "lblAFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 1 or "
                                lsFormula = lsFormula & lsCol & " = 2 or "
                                lsFormula = lsFormula & lsCol & " = 3 )"
                            Case "lblBFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 4 or "
                                lsFormula = lsFormula & lsCol & " = 5 or "
                                lsFormula = lsFormula & lsCol & " = 6 )"
                            Case "lblCFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 7 or "
                                lsFormula = lsFormula & lsCol & " = 8 or "
                                lsFormula = lsFormula & lsCol & " = 9 )"
                            Case "lblDFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 10 or "
                                lsFormula = lsFormula & lsCol & " = 11 or "
                                lsFormula = lsFormula & lsCol & " = 12 )"
                            Case "lblEFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 13 or "
                                lsFormula = lsFormula & lsCol & " = 14 or "
                                lsFormula = lsFormula & lsCol & " = 15 )"
                            Case "lblFFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 16 or "
                                lsFormula = lsFormula & lsCol & " = 17 or "
                                lsFormula = lsFormula & lsCol & " = 18 )"
                            Case "lblGFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 19 or "
                                lsFormula = lsFormula & lsCol & " = 20 or "
                                lsFormula = lsFormula & lsCol & " = 21 )"
                            Case "lblHFormula"
                                lsFormula = lsFormula & " (" & lsCol & " = 22 or "
                                lsFormula = lsFormula & lsCol & " = 23 or "
                                lsFormula = lsFormula & lsCol & " = 24 )"
                            ' The last bucket takes every count above 24, so together the labels
                            ' cover every positive count.
                            Case "lblMoreFormula"
                                lsFormula = lsFormula & " (" & lsCol & " > 24 )"
                        End Select
                    End If
                End If
            End If

            ' The value is fixed here before the Finally block runs, so the control is re-enabled
            ' only after the result is settled.
            Return lsFormula

        Catch ex As Exception
            ' Errors are logged and turned into an empty result, so the caller never sees the
            ' exception.
            ErrorLog.errLog(ex, "")
            Return ""

        Finally
            ' Runs on success and failure alike and undoes the disable above; without it, an error
            ' would leave the control disabled.
            If ctrlName IsNot Nothing Then
                ctrlName.Enabled = True
                ctrlName.Focus()
            End If
        End Try

    End Function

End Class
