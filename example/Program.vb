''' <summary>
''' Prints a staff member's formulas through clsCMPFormula. Arguments: staff number, language ("tc"
''' or "en"), mode (0 strokes, 1 pinyin) and a label name such as lblAFormula.
''' </summary>
Module Program

    ''' <summary>
    ''' The arguments are read as args(0) staff number, args(1) language, args(2) mode and args(3)
    ''' label name.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim formula As New DLL_CMP_Formula.clsCMPFormula(args(1), 0)
        ' The position of the "Y" argument picks the table: second for groups, third for formulas,
        ' fourth for details.
        ShowRows("Prescription formula groups", formula.RefreshPresFormula(args(0), "Y"))
        ShowRows("Prescription formulas", formula.RefreshPresFormula(args(0), , "Y"))
        ShowRows("Prescription formula details", formula.RefreshPresFormula(args(0), , , "Y"))
        ShowRows("Acupuncture formula groups", formula.RefreshAcupFormula(args(0), "Y"))
        ShowRows("Acupuncture formulas", formula.RefreshAcupFormula(args(0), , "Y"))
        ShowRows("Acupuncture formula details", formula.RefreshAcupFormula(args(0), , , "Y"))

        ' The returned text is appended to "1 = 1". An empty filter leaves "1 = 1" alone, which
        ' keeps every row.
        Dim lsFilter = formula.RefreshFormulaStrokesPinYin(CInt(args(2)), "cmp", New Label With {.Name = args(3)})
        Dim view As New DataView(formula.RefreshPresFormula(args(0), , "Y"), "1 = 1" & lsFilter, "", DataViewRowState.CurrentRows)
        ShowRows("Prescription formulas where 1 = 1" & lsFilter, view.ToTable())
    End Sub

    Private Sub ShowRows(ByVal sTitle As String, ByVal table As DataTable)
        Console.WriteLine(sTitle & ":")
        For Each row As DataRow In table.Rows
            ' Each row's values are joined with " | ".
            Console.WriteLine("  " & String.Join(" | ", row.ItemArray))
        Next
    End Sub

End Module
