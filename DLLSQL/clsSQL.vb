''' <summary>
''' The consultation screen's queries. Prescription formulas use the cmp_ tables and acupuncture
''' formulas the acup_ tables of src/CMPFormula.sql; each query takes the staff number as a parameter.
''' </summary>
Public Class clsSQL

    ''' <summary>
    ''' Each public method passes a fixed table prefix to one of three shared builders. Prescription
    ''' details read herb name and dose, and acupuncture details read the acupoint.
    ''' </summary>
    Public Function frmConsultation_GetCMPFomulaGrp(ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return GetFormulaGrp("cmp", sStaffNo)
    End Function

    Public Function frmConsultation_GetCMPFomula(ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return GetFormula("cmp", sStaffNo)
    End Function

    Public Function frmConsultation_GetCMPFomulaDtl(ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return GetFormulaDtl("cmp", "d.herb_name, d.dose", sStaffNo)
    End Function

    Public Function frmConsultation_GetCMPAcupFomulaGrp(ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return GetFormulaGrp("acup", sStaffNo)
    End Function

    Public Function frmConsultation_GetCMPAcupFomula(ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return GetFormula("acup", sStaffNo)
    End Function

    Public Function frmConsultation_GetCMPAcupFomulaDtl(ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return GetFormulaDtl("acup", "d.acupoint", sStaffNo)
    End Function

    ''' <summary>
    ''' This query returns the staff member's groups, sorted by group name.
    ''' </summary>
    Private Function GetFormulaGrp(ByVal sPrefix As String, ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return StaffCommand("SELECT g.staff_no, g.grp_id, g.grp_name FROM " & sPrefix & "_formula_grp g " &
                            "WHERE g.staff_no = @staff_no ORDER BY g.grp_name", sStaffNo)
    End Function

    ''' <summary>
    ''' Column and table names come from the prefix: "cmp" gives f.cmp_id, f.cmp_name, f.cmp_pinyin
    ''' and f.cmp_stk_no from cmp_formula. The join to the group table on grp_id lets the staff
    ''' filter apply to the group that owns each formula.
    ''' </summary>
    Private Function GetFormula(ByVal sPrefix As String, ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return StaffCommand("SELECT g.staff_no, g.grp_id, g.grp_name, f." & sPrefix & "_id, f." & sPrefix & "_name, f." &
                            sPrefix & "_pinyin, f." & sPrefix & "_stk_no FROM " & sPrefix & "_formula f JOIN " & sPrefix &
                            "_formula_grp g ON g.grp_id = f.grp_id WHERE g.staff_no = @staff_no ORDER BY f." & sPrefix & "_name", sStaffNo)
    End Function

    ''' <summary>
    ''' sColumns is pasted into the select list as it stands, so it must refer to alias d. Details
    ''' reach the staff number through two joins, detail to formula by id and formula to group by
    ''' grp_id. Ordering by formula id keeps each formula's details together.
    ''' </summary>
    Private Function GetFormulaDtl(ByVal sPrefix As String, ByVal sColumns As String, ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Return StaffCommand("SELECT g.staff_no, d." & sPrefix & "_id, " & sColumns & " FROM " & sPrefix & "_formula_dtl d JOIN " &
                            sPrefix & "_formula f ON f." & sPrefix & "_id = d." & sPrefix & "_id JOIN " & sPrefix &
                            "_formula_grp g ON g.grp_id = f.grp_id WHERE g.staff_no = @staff_no ORDER BY d." & sPrefix & "_id", sStaffNo)
    End Function

    ''' <summary>
    ''' Only the staff number travels as a bound parameter; prefix and column text are concatenated
    ''' into the SQL. The command has no connection here, and clsDB assigns one when it fills.
    ''' </summary>
    Private Function StaffCommand(ByVal sSQL As String, ByVal sStaffNo As String) As Npgsql.NpgsqlCommand
        Dim cmd As New Npgsql.NpgsqlCommand(sSQL)
        cmd.Parameters.AddWithValue("staff_no", sStaffNo)
        Return cmd
    End Function

End Class
