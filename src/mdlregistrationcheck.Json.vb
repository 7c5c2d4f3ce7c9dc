' The JSON shapes that mdlregistrationcheck.14/.15 read from the company web service
' (GetMstCompanyListWithExt, GetCompanyListData, GetTANRegistrationList), with the members they use.
Public Class AllCompanyDto
    ''' <summary>
    ''' One company record arrives in three parts: the master fields, the extension fields and the
    ''' list of states. Each property name is the JSON key it is matched to, so renaming one, even
    ''' to change its spelling, leaves that value Nothing after reading.
    ''' </summary>
    Public Property companyMaster As Companymaster
    Public Property companyMasterExtDto As CompanyMasterExtDto
    ''' <summary>
    ''' Each entry pairs a State_Code with its State_Name.
    ''' </summary>
    Public Property lstStatesDto As List(Of Lststatesdto)
End Class

''' <summary>
''' All values are strings, including Pincode and the telephone numbers, so leading zeros are kept
''' and reading parses no numbers.
''' </summary>
Public Class Companymaster
    Public Property CompanyCode As String
    Public Property DisplayName As String
    Public Property Company_Flat_Door As String
    Public Property Company_Building As String
    Public Property Company_Road_Street As String
    Public Property Company_Area_Locality As String
    Public Property Company_Town_City As String
    Public Property Company_State As String
    Public Property Pincode As String
    Public Property Company_Email As String
    Public Property CompanyType As String
    Public Property Comapny_PAN As String
    Public Property Company_TANNo As String
    Public Property Responsible_Name As String
    Public Property Responsible_Designation As String
    Public Property Resp_Flat As String
    Public Property Responsible_Building As String
    Public Property Resp_Road As String
    Public Property Responsible_Area_Locality As String
    Public Property Responsible_Town_City As String
    Public Property Responsible_State As String
    Public Property Responsible_Pincode As String
    Public Property Comapny_TelePhone As String
    Public Property Responsible_TelePhone As String
    Public Property ResponsiblePan As String
    Public Property Company_Branch As String
    Public Property ITDPassword As String
End Class

Public Class CompanyMasterExtDto
    Public Property Ministry_Code As String
    Public Property PAO_Code As String
    Public Property DDO_Code As String
    Public Property PAO_RegiNo As String
    Public Property DDO_RegiNo As String
    Public Property Other1 As String
    Public Property MobileNo As String
    Public Property Responsible_Email As String
    Public Property Company_STD As String
    Public Property Responsible_STD As String
    Public Property AIN_No As String
End Class

Public Class Lststatesdto
    Public Property State_Code As String
    Public Property State_Name As String
End Class

''' <summary>
''' The TAN registration login as the service returns it; strUser_Name, str_Password and tan_regno
''' keep the service's own key names.
''' </summary>
Public Class TanRegistrationDto
    Public Property strUser_Name As String
    Public Property str_Password As String
    Public Property tan_regno As String
End Class
