''' <summary>
''' Runs the library's jobs against the database of src/CMPFormula.sql, which these tests empty and
''' fill with rows for staff members S1 and S2.
''' </summary>
Public Class clsCMPFormulaTests

    ''' <summary>
    ''' This runs once before the class's tests. RESTART IDENTITY numbers ids from 1 again, which
    ''' the hard-coded grp_id and formula ids in the later inserts rely on. Only S1's rows should
    ''' come back from S1 queries.
    ''' </summary>
    Shared Sub New()
        Dim seed As New DLL_Connection.clsDB(New Npgsql.NpgsqlCommand(
            "TRUNCATE cmp_formula_grp, cmp_formula, cmp_formula_dtl, acup_formula_grp, acup_formula, acup_formula_dtl RESTART IDENTITY;" &
            "INSERT INTO cmp_formula_grp (staff_no, grp_name) VALUES ('S1', 'Heat'), ('S2', 'Cold');" &
            "INSERT INTO cmp_formula (grp_id, cmp_name, cmp_pinyin, cmp_stk_no) VALUES (1, 'Bai Hu Tang', 'BAIHUTANG', 5)," &
            " (1, 'Minor Bupleurum', 'XIAOCHAIHUTANG', 2), (1, 'Yin Qiao San', 'YINQIAOSAN', 25), (1, 'Gui Zhi Tang', 'GUIZHITANG', 0)," &
            " (2, 'Chai Hu Tang', 'CHAIHUTANG', 5);" &
            "INSERT INTO cmp_formula_dtl VALUES (1, 'Shi Gao', 30), (1, 'Zhi Mu', 9), (5, 'Chai Hu', 12);" &
            "INSERT INTO acup_formula_grp (staff_no, grp_name) VALUES ('S1', 'Pain'), ('S2', 'Sleep');" &
            "INSERT INTO acup_formula (grp_id, acup_name, acup_pinyin, acup_stk_no) VALUES (1, 'Four Gates', 'SIGUAN', 5)," &
            " (1, 'Wind Pool', 'FENGCHI', 9), (2, 'Calm Mind', 'ANSHEN', 6);" &
            "INSERT INTO acup_formula_dtl VALUES (1, 'LI4'), (1, 'LR3'), (2, 'GB20'), (3, 'HT7');"))
    End Sub

    ''' <summary>
    ''' db.Select() with no filter returns every row. Requiring staff_no S1 on each row shows that
    ''' S2's rows were left out.
    ''' </summary>
    Private Shared Sub AssertS1Rows(ByVal db As DLL_Connection.clsDB, ByVal iCount As Integer)
        Assert.Equal(iCount, db.Rows.Count)
        Assert.All(db.Select(), Sub(row) Assert.Equal("S1", row("staff_no")))
    End Sub

    <Fact>
    Public Sub RefreshPresFormula_ReadsTheStaffMembersGroupsFormulasAndDetails()
        Dim formula As New DLL_CMP_Formula.clsCMPFormula("tc", 0)
        AssertS1Rows(formula.RefreshPresFormula("S1", "Y"), 1)
        AssertS1Rows(formula.RefreshPresFormula("S1", , "Y"), 4)
        Dim dtl = formula.RefreshPresFormula("S1", , , "Y")
        AssertS1Rows(dtl, 2)
        Assert.Same(dtl, formula.RefreshPresFormula("S1"))
    End Sub

    <Fact>
    Public Sub RefreshAcupFormula_ReadsTheStaffMembersGroupsFormulasAndDetails()
        Dim formula As New DLL_CMP_Formula.clsCMPFormula("tc", 0)
        AssertS1Rows(formula.RefreshAcupFormula("S1", "Y"), 1)
        AssertS1Rows(formula.RefreshAcupFormula("S1", , "Y"), 2)
        Dim dtl = formula.RefreshAcupFormula("S1", , , "Y")
        AssertS1Rows(dtl, 3)
        Assert.Same(dtl, formula.RefreshAcupFormula("S1"))
    End Sub

    <Theory>
    <InlineData("tc", 1, "lblAFormula", "Bai Hu Tang")>
    <InlineData("tc", 0, "lblAFormula", "Minor Bupleurum")>
    <InlineData("en", 0, "lblEFormula", "Minor Bupleurum")>
    <InlineData("tc", 0, "lblAllFormula", "Bai Hu Tang,Minor Bupleurum,Yin Qiao San")>
    <InlineData("en", 0, "lblAllFormula", "Bai Hu Tang,Gui Zhi Tang,Minor Bupleurum,Yin Qiao San")>
    <InlineData("tc", 1, "lblAllFormula", "Bai Hu Tang,Gui Zhi Tang,Minor Bupleurum,Yin Qiao San")>
    <InlineData("tc", 0, "lblMoreFormula", "Yin Qiao San")>
    <InlineData("en", 0, "lblMoreFormula", "Yin Qiao San")>
    <InlineData("tc", 1, "lblMoreFormula", "Yin Qiao San")>
    Public Sub RefreshFormulaStrokesPinYin_FiltersTheFormulasByTheClickedLabel(ByVal sLang As String, ByVal iMode As Integer, ByVal sLabel As String, ByVal sNames As String)
        Dim formula As New DLL_CMP_Formula.clsCMPFormula(sLang, 0)
        Dim label As New Label With {.Name = sLabel}
        Dim lsFilter = formula.RefreshFormulaStrokesPinYin(iMode, "cmp", label)
        Dim view As New DataView(formula.RefreshPresFormula("S1", , "Y"), "1 = 1" & lsFilter, "cmp_name", DataViewRowState.CurrentRows)
        Assert.Equal(sNames, String.Join(",", view.Cast(Of DataRowView).Select(Function(row) row("cmp_name"))))
        ' Whatever the label, it must end enabled.
        Assert.True(label.Enabled)
    End Sub

    <Fact>
    Public Sub RefreshFormulaStrokesPinYin_GivesEmptyWithoutLabelAndLogsErrors()
        Dim formula As New DLL_CMP_Formula.clsCMPFormula("tc", 0)
        Assert.Equal("", formula.RefreshFormulaStrokesPinYin(1, "cmp"))

        Dim lsLog = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
        IO.File.Delete(lsLog)
        Dim label As New BrokenLabel With {.Name = "lblAFormula"}
        Assert.Equal("", formula.RefreshFormulaStrokesPinYin(1, "cmp", label))
        Assert.Contains("label failed", IO.File.ReadAllText(lsLog))
        ' The label's disable threw, yet the test expects it enabled again afterwards.
        Assert.True(label.Enabled)
    End Sub

    ''' <summary>A label that fails while it is being disabled.</summary>
    Private Class BrokenLabel
        Inherits Label

        ''' <summary>
        ''' The base method is not called, so no EnabledChanged handlers run. It throws only on the
        ''' change to disabled, so re-enabling still succeeds.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            If Not Enabled Then Throw New InvalidOperationException("label failed")
        End Sub
    End Class

End Class
