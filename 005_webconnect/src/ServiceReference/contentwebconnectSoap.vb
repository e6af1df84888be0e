' Defines the client-side contract for a SOAP service that searches and lists models, fetches
' per-model notes and documents, validates users, records downloads and builds a content report.
' Each operation appears three times: a blocking method and a Begin/End pair for the asynchronous
' pattern, all three sharing one Action so they map to the same message. An async caller calls
' Begin, gets an IAsyncResult and a callback when the reply arrives, then must pass that same
' IAsyncResult to End to get the result or the error. Messages use XmlSerializer, and most
' operations return a DataTable.
Option Strict On
Option Explicit On

Imports System

Namespace ServiceReference
    
    ''' <summary>
    ''' ConfigurationName is the contract name that client endpoint entries in the application
    ''' configuration must use to bind to this interface, and Namespace sets the XML namespace of
    ''' every message element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://modelservice.example/", ConfigurationName:="ServiceReference.contentwebconnectSoap")>  _
    Public Interface contentwebconnectSoap
        
        ''' <summary>
        ''' The seven strings and matchNumber are sent as separate message parts in declaration
        ''' order; SupportFaults makes SOAP faults be read with the same serializer, so a service
        ''' fault reaches the caller as a FaultException.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getSearchResults", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String) As System.Data.DataTable
        
        ''' <summary>
        ''' AsyncPattern ties this method to EndgetSearchResults as one operation; callback and
        ''' asyncState stay local and only the eight filter values are sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getSearchResults", ReplyAction:="*")>  _
        Function BegingetSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' End methods carry no attribute and are paired with their Begin method by name; End
        ''' blocks until the reply has arrived and rethrows any fault or communication error of the
        ''' call.
        ''' </summary>
        Function EndgetSearchResults(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Takes no arguments, so the request holds only the operation element; the returned
        ''' DataTable's columns come from the schema sent with the reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getlatestResults", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getlatestResults() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getlatestResults", ReplyAction:="*")>  _
        Function BegingetlatestResults(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetlatestResults(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getDemoModels", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getDemoModels() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getDemoModels", ReplyAction:="*")>  _
        Function BegingetDemoModels(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetDemoModels(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getSearchKeywords", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getSearchKeywords() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getSearchKeywords", ReplyAction:="*")>  _
        Function BegingetSearchKeywords(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetSearchKeywords(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getSearchManufacturers", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getSearchManufacturers() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getSearchManufacturers", ReplyAction:="*")>  _
        Function BegingetSearchManufacturers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetSearchManufacturers(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' modelID travels as a Guid in its standard text form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getModelNotes", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getModelNotes(ByVal modelID As System.Guid) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getModelNotes", ReplyAction:="*")>  _
        Function BegingetModelNotes(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetModelNotes(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/getModelDocuments", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getModelDocuments(ByVal modelID As System.Guid) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/getModelDocuments", ReplyAction:="*")>  _
        Function BegingetModelDocuments(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgetModelDocuments(ByVal result As System.IAsyncResult) As System.Data.DataTable
        
        ''' <summary>
        ''' Although a Sub, this is still request-reply because IsOneWay is not set: the call
        ''' returns only after the service answers, and faults still reach the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/removeTempDocs", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub removeTempDocs(ByVal userName As String)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/removeTempDocs", ReplyAction:="*")>  _
        Function BeginremoveTempDocs(ByVal userName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' There is no result, but End must still be called to complete the call and observe any
        ''' error it raised.
        ''' </summary>
        Sub EndremoveTempDocs(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' ServiceKnownType for Object() lets the serializer accept the untyped array in the reply;
        ''' the contract does not fix the element types, so callers must check each item's type
        ''' before casting.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/validateUser", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function validateUser(ByVal username As String, ByVal password As String) As Object()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/validateUser", ReplyAction:="*")>  _
        Function BeginvalidateUser(ByVal username As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndvalidateUser(ByVal result As System.IAsyncResult) As Object()
        
        ''' <summary>
        ''' modelId is a String here, while getModelNotes and getModelDocuments take a Guid, so a
        ''' caller holding a Guid must convert it to text first.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/recordDownload", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Sub recordDownload(ByVal userName As String, ByVal modelId As String)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/recordDownload", ReplyAction:="*")>  _
        Function BeginrecordDownload(ByVal userName As String, ByVal modelId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndrecordDownload(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' Both dates are sent as xs:dateTime values; nothing in the contract requires startDate to
        ''' come before endDate.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://modelservice.example/createContentReport", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function createContentReport(ByVal startDate As Date, ByVal endDate As Date) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://modelservice.example/createContentReport", ReplyAction:="*")>  _
        Function BegincreateContentReport(ByVal startDate As Date, ByVal endDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the report only when given the IAsyncResult from the matching
        ''' BegincreateContentReport call.
        ''' </summary>
        Function EndcreateContentReport(ByVal result As System.IAsyncResult) As System.Data.DataTable
    End Interface
    
End Namespace
