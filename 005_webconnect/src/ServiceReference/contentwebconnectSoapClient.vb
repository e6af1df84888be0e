' Wraps a SOAP content service contract in a client that offers each operation three ways: a
' blocking call, a Begin/End pair, and an event-based ...Async call. The blocking and Begin/End
' members pass straight through to the base class's channel. The ...Async path runs through the
' base InvokeAsync. The public method packs its arguments into an object array. A private OnBegin
' method unpacks them by position and calls the Begin member, and a private OnEnd method calls End
' and wraps the return value in an array. A private On...Completed callback then turns the base
' completion arguments into the operation's public completed event, and the three delegates each
' operation needs are created once per client and cached in fields.
Namespace ServiceReference
    
    ''' <summary>
    ''' Client proxy that keeps no state of its own beyond the cached async delegates; the endpoint,
    ''' binding and channel all live in the ClientBase base class, set up by whichever constructor
    ''' was used. The step-through attribute makes the debugger step over these pass-through members
    ''' instead of into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class contentwebconnectSoapClient
        Inherits System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap)
        Implements webconnect.ServiceReference.contentwebconnectSoap
        
        ''' <summary>
        ''' Delegate that InvokeAsync calls to start a getSearchResults request. It stays Nothing
        ''' until the first getSearchResultsAsync call assigns it, and is then reused for every
        ''' later call on this client.
        ''' </summary>
        Private onBegingetSearchResultsDelegate As BeginOperationDelegate
        
        ''' <summary>
        ''' Delegate that InvokeAsync calls once the request finishes, to collect the DataTable as
        ''' an object array for the completion callback.
        ''' </summary>
        Private onEndgetSearchResultsDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' Callback that InvokeAsync posts through the synchronization context captured when the
        ''' call started, so getSearchResultsCompleted fires on that context, such as a UI thread,
        ''' rather than on whatever thread finished the request.
        ''' </summary>
        Private ongetSearchResultsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This trio and the ones below follow the same lazy pattern as the getSearchResults trio,
        ''' one Begin, End and completed delegate per operation. Each field is assigned only by its
        ''' own operation's ...Async method.
        ''' </summary>
        Private onBegingetlatestResultsDelegate As BeginOperationDelegate
        
        Private onEndgetlatestResultsDelegate As EndOperationDelegate
        
        Private ongetlatestResultsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegates for getDemoModels, which takes no arguments, so its begin delegate never reads
        ''' the argument array.
        ''' </summary>
        Private onBegingetDemoModelsDelegate As BeginOperationDelegate
        
        Private onEndgetDemoModelsDelegate As EndOperationDelegate
        
        Private ongetDemoModelsCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBegingetSearchKeywordsDelegate As BeginOperationDelegate
        
        Private onEndgetSearchKeywordsDelegate As EndOperationDelegate
        
        Private ongetSearchKeywordsCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBegingetSearchManufacturersDelegate As BeginOperationDelegate
        
        Private onEndgetSearchManufacturersDelegate As EndOperationDelegate
        
        Private ongetSearchManufacturersCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegates for getModelNotes; its begin delegate reads a single Guid from the argument
        ''' array.
        ''' </summary>
        Private onBegingetModelNotesDelegate As BeginOperationDelegate
        
        Private onEndgetModelNotesDelegate As EndOperationDelegate
        
        Private ongetModelNotesCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBegingetModelDocumentsDelegate As BeginOperationDelegate
        
        Private onEndgetModelDocumentsDelegate As EndOperationDelegate
        
        Private ongetModelDocumentsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegates for removeTempDocs; its end delegate returns Nothing because the operation has
        ''' no return value.
        ''' </summary>
        Private onBeginremoveTempDocsDelegate As BeginOperationDelegate
        
        Private onEndremoveTempDocsDelegate As EndOperationDelegate
        
        Private onremoveTempDocsCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegates for validateUser, whose end delegate wraps an Object() reply rather than a
        ''' DataTable.
        ''' </summary>
        Private onBeginvalidateUserDelegate As BeginOperationDelegate
        
        Private onEndvalidateUserDelegate As EndOperationDelegate
        
        Private onvalidateUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegates for recordDownload, the second operation with no return value; its completion
        ''' carries only error, cancellation and userState.
        ''' </summary>
        Private onBeginrecordDownloadDelegate As BeginOperationDelegate
        
        Private onEndrecordDownloadDelegate As EndOperationDelegate
        
        Private onrecordDownloadCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegates for createContentReport, whose begin delegate unboxes two Date values.
        ''' </summary>
        Private onBegincreateContentReportDelegate As BeginOperationDelegate
        
        Private onEndcreateContentReportDelegate As EndOperationDelegate
        
        Private oncreateContentReportCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Takes the binding and address from the application configuration's endpoint for this
        ''' contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the endpoint element with this name from configuration, for when more than one
        ''' endpoint is configured for the contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configured endpoint's binding, but the address string replaces the
        ''' configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the address is given as an EndpointAddress object,
        ''' which can also carry identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Skips configuration entirely: both binding and address are supplied in code by the
        ''' caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Raised once per getSearchResultsAsync call, through OngetSearchResultsCompleted.
        ''' Handlers read the result, any error and the userState given to that call from the event
        ''' args.
        ''' </summary>
        Public Event getSearchResultsCompleted As System.EventHandler(Of getSearchResultsCompletedEventArgs)
        
        Public Event getlatestResultsCompleted As System.EventHandler(Of getlatestResultsCompletedEventArgs)
        
        Public Event getDemoModelsCompleted As System.EventHandler(Of getDemoModelsCompletedEventArgs)
        
        Public Event getSearchKeywordsCompleted As System.EventHandler(Of getSearchKeywordsCompletedEventArgs)
        
        Public Event getSearchManufacturersCompleted As System.EventHandler(Of getSearchManufacturersCompletedEventArgs)
        
        Public Event getModelNotesCompleted As System.EventHandler(Of getModelNotesCompletedEventArgs)
        
        Public Event getModelDocumentsCompleted As System.EventHandler(Of getModelDocumentsCompletedEventArgs)
        
        ''' <summary>
        ''' removeTempDocs and recordDownload return nothing, so their events use the plain
        ''' AsyncCompletedEventArgs, which holds only error, cancellation and userState.
        ''' </summary>
        Public Event removeTempDocsCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        ''' <summary>
        ''' The args for this event wrap an object array reply rather than a DataTable;
        ''' OnEndvalidateUser shows how that reply is packed.
        ''' </summary>
        Public Event validateUserCompleted As System.EventHandler(Of validateUserCompletedEventArgs)
        
        Public Event recordDownloadCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event createContentReportCompleted As System.EventHandler(Of createContentReportCompletedEventArgs)
        
        ''' <summary>
        ''' Blocking call: sends the request on the base channel and waits for the DataTable reply.
        ''' All eight values go to the service as given, and nothing is checked or defaulted on this
        ''' side.
        ''' </summary>
        Public Function getSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getSearchResults
            Return MyBase.Channel.getSearchResults(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword)
        End Function
        
        ''' <summary>
        ''' Starts the request and returns at once with an IAsyncResult. The callback runs when the
        ''' reply arrives, and asyncState comes back on that IAsyncResult. Each Begin call must be
        ''' matched by one EndgetSearchResults call with the same IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetSearchResults(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetSearchResults
            Return MyBase.Channel.BegingetSearchResults(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the request started by BegingetSearchResults, if it has not already finished,
        ''' and returns its DataTable. A fault in the reply surfaces here as an exception.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetSearchResults(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetSearchResults
            Return MyBase.Channel.EndgetSearchResults(result)
        End Function
        
        ''' <summary>
        ''' Called by InvokeAsync with the array built in getSearchResultsAsync. Positions are
        ''' fixed: 0 type, 1 dim type, 2 description, 3 manufacturer, 4 keywords, 5 match number, 6
        ''' file extension, 7 plural/singular keyword. Adding or reordering a parameter means
        ''' changing the array and these indexes together, or values land in the wrong argument.
        ''' </summary>
        Private Function OnBegingetSearchResults(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim modelType As String = CType(inValues(0),String)
            Dim modelDimType As String = CType(inValues(1),String)
            Dim modelDescription As String = CType(inValues(2),String)
            Dim modelManufacturer As String = CType(inValues(3),String)
            Dim searchKeywords As String = CType(inValues(4),String)
            ' The Integer was boxed when placed in the array and is unboxed here; for example,
            ' matchNumber 3 goes in as an Object holding 3 at index 5 and comes back as Integer 3.
            Dim matchNumber As Integer = CType(inValues(5),Integer)
            Dim modelFileExtension As String = CType(inValues(6),String)
            Dim pluralSingularKeyword As String = CType(inValues(7),String)
            ' Calls the public Begin member, so the async path and direct Begin/End callers share
            ' the same channel call.
            Return Me.BegingetSearchResults(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' InvokeAsync expects results as an object array. The DataTable becomes element 0, and
        ''' e.Results in the completion callback carries this same array.
        ''' </summary>
        Private Function OnEndgetSearchResults(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetSearchResults(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs on the context captured by InvokeAsync. state is the base class's
        ''' InvokeAsyncCompletedEventArgs: its Results come from OnEndgetSearchResults, and its
        ''' Error holds any exception raised while ending the call.
        ''' </summary>
        Private Sub OngetSearchResultsCompleted(ByVal state As Object)
            ' getSearchResultsCompletedEvent is the hidden backing field VB creates for the event.
            ' It is Nothing when no handler is attached, and in that case the result and any error
            ' are dropped without notice.
            If (Not (Me.getSearchResultsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                ' Repackages the base args into the typed event args, passing Results, Error,
                ' Cancelled and the caller's userState through unchanged.
                RaiseEvent getSearchResultsCompleted(Me, New getSearchResultsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without userState; the completed event then reports Nothing as its UserState.
        ''' </summary>
        Public Overloads Sub getSearchResultsAsync(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String)
            Me.getSearchResultsAsync(modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based entry point: it returns at once, and the outcome arrives only through
        ''' getSearchResultsCompleted. Every concurrent call raises that same event, so a distinct
        ''' userState is what lets a handler tell the calls apart.
        ''' </summary>
        Public Overloads Sub getSearchResultsAsync(ByVal modelType As String, ByVal modelDimType As String, ByVal modelDescription As String, ByVal modelManufacturer As String, ByVal searchKeywords As String, ByVal matchNumber As Integer, ByVal modelFileExtension As String, ByVal pluralSingularKeyword As String, ByVal userState As Object)
            ' Each delegate is built on first use and cached, so later calls reuse the same three
            ' delegate objects rather than allocating new ones each time.
            If (Me.onBegingetSearchResultsDelegate Is Nothing) Then
                Me.onBegingetSearchResultsDelegate = AddressOf Me.OnBegingetSearchResults
            End If
            If (Me.onEndgetSearchResultsDelegate Is Nothing) Then
                Me.onEndgetSearchResultsDelegate = AddressOf Me.OnEndgetSearchResults
            End If
            If (Me.ongetSearchResultsCompletedDelegate Is Nothing) Then
                Me.ongetSearchResultsCompletedDelegate = AddressOf Me.OngetSearchResultsCompleted
            End If
            ' The array order here must match the indexes read in OnBegingetSearchResults;
            ' matchNumber is boxed into slot 5.
            MyBase.InvokeAsync(Me.onBegingetSearchResultsDelegate, New Object() {modelType, modelDimType, modelDescription, modelManufacturer, searchKeywords, matchNumber, modelFileExtension, pluralSingularKeyword}, Me.onEndgetSearchResultsDelegate, Me.ongetSearchResultsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Parameterless query: sends the request on the channel and returns the reply's DataTable.
        ''' </summary>
        Public Function getlatestResults() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getlatestResults
            Return MyBase.Channel.getlatestResults()
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetlatestResults(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetlatestResults
            ' Starts the parameterless request without blocking; pair it with EndgetlatestResults.
            Return MyBase.Channel.BegingetlatestResults(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetlatestResults(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetlatestResults
            Return MyBase.Channel.EndgetlatestResults(result)
        End Function
        
        ''' <summary>
        ''' inValues is Nothing for this operation because getlatestResultsAsync passes Nothing, and
        ''' it is never read here.
        ''' </summary>
        Private Function OnBegingetlatestResults(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetlatestResults(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Same single-element packing as the other DataTable operations; the completion callback
        ''' reads this array as e.Results.
        ''' </summary>
        Private Function OnEndgetlatestResults(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetlatestResults(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' With no handler attached to getlatestResultsCompleted, nothing is raised and the outcome
        ''' is lost.
        ''' </summary>
        Private Sub OngetlatestResultsCompleted(ByVal state As Object)
            If (Not (Me.getlatestResultsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getlatestResultsCompleted(Me, New getlatestResultsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub getlatestResultsAsync()
            Me.getlatestResultsAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is never sent to the service. It only returns to the caller inside the
        ''' completed event args.
        ''' </summary>
        Public Overloads Sub getlatestResultsAsync(ByVal userState As Object)
            If (Me.onBegingetlatestResultsDelegate Is Nothing) Then
                Me.onBegingetlatestResultsDelegate = AddressOf Me.OnBegingetlatestResults
            End If
            If (Me.onEndgetlatestResultsDelegate Is Nothing) Then
                Me.onEndgetlatestResultsDelegate = AddressOf Me.OnEndgetlatestResults
            End If
            If (Me.ongetlatestResultsCompletedDelegate Is Nothing) Then
                Me.ongetlatestResultsCompletedDelegate = AddressOf Me.OngetlatestResultsCompleted
            End If
            ' Nothing stands in for the argument array because the operation has no parameters and
            ' OnBegingetlatestResults ignores it.
            MyBase.InvokeAsync(Me.onBegingetlatestResultsDelegate, Nothing, Me.onEndgetlatestResultsDelegate, Me.ongetlatestResultsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same shape as getlatestResults: no parameters and a DataTable result, with Begin/End and
        ''' event-based variants below.
        ''' </summary>
        Public Function getDemoModels() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getDemoModels
            Return MyBase.Channel.getDemoModels()
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetDemoModels(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetDemoModels
            Return MyBase.Channel.BegingetDemoModels(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetDemoModels(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetDemoModels
            Return MyBase.Channel.EndgetDemoModels(result)
        End Function
        
        ''' <summary>
        ''' Ignores inValues, since getDemoModelsAsync passes Nothing for it.
        ''' </summary>
        Private Function OnBegingetDemoModels(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetDemoModels(callback, asyncState)
        End Function
        
        Private Function OnEndgetDemoModels(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetDemoModels(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises getDemoModelsCompleted only when a handler is attached, with e.Results holding
        ''' the one-element array from OnEndgetDemoModels.
        ''' </summary>
        Private Sub OngetDemoModelsCompleted(ByVal state As Object)
            If (Not (Me.getDemoModelsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getDemoModelsCompleted(Me, New getDemoModelsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub getDemoModelsAsync()
            Me.getDemoModelsAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Only this method assigns the three getDemoModels delegate fields, on its first call.
        ''' </summary>
        Public Overloads Sub getDemoModelsAsync(ByVal userState As Object)
            If (Me.onBegingetDemoModelsDelegate Is Nothing) Then
                Me.onBegingetDemoModelsDelegate = AddressOf Me.OnBegingetDemoModels
            End If
            If (Me.onEndgetDemoModelsDelegate Is Nothing) Then
                Me.onEndgetDemoModelsDelegate = AddressOf Me.OnEndgetDemoModels
            End If
            If (Me.ongetDemoModelsCompletedDelegate Is Nothing) Then
                Me.ongetDemoModelsCompletedDelegate = AddressOf Me.OngetDemoModelsCompleted
            End If
            ' Nothing is passed as the argument array because the operation takes no input.
            MyBase.InvokeAsync(Me.onBegingetDemoModelsDelegate, Nothing, Me.onEndgetDemoModelsDelegate, Me.ongetDemoModelsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Another parameterless DataTable query. Its async members mirror getlatestResults and
        ''' differ only in the channel methods and event they use.
        ''' </summary>
        Public Function getSearchKeywords() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getSearchKeywords
            Return MyBase.Channel.getSearchKeywords()
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetSearchKeywords(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetSearchKeywords
            Return MyBase.Channel.BegingetSearchKeywords(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetSearchKeywords(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetSearchKeywords
            Return MyBase.Channel.EndgetSearchKeywords(result)
        End Function
        
        ''' <summary>
        ''' inValues is unused here; the request carries no arguments.
        ''' </summary>
        Private Function OnBegingetSearchKeywords(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetSearchKeywords(callback, asyncState)
        End Function
        
        Private Function OnEndgetSearchKeywords(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetSearchKeywords(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' A fault from EndgetSearchKeywords reaches handlers as the event's Error, not as an
        ''' exception thrown to the caller of getSearchKeywordsAsync.
        ''' </summary>
        Private Sub OngetSearchKeywordsCompleted(ByVal state As Object)
            If (Not (Me.getSearchKeywordsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getSearchKeywordsCompleted(Me, New getSearchKeywordsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub getSearchKeywordsAsync()
            Me.getSearchKeywordsAsync(Nothing)
        End Sub
        
        Public Overloads Sub getSearchKeywordsAsync(ByVal userState As Object)
            If (Me.onBegingetSearchKeywordsDelegate Is Nothing) Then
                Me.onBegingetSearchKeywordsDelegate = AddressOf Me.OnBegingetSearchKeywords
            End If
            If (Me.onEndgetSearchKeywordsDelegate Is Nothing) Then
                Me.onEndgetSearchKeywordsDelegate = AddressOf Me.OnEndgetSearchKeywords
            End If
            If (Me.ongetSearchKeywordsCompletedDelegate Is Nothing) Then
                Me.ongetSearchKeywordsCompletedDelegate = AddressOf Me.OngetSearchKeywordsCompleted
            End If
            ' Starts the call through the base class with the cached delegates; Nothing stands for
            ' the empty argument list.
            MyBase.InvokeAsync(Me.onBegingetSearchKeywordsDelegate, Nothing, Me.onEndgetSearchKeywordsDelegate, Me.ongetSearchKeywordsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Parameterless DataTable query with the same blocking, Begin/End and event-based forms as
        ''' the other list queries.
        ''' </summary>
        Public Function getSearchManufacturers() As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getSearchManufacturers
            Return MyBase.Channel.getSearchManufacturers()
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetSearchManufacturers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetSearchManufacturers
            Return MyBase.Channel.BegingetSearchManufacturers(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetSearchManufacturers(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetSearchManufacturers
            Return MyBase.Channel.EndgetSearchManufacturers(result)
        End Function
        
        ''' <summary>
        ''' inValues is ignored, because getSearchManufacturersAsync passes Nothing for it.
        ''' </summary>
        Private Function OnBegingetSearchManufacturers(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BegingetSearchManufacturers(callback, asyncState)
        End Function
        
        Private Function OnEndgetSearchManufacturers(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetSearchManufacturers(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Silently does nothing when getSearchManufacturersCompleted has no handler attached.
        ''' </summary>
        Private Sub OngetSearchManufacturersCompleted(ByVal state As Object)
            If (Not (Me.getSearchManufacturersCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getSearchManufacturersCompleted(Me, New getSearchManufacturersCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub getSearchManufacturersAsync()
            Me.getSearchManufacturersAsync(Nothing)
        End Sub
        
        Public Overloads Sub getSearchManufacturersAsync(ByVal userState As Object)
            If (Me.onBegingetSearchManufacturersDelegate Is Nothing) Then
                Me.onBegingetSearchManufacturersDelegate = AddressOf Me.OnBegingetSearchManufacturers
            End If
            If (Me.onEndgetSearchManufacturersDelegate Is Nothing) Then
                Me.onEndgetSearchManufacturersDelegate = AddressOf Me.OnEndgetSearchManufacturers
            End If
            If (Me.ongetSearchManufacturersCompletedDelegate Is Nothing) Then
                Me.ongetSearchManufacturersCompletedDelegate = AddressOf Me.OngetSearchManufacturersCompleted
            End If
            ' Starts the request with no arguments; the result reaches
            ' getSearchManufacturersCompleted through the cached completion callback.
            MyBase.InvokeAsync(Me.onBegingetSearchManufacturersDelegate, Nothing, Me.onEndgetSearchManufacturersDelegate, Me.ongetSearchManufacturersCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Takes the model's Guid and returns its notes table. getModelDocuments takes the same
        ''' Guid type, whereas recordDownload takes its model id as a String.
        ''' </summary>
        Public Function getModelNotes(ByVal modelID As System.Guid) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getModelNotes
            Return MyBase.Channel.getModelNotes(modelID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetModelNotes(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetModelNotes
            Return MyBase.Channel.BegingetModelNotes(modelID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetModelNotes(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetModelNotes
            Return MyBase.Channel.EndgetModelNotes(result)
        End Function
        
        ''' <summary>
        ''' Single argument at index 0. The Guid was boxed when getModelNotesAsync put it in the
        ''' array, and this CType unboxes it.
        ''' </summary>
        Private Function OnBegingetModelNotes(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim modelID As System.Guid = CType(inValues(0),System.Guid)
            Return Me.BegingetModelNotes(modelID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the notes DataTable as element 0 of the results array.
        ''' </summary>
        Private Function OnEndgetModelNotes(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetModelNotes(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Hands e.Results, e.Error, e.Cancelled and e.UserState to getModelNotesCompletedEventArgs
        ''' when a handler is attached.
        ''' </summary>
        Private Sub OngetModelNotesCompleted(ByVal state As Object)
            If (Not (Me.getModelNotesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getModelNotesCompleted(Me, New getModelNotesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without userState: it passes Nothing, so handlers cannot tell this call apart
        ''' from other notes requests by state.
        ''' </summary>
        Public Overloads Sub getModelNotesAsync(ByVal modelID As System.Guid)
            Me.getModelNotesAsync(modelID, Nothing)
        End Sub
        
        Public Overloads Sub getModelNotesAsync(ByVal modelID As System.Guid, ByVal userState As Object)
            If (Me.onBegingetModelNotesDelegate Is Nothing) Then
                Me.onBegingetModelNotesDelegate = AddressOf Me.OnBegingetModelNotes
            End If
            If (Me.onEndgetModelNotesDelegate Is Nothing) Then
                Me.onEndgetModelNotesDelegate = AddressOf Me.OnEndgetModelNotes
            End If
            If (Me.ongetModelNotesCompletedDelegate Is Nothing) Then
                Me.ongetModelNotesCompletedDelegate = AddressOf Me.OngetModelNotesCompleted
            End If
            ' One-element argument array with the Guid at index 0, matching what
            ' OnBegingetModelNotes reads.
            MyBase.InvokeAsync(Me.onBegingetModelNotesDelegate, New Object() {modelID}, Me.onEndgetModelNotesDelegate, Me.ongetModelNotesCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same Guid argument and DataTable result as getModelNotes, but it goes to a separate
        ''' service operation.
        ''' </summary>
        Public Function getModelDocuments(ByVal modelID As System.Guid) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.getModelDocuments
            Return MyBase.Channel.getModelDocuments(modelID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingetModelDocuments(ByVal modelID As System.Guid, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegingetModelDocuments
            Return MyBase.Channel.BegingetModelDocuments(modelID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgetModelDocuments(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndgetModelDocuments
            Return MyBase.Channel.EndgetModelDocuments(result)
        End Function
        
        ''' <summary>
        ''' Mirrors OnBegingetModelNotes: index 0 holds the boxed Guid.
        ''' </summary>
        Private Function OnBegingetModelDocuments(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim modelID As System.Guid = CType(inValues(0),System.Guid)
            Return Me.BegingetModelDocuments(modelID, callback, asyncState)
        End Function
        
        Private Function OnEndgetModelDocuments(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndgetModelDocuments(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises getModelDocumentsCompleted with the typed args only when someone is subscribed.
        ''' </summary>
        Private Sub OngetModelDocumentsCompleted(ByVal state As Object)
            If (Not (Me.getModelDocumentsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent getModelDocumentsCompleted(Me, New getModelDocumentsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub getModelDocumentsAsync(ByVal modelID As System.Guid)
            Me.getModelDocumentsAsync(modelID, Nothing)
        End Sub
        
        Public Overloads Sub getModelDocumentsAsync(ByVal modelID As System.Guid, ByVal userState As Object)
            If (Me.onBegingetModelDocumentsDelegate Is Nothing) Then
                Me.onBegingetModelDocumentsDelegate = AddressOf Me.OnBegingetModelDocuments
            End If
            If (Me.onEndgetModelDocumentsDelegate Is Nothing) Then
                Me.onEndgetModelDocumentsDelegate = AddressOf Me.OnEndgetModelDocuments
            End If
            If (Me.ongetModelDocumentsCompletedDelegate Is Nothing) Then
                Me.ongetModelDocumentsCompletedDelegate = AddressOf Me.OngetModelDocumentsCompleted
            End If
            ' The Guid goes in at index 0; the documents table later comes back through
            ' OnEndgetModelDocuments as element 0 of the results.
            MyBase.InvokeAsync(Me.onBegingetModelDocumentsDelegate, New Object() {modelID}, Me.onEndgetModelDocumentsDelegate, Me.ongetModelDocumentsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Operation with no return value; userName is its only input.
        ''' </summary>
        Public Sub removeTempDocs(ByVal userName As String) Implements webconnect.ServiceReference.contentwebconnectSoap.removeTempDocs
            MyBase.Channel.removeTempDocs(userName)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginremoveTempDocs(ByVal userName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BeginremoveTempDocs
            Return MyBase.Channel.BeginremoveTempDocs(userName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns no value, but it still must be called to complete a BeginremoveTempDocs call and
        ''' to surface any fault.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndremoveTempDocs(ByVal result As System.IAsyncResult) Implements webconnect.ServiceReference.contentwebconnectSoap.EndremoveTempDocs
            MyBase.Channel.EndremoveTempDocs(result)
        End Sub
        
        ''' <summary>
        ''' Reads the single user name string from index 0 of the array built in
        ''' removeTempDocsAsync.
        ''' </summary>
        Private Function OnBeginremoveTempDocs(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim userName As String = CType(inValues(0),String)
            Return Me.BeginremoveTempDocs(userName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' With no return value to pack, this returns Nothing as the results array. The completion
        ''' callback never reads Results for this operation.
        ''' </summary>
        Private Function OnEndremoveTempDocs(ByVal result As System.IAsyncResult) As Object()
            Me.EndremoveTempDocs(result)
            Return Nothing
        End Function
        
        Private Sub OnremoveTempDocsCompleted(ByVal state As Object)
            If (Not (Me.removeTempDocsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                ' Uses the untyped AsyncCompletedEventArgs because there is no result; Error is
                ' the only way a handler learns that the call failed.
                RaiseEvent removeTempDocsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub removeTempDocsAsync(ByVal userName As String)
            Me.removeTempDocsAsync(userName, Nothing)
        End Sub
        
        Public Overloads Sub removeTempDocsAsync(ByVal userName As String, ByVal userState As Object)
            If (Me.onBeginremoveTempDocsDelegate Is Nothing) Then
                Me.onBeginremoveTempDocsDelegate = AddressOf Me.OnBeginremoveTempDocs
            End If
            If (Me.onEndremoveTempDocsDelegate Is Nothing) Then
                Me.onEndremoveTempDocsDelegate = AddressOf Me.OnEndremoveTempDocs
            End If
            If (Me.onremoveTempDocsCompletedDelegate Is Nothing) Then
                Me.onremoveTempDocsCompletedDelegate = AddressOf Me.OnremoveTempDocsCompleted
            End If
            ' Passes a one-element array holding the user name, matching index 0 in
            ' OnBeginremoveTempDocs.
            MyBase.InvokeAsync(Me.onBeginremoveTempDocsDelegate, New Object() {userName}, Me.onEndremoveTempDocsDelegate, Me.onremoveTempDocsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns an Object() array rather than a DataTable. Its length and the meaning of its
        ''' elements come from the service and are not checked here.
        ''' </summary>
        Public Function validateUser(ByVal username As String, ByVal password As String) As Object() Implements webconnect.ServiceReference.contentwebconnectSoap.validateUser
            Return MyBase.Channel.validateUser(username, password)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginvalidateUser(ByVal username As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BeginvalidateUser
            Return MyBase.Channel.BeginvalidateUser(username, password, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndvalidateUser(ByVal result As System.IAsyncResult) As Object() Implements webconnect.ServiceReference.contentwebconnectSoap.EndvalidateUser
            Return MyBase.Channel.EndvalidateUser(result)
        End Function
        
        ''' <summary>
        ''' Two strings read back by position: 0 is the user name and 1 the password.
        ''' </summary>
        Private Function OnBeginvalidateUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim username As String = CType(inValues(0),String)
            Dim password As String = CType(inValues(1),String)
            Return Me.BeginvalidateUser(username, password, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The reply is itself an array and is wrapped once more. If the service returns {a, b},
        ''' the results array is {{a, b}}, one element holding the whole reply, so element 0 gives
        ''' back the full reply rather than just a.
        ''' </summary>
        Private Function OnEndvalidateUser(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As Object = Me.EndvalidateUser(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Forwards the nested results array into validateUserCompletedEventArgs unchanged when a
        ''' handler is attached.
        ''' </summary>
        Private Sub OnvalidateUserCompleted(ByVal state As Object)
            If (Not (Me.validateUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent validateUserCompleted(Me, New validateUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub validateUserAsync(ByVal username As String, ByVal password As String)
            Me.validateUserAsync(username, password, Nothing)
        End Sub
        
        ''' <summary>
        ''' The credentials travel in the argument array that the base class holds until the request
        ''' starts; userState stays separate and is never sent.
        ''' </summary>
        Public Overloads Sub validateUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            If (Me.onBeginvalidateUserDelegate Is Nothing) Then
                Me.onBeginvalidateUserDelegate = AddressOf Me.OnBeginvalidateUser
            End If
            If (Me.onEndvalidateUserDelegate Is Nothing) Then
                Me.onEndvalidateUserDelegate = AddressOf Me.OnEndvalidateUser
            End If
            If (Me.onvalidateUserCompletedDelegate Is Nothing) Then
                Me.onvalidateUserCompletedDelegate = AddressOf Me.OnvalidateUserCompleted
            End If
            ' username goes at index 0 and password at index 1, in the order OnBeginvalidateUser
            ' reads them.
            MyBase.InvokeAsync(Me.onBeginvalidateUserDelegate, New Object() {username, password}, Me.onEndvalidateUserDelegate, Me.onvalidateUserCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' modelId is a String here, unlike the Guid taken by getModelNotes and getModelDocuments,
        ''' so a caller holding a Guid must convert it to text first.
        ''' </summary>
        Public Sub recordDownload(ByVal userName As String, ByVal modelId As String) Implements webconnect.ServiceReference.contentwebconnectSoap.recordDownload
            MyBase.Channel.recordDownload(userName, modelId)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginrecordDownload(ByVal userName As String, ByVal modelId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BeginrecordDownload
            Return MyBase.Channel.BeginrecordDownload(userName, modelId, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndrecordDownload(ByVal result As System.IAsyncResult) Implements webconnect.ServiceReference.contentwebconnectSoap.EndrecordDownload
            MyBase.Channel.EndrecordDownload(result)
        End Sub
        
        ''' <summary>
        ''' Both arguments are Strings, so if the array order in recordDownloadAsync were swapped,
        ''' the casts would still succeed and the user name and model id would be exchanged without
        ''' any error.
        ''' </summary>
        Private Function OnBeginrecordDownload(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim userName As String = CType(inValues(0),String)
            Dim modelId As String = CType(inValues(1),String)
            Return Me.BeginrecordDownload(userName, modelId, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' No return value, so Nothing is returned as the results array, as in OnEndremoveTempDocs.
        ''' </summary>
        Private Function OnEndrecordDownload(ByVal result As System.IAsyncResult) As Object()
            Me.EndrecordDownload(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Reports only Error, Cancelled and UserState; a handler checks Error to learn whether the
        ''' download was recorded.
        ''' </summary>
        Private Sub OnrecordDownloadCompleted(ByVal state As Object)
            If (Not (Me.recordDownloadCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent recordDownloadCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub recordDownloadAsync(ByVal userName As String, ByVal modelId As String)
            Me.recordDownloadAsync(userName, modelId, Nothing)
        End Sub
        
        Public Overloads Sub recordDownloadAsync(ByVal userName As String, ByVal modelId As String, ByVal userState As Object)
            If (Me.onBeginrecordDownloadDelegate Is Nothing) Then
                Me.onBeginrecordDownloadDelegate = AddressOf Me.OnBeginrecordDownload
            End If
            If (Me.onEndrecordDownloadDelegate Is Nothing) Then
                Me.onEndrecordDownloadDelegate = AddressOf Me.OnEndrecordDownload
            End If
            If (Me.onrecordDownloadCompletedDelegate Is Nothing) Then
                Me.onrecordDownloadCompletedDelegate = AddressOf Me.OnrecordDownloadCompleted
            End If
            ' User name at index 0 and model id at index 1, matching the reads in
            ' OnBeginrecordDownload.
            MyBase.InvokeAsync(Me.onBeginrecordDownloadDelegate, New Object() {userName, modelId}, Me.onEndrecordDownloadDelegate, Me.onrecordDownloadCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sends both dates as given; nothing here checks that startDate comes before endDate.
        ''' </summary>
        Public Function createContentReport(ByVal startDate As Date, ByVal endDate As Date) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.createContentReport
            Return MyBase.Channel.createContentReport(startDate, endDate)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegincreateContentReport(ByVal startDate As Date, ByVal endDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements webconnect.ServiceReference.contentwebconnectSoap.BegincreateContentReport
            Return MyBase.Channel.BegincreateContentReport(startDate, endDate, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndcreateContentReport(ByVal result As System.IAsyncResult) As System.Data.DataTable Implements webconnect.ServiceReference.contentwebconnectSoap.EndcreateContentReport
            Return MyBase.Channel.EndcreateContentReport(result)
        End Function
        
        ''' <summary>
        ''' Date is a value type, so both values were boxed into the array and are unboxed here by
        ''' position: 0 is the start and 1 the end.
        ''' </summary>
        Private Function OnBegincreateContentReport(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim startDate As Date = CType(inValues(0),Date)
            Dim endDate As Date = CType(inValues(1),Date)
            Return Me.BegincreateContentReport(startDate, endDate, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the report DataTable as element 0 for createContentReportCompletedEventArgs to
        ''' receive through e.Results.
        ''' </summary>
        Private Function OnEndcreateContentReport(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Data.DataTable = Me.EndcreateContentReport(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' The report and any error reach a handler only if one is subscribed to
        ''' createContentReportCompleted when the call completes.
        ''' </summary>
        Private Sub OncreateContentReportCompleted(ByVal state As Object)
            If (Not (Me.createContentReportCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of webconnect.ServiceReference.contentwebconnectSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent createContentReportCompleted(Me, New createContentReportCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub createContentReportAsync(ByVal startDate As Date, ByVal endDate As Date)
            Me.createContentReportAsync(startDate, endDate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Builds the three report delegates on first use. Like the other ...Async methods, it
        ''' returns before the service replies.
        ''' </summary>
        Public Overloads Sub createContentReportAsync(ByVal startDate As Date, ByVal endDate As Date, ByVal userState As Object)
            If (Me.onBegincreateContentReportDelegate Is Nothing) Then
                Me.onBegincreateContentReportDelegate = AddressOf Me.OnBegincreateContentReport
            End If
            If (Me.onEndcreateContentReportDelegate Is Nothing) Then
                Me.onEndcreateContentReportDelegate = AddressOf Me.OnEndcreateContentReport
            End If
            If (Me.oncreateContentReportCompletedDelegate Is Nothing) Then
                Me.oncreateContentReportCompletedDelegate = AddressOf Me.OncreateContentReportCompleted
            End If
            ' Start date at index 0 and end date at index 1, the order OnBegincreateContentReport
            ' unboxes them in.
            MyBase.InvokeAsync(Me.onBegincreateContentReportDelegate, New Object() {startDate, endDate}, Me.onEndcreateContentReportDelegate, Me.oncreateContentReportCompletedDelegate, userState)
        End Sub
    End Class
    
End Namespace
