' Stand-in for the program's SOAP client of its licence web service (ExcelTestVB.com.lansavia.www, a web
' reference). Its address is the appSettings key "LicenceServiceUrl", by default this machine, where nothing
' answers: every call fails and the caller's own fallback runs.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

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

        Public Sub New()
            Url = If(Global.System.Configuration.ConfigurationManager.AppSettings("LicenceServiceUrl"), "http://127.0.0.1/Service1.asmx")
        End Sub

        <SoapHeader("AuthHeaderValue")>
        <SoapDocumentMethod("http://tempuri.org/LogTdsDetail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/")>
        Public Function LogTdsDetail(data As TDSData, ByRef errorMsg As String) As Integer
            Dim results = Invoke("LogTdsDetail", New Object() {data, errorMsg})
            errorMsg = CStr(results(1))
            Return CInt(results(0))
        End Function

        <SoapHeader("AuthHeaderValue")>
        <SoapDocumentMethod("http://tempuri.org/CdkeyBlock", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/")>
        Public Function CdkeyBlock(cdkey As String) As Boolean
            Return CBool(Invoke("CdkeyBlock", New Object() {cdkey})(0))
        End Function
    End Class
End Namespace
