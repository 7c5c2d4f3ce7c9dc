' Stand-in for the program's SOAP client of its licence web service (ExcelTestVB.com.lansavia.www, a web
' reference). It always refuses, with no address and no network call: LogTdsDetail answers 0 with no error
' text (its callers take only 1 as licensed, and an error text would send them to their cached answer),
' and CdkeyBlock answers True (blocked).
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace ExcelTestVB.com.lansavia.www

    Public Class AuthHeader
        Inherits SoapHeader
        Public UserName As String
        Public Password As String
    End Class

    Public Class TDSData
        Public CDKey As String
        Public name As String
        Public quarter As Integer
        Public tan As String
        Public tdsreturn As String
        Public year As String
        Public rowcount As Integer
    End Class

    <WebServiceBinding(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>
    Public Class Service1
        Inherits SoapHttpClientProtocol

        Public AuthHeaderValue As AuthHeader

        Public Function LogTdsDetail(data As TDSData, ByRef errorMsg As String) As Integer
            errorMsg = ""
            Return 0
        End Function

        Public Function CdkeyBlock(cdkey As String) As Boolean
            Return True
        End Function
    End Class
End Namespace
