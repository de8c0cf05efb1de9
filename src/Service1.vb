Imports System.Configuration
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace com.bzbdigital.www

    ''' <summary>
    ''' Client of the upload web service (SOAP 1.1, document/literal). Its address is the
    ''' WelsaVan_com_bzbdigital_www_Service1 setting in App.config.
    ''' </summary>
    <WebServiceBinding(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>
    Public Class Service1
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            ' Read from the file: under Mono, System.Web.Services' own configuration hides appSettings
            ' from ConfigurationManager.AppSettings once a client exists.
            Dim oConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Me.Url = oConfig.AppSettings.Settings("WelsaVan_com_bzbdigital_www_Service1").Value
        End Sub

        <SoapDocumentMethod("http://tempuri.org/UploadFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function UploadFile(ByVal user As String, ByVal password As String, ByVal fileName As String, <System.Xml.Serialization.XmlElement(DataType:="base64Binary")> ByVal fileContent() As Byte, ByRef sError As String) As Boolean
            Dim results() As Object = Me.Invoke("UploadFile", New Object() {user, password, fileName, fileContent, sError})
            sError = CType(results(1), String)
            Return CType(results(0), Boolean)
        End Function

    End Class

End Namespace
