' Record types of the return data that MdlMain declares arrays of; no member of them is used.
Public Class ChallanInfo
End Class

Public Class DeducteeInfo
End Class

Public Class DeductorInfo
End Class

Public Class SalaryDetail
End Class
