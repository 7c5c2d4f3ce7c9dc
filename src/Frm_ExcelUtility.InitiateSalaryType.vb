' Sets each earnings, deduction and tax field of the _rows entry at RecordIndex, including totals
' such as GrossSalary, TaxableIncome and TaxDeducted, to the text "0".
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' RecordIndex must already point at an existing entry. CInt rounds a fractional index to the
    ''' nearest whole number, with halves going to the even one. An index outside _rows fails at the
    ''' first assignment, so no field is reset.
    ''' </summary>
    Public Sub InitiateSalaryType()

        _rows(CInt(RecordIndex)).BasicSalary = CStr(0)
        _rows(CInt(RecordIndex)).DearnessAllowance = CStr(0)
        _rows(CInt(RecordIndex)).HouseRent = CStr(0)
        _rows(CInt(RecordIndex)).Conveyance = CStr(0)
        _rows(CInt(RecordIndex)).MedicalAllowance = CStr(0)
        _rows(CInt(RecordIndex)).SpecialAllowance = CStr(0)
        _rows(CInt(RecordIndex)).OtherAllowance = CStr(0)
        _rows(CInt(RecordIndex)).Bonus = CStr(0)
        _rows(CInt(RecordIndex)).Commission = CStr(0)
        _rows(CInt(RecordIndex)).Perquisites = CStr(0)
        _rows(CInt(RecordIndex)).GrossSalary = CStr(0)
        _rows(CInt(RecordIndex)).ProfessionalTax = CStr(0)
        _rows(CInt(RecordIndex)).EntertainmentAllowance = CStr(0)
        _rows(CInt(RecordIndex)).StandardDeduction = CStr(0)
        _rows(CInt(RecordIndex)).HousingLoanInterest = CStr(0)
        _rows(CInt(RecordIndex)).OtherIncome = CStr(0)
        _rows(CInt(RecordIndex)).ChapterVIADeduction = CStr(0)
        _rows(CInt(RecordIndex)).TaxableIncome = CStr(0)
        _rows(CInt(RecordIndex)).IncomeTax = CStr(0)
        _rows(CInt(RecordIndex)).Surcharge = CStr(0)
        _rows(CInt(RecordIndex)).EducationCess = CStr(0)
        _rows(CInt(RecordIndex)).RunningTotal = CStr(0)
        _rows(CInt(RecordIndex)).TaxDeducted = CStr(0)

    End Sub

End Class
