Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Threading
Imports Microsoft.VisualBasic.PowerPacks
Imports System.IO.Compression
Imports webconnect.ServiceReference


Public Class frmWebConnect

    ''' <summary>
    ''' SOAP client shared by every handler and worker routine for keywords, manufacturers, search
    ''' results, notes, documents and download recording; the workers call it from their own
    ''' threads, and the UI thread calls it directly.
    ''' </summary>
    Dim client As New contentwebconnectSoapClient

    ''' <summary>
    ''' Table the repeater shows. The worker routines and the entry-view handler replace or refill
    ''' it, and DrawItem indexes it by repeater item index, so it must be rebound to DataRepeater1
    ''' whenever a new table object is assigned.
    ''' </summary>
    Dim dtSearch As New DataTable

    Dim userAuthenticated As Boolean

    ''' <summary>
    ''' Base web address read once from settings; image, model, document and price list addresses
    ''' are built by appending relative names to it with no separator added, for example siteAddress
    ''' followed directly by "Documents/".
    ''' </summary>
    Dim siteAddress As String = My.Settings.Item("SiteAddress").ToString

    ''' <summary>
    ''' Captured once at construction and used as the folder for the import XML, downloaded models,
    ''' cached images and the temporary package and extraction folders.
    ''' </summary>
    Dim exeWorkingDir As String = System.Environment.CurrentDirectory

    Dim cmdArgs As String()

    ''' <summary>
    ''' File name taken from the -xml= argument, written relative to exeWorkingDir by the download
    ''' routine, by the package installer and by FormClosed.
    ''' </summary>
    Dim xmlFileName As String

    Dim tempFile As String

    Dim downLoadList As New ArrayList

    ''' <summary>
    ''' Download basket, one row per model with ModelID as primary key; its schema is built on the
    ''' first add, and lstDownLoadList mirrors it item for item with Tag holding the ModelID.
    ''' </summary>
    Dim dtDownload As New DataTable

    ''' <summary>
    ''' Snapshot of the search results taken before a single download entry is shown, so btnBack can
    ''' restore them.
    ''' </summary>
    Dim dtTemp As New DataTable

    ''' <summary>
    ''' Search criteria fields; btnSearch_Click resets and fills them on the UI thread, and
    ''' getSearchResults reads them on BackgroundWorker1's thread.
    ''' </summary>
    Dim searchModelType As String = String.Empty

    Dim searchModelDimType As String = String.Empty

    Dim searchModelDescription As String = String.Empty

    Dim searchModelManufacturer As String = String.Empty

    Dim searchKeywords As String = String.Empty

    Dim searchMatchNumber As Integer = 0

    Dim searchModelFileExtension As String = String.Empty

    Dim searchpluralSingularKeyword As String = String.Empty

    Dim searchResultsCount As Integer

    ''' <summary>
    ''' Counts "Go To Model Entry" views since the last search or Back; copyToTempTable saves the
    ''' results only when it equals 1, so later views do not overwrite the saved search results with
    ''' a one-row table.
    ''' </summary>
    Dim downLoadSearch As Integer = 0

    ''' <summary>
    ''' Result label of the last search, restored when Back leaves the single-entry view.
    ''' </summary>
    Dim cachedSearchLabel As String

    ''' <summary>
    ''' Re-entry guard for the search handler, needed because its DoEvents loop lets another click
    ''' or Enter keypress call it again while a search is running.
    ''' </summary>
    Dim searchClicked As Boolean

    ''' <summary>
    ''' Set once an install or download pass has finished; FormClosed writes the "aborted" import
    ''' file only while this is still False.
    ''' </summary>
    Dim downLoadTrue As Boolean

    Dim hasCmdParams As Boolean

    ''' <summary>
    ''' True when any argument starts with "-metric"; btntsAdd_Click uses it to refuse content of
    ''' the other unit system.
    ''' </summary>
    Dim isMetric As Boolean

    ''' <summary>
    ''' When True, the worker routines save thumbnails under WebconnectImages and DrawItem prefers
    ''' those local copies over the web address.
    ''' </summary>
    Dim cacheImages As Boolean = True

    ''' <summary>
    ''' Selects the branch taken by DownloadWebContent; InstallPackage is the only value that works
    ''' without items in the download list.
    ''' </summary>
    Public Enum ContentOperation
        DownloadContent = 0
        CreatePackage = 1
        InstallPackage = 2
    End Enum

    ''' <summary>
    ''' Startup: checks the arguments, fills the manufacturer and keyword controls from the service,
    ''' then shows the latest content. Any exception from the service calls leaves the search and
    ''' download controls disabled.
    ''' </summary>
    Private Sub frmWebConnect_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Disable User Information
        Me.lblUserInfo.Visible = False
        Me.ProgressBar1.Visible = False

        'Deal with incoming command line arguments
        cmdArgs = System.Environment.GetCommandLineArgs

        ' The first element of GetCommandLineArgs is the program path, so a length above 1 means
        ' at least one real argument was given.
        If cmdArgs.Length > 1 Then


            'If the command line arguments include the XML File
            If cmdArgs.FirstOrDefault(Function(x As String) x.StartsWith("-xml=")) IsNot Nothing Then

                ' Takes the first argument that begins with -xml= and removes the prefix, for
                ' example "-xml=import.xml" becomes "import.xml".
                xmlFileName = cmdArgs.First(Function(x As String) x.StartsWith("-xml=")).Replace("-xml=", "")
                hasCmdParams = True

            Else

                ' Set before Close so FormClosed, which runs from this call, does not write an
                ' aborted file for a run whose arguments were rejected.
                hasCmdParams = False

                MessageBox.Show("Incorrect Parameters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Me.Close()

                ' Close does not end this handler, so Exit Sub stops the service calls below from
                ' running on a closing form.
                Exit Sub

            End If

            ' StartsWith is used, so any argument beginning with "-metric" turns on metric mode.
            If cmdArgs.FirstOrDefault(Function(x As String) x.StartsWith("-metric")) IsNot Nothing Then

                isMetric = True

            Else

                isMetric = False

            End If

        Else

            MessageBox.Show("Missing Parameters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Me.Close()

            Exit Sub

        End If

        Dim dtKeywords As New DataTable

        Dim acsKeywords As New AutoCompleteStringCollection

        Dim toolTipSearch As New ToolTip

        Dim dtMans As New DataTable

        Try

            toolTipSearch.SetToolTip(btnSearch, "Click to Search for Models")

            dtKeywords = client.getSearchKeywords

            dtMans = client.getSearchManufacturers

            ' Adds an "<Any>" row with a null ID at index 0 so the combo shows it first;
            ' btnSearch_Click turns that text into an empty manufacturer filter.
            Dim man As DataRow = dtMans.NewRow

            man.Item("ManufacturerName") = "<Any>"

            man.Item("ManufacturerID") = DBNull.Value

            dtMans.Rows.InsertAt(man, 0)

            Me.cmbManufacturer.DataSource = dtMans

            Me.cmbManufacturer.DisplayMember = "ManufacturerName"

            For i As Integer = 0 To dtKeywords.Rows.Count - 1

                acsKeywords.Add(dtKeywords.Rows(i).Item("keyword").ToString)

            Next

            Me.txtKeywords.AutoCompleteCustomSource = acsKeywords

            Me.txtKeywords.Text = String.Empty

            lblResultsInfo.Text = String.Empty

            Me.lstDownLoadList.Columns.Add("Download List").Width = 300

            ' The repeater stays hidden while the worker fills dtSearch and is shown again after
            ' being rebound below.
            Me.DataRepeater1.Visible = False

            ' The query runs on BackgroundWorker4, but this loop blocks Load until it ends while
            ' still pumping messages, so results exist before the form is used and the window
            ' keeps painting.
            BackgroundWorker4.RunWorkerAsync()

            While BackgroundWorker4.IsBusy

                Application.DoEvents()

            End While

            ' getLatestResults assigns a new table object to dtSearch, so the repeater has to be
            ' rebound to see it.
            Me.DataRepeater1.DataSource = dtSearch

            searchResultsCount = dtSearch.Rows.Count

            Me.DataRepeater1.Visible = True

            lblResultsInfo.Text = "Displaying Latest Available Content"

        Catch ex As Exception

            Me.btnSearch.Enabled = False

            Me.btnDownload.Enabled = False

            Me.btnCreatePackage.Enabled = False

            Me.cmbManufacturer.Enabled = False

            Me.txtKeywords.Enabled = False

            Me.DataRepeater1.Enabled = False

            Me.rdbAll.Enabled = False

            Me.rdbLevel1.Enabled = False

            Me.rdbLevel2.Enabled = False

            Me.rdbLevel3.Enabled = False

            Me.lblResultsInfo.Text = "Content download features require an active internet connection"

        End Try

    End Sub

    Private Sub frmWebConnect_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

    End Sub

    ''' <summary>
    ''' If the form closes before any download or install finished and an -xml argument was given,
    ''' the import file is overwritten with a single object, id Download1 and status aborted, so the
    ''' caller can see that nothing was imported.
    ''' </summary>
    Private Sub frmWebConnect_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        If downLoadTrue = False And hasCmdParams Then

            Dim writer As New XmlTextWriter(exeWorkingDir & "\" & xmlFileName, System.Text.Encoding.UTF8)

            writer.Formatting = Formatting.Indented

            writer.WriteStartDocument()

            writer.WriteStartElement("import")

            writer.WriteStartElement("object")

            writer.WriteAttributeString("id", "Download1")

            writer.WriteAttributeString("status", "aborted")

            writer.WriteEndElement()

            writer.WriteEndElement()

            writer.WriteEndDocument()

            writer.Close()

        End If

    End Sub

    ''' <summary>
    ''' Runs on BackgroundWorker1: fetches results for the current criteria into dtSearch, then
    ''' caches each result's thumbnail. Any exception ends the routine silently; if the service call
    ''' itself fails, dtSearch keeps its previous table.
    ''' </summary>
    Sub getSearchResults()

        Dim imagesDirectory As String = exeWorkingDir & "/" & "WebconnectImages" & "/"

        Dim imageClient As New System.Net.WebClient

        Try

            ' The eight search fields are passed in this order; unset fields are empty strings and
            ' searchMatchNumber is 0.
            dtSearch = client.getSearchResults(searchModelType, searchModelDimType, searchModelDescription, searchModelManufacturer, searchKeywords, searchMatchNumber, searchModelFileExtension, searchpluralSingularKeyword)

            If cacheImages Then

                If Not Directory.Exists(imagesDirectory) Then

                    System.IO.Directory.CreateDirectory(imagesDirectory)

                End If

                For i As Integer = 0 To dtSearch.Rows.Count - 1

                    Dim imageLocation As String = siteAddress & dtSearch.Rows(i).Item("ModelImageFileName").ToString

                    ' The substring starts at the last "/", so it keeps the slash: an image name
                    ' ending "Images/a.png" gives "/a.png", which is appended to a folder ending
                    ' in "/". DrawItem builds the same name to find the cached copy.
                    Dim fileNamePathString As String = imageLocation.Substring(imageLocation.LastIndexOf("/"))

                    Dim imageLocationuri As New Uri(imageLocation)

                    ' The name is checked against the cache folder, and a file already cached
                    ' under that name is reused, so each image name is fetched once and later
                    ' changes on the site are not picked up.
                    If IsWithinFolder(imagesDirectory, fileNamePathString) AndAlso Not System.IO.File.Exists(imagesDirectory & fileNamePathString) Then

                        imageClient.DownloadFile(imageLocationuri, imagesDirectory & fileNamePathString)

                    End If

                Next

            End If

        Catch ex As Exception

        End Try

        ' Placed after the Try so the web client is disposed even when the loop ended on a
        ' swallowed exception.
        imageClient.Dispose()

    End Sub

    ''' <summary>
    ''' Same flow as getSearchResults, but the service returns its latest content with no criteria;
    ''' Load runs it on BackgroundWorker4 to fill the first view.
    ''' </summary>
    Sub getLatestResults()

        Dim imagesDirectory As String = exeWorkingDir & "/" & "WebconnectImages" & "/"

        Dim imageClient As New System.Net.WebClient


        Try

            dtSearch = client.getlatestResults


            If cacheImages Then

                If Not Directory.Exists(imagesDirectory) Then

                    System.IO.Directory.CreateDirectory(imagesDirectory)

                End If

                For i As Integer = 0 To dtSearch.Rows.Count - 1

                    Dim imageLocation As String = siteAddress & dtSearch.Rows(i).Item("ModelImageFileName").ToString

                    Dim fileNamePathString As String = imageLocation.Substring(imageLocation.LastIndexOf("/"))

                    Dim imageLocationuri As New Uri(imageLocation)

                    If IsWithinFolder(imagesDirectory, fileNamePathString) AndAlso Not System.IO.File.Exists(imagesDirectory & fileNamePathString) Then

                        imageClient.DownloadFile(imageLocationuri, imagesDirectory & fileNamePathString)

                    End If

                Next

            End If

        Catch ex As Exception

        End Try

        imageClient.Dispose()


    End Sub

    ''' <summary>
    ''' Same caching flow as getSearchResults, filling dtSearch from the service's demo model list;
    ''' it is run by BackgroundWorker5.
    ''' </summary>
    Sub getDemoContent()

        Dim imagesDirectory As String = exeWorkingDir & "/" & "WebconnectImages" & "/"

        Dim imageClient As New WebClient

        Try

            dtSearch = client.getDemoModels

            If cacheImages Then

                If Not Directory.Exists(imagesDirectory) Then

                    Directory.CreateDirectory(imagesDirectory)

                End If

                For i As Integer = 0 To dtSearch.Rows.Count - 1

                    Dim imageLocation As String = siteAddress & dtSearch.Rows(i).Item("ModelImageFileName").ToString

                    Dim fileNamePathString As String = imageLocation.Substring(imageLocation.LastIndexOf("/"))

                    Dim imageLocationuri As New Uri(imageLocation)

                    If IsWithinFolder(imagesDirectory, fileNamePathString) AndAlso Not File.Exists(imagesDirectory & fileNamePathString) Then

                        imageClient.DownloadFile(imageLocationuri, imagesDirectory & fileNamePathString)

                    End If

                Next

            End If


        Catch ex As Exception

        End Try

        imageClient.Dispose()

    End Sub

    'Temp Search Function

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        getSearchResults()

    End Sub

    'Initial Default Search Background Process

    Private Sub BackgroundWorker4_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker4.DoWork

        getLatestResults()

    End Sub

    'Default Content Download Background Process

    Private Sub BackgroundWorker5_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker5.DoWork

        getDemoContent()

    End Sub

    'Controls Simple Search Button
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click

        ' Because of the DoEvents loop below, a second click or Enter keypress during a search
        ' returns here without doing anything.
        If Not searchClicked Then

            searchClicked = True

            lblUserInfo.Visible = True

            ProgressBar1.Visible = True

            ' Every criterion is cleared first so nothing from the previous search carries over
            ' into the fields that are not set again below.
            searchModelType = String.Empty

            searchModelDimType = String.Empty

            searchModelDescription = String.Empty

            searchModelManufacturer = String.Empty

            searchKeywords = String.Empty

            searchMatchNumber = 0

            searchModelFileExtension = String.Empty

            searchpluralSingularKeyword = String.Empty

            btnBack.Visible = False

            ' A new search leaves any single-entry view, so the view counter is reset and Back is
            ' hidden.
            downLoadSearch = 0

            ' The combo normally shows "<Any>", which is not empty, so an empty keyword box still
            ' passes this check and searches by level and units alone.
            If txtKeywords.Text = String.Empty And cmbManufacturer.Text = String.Empty Then

                txtKeywords.Focus()

                MessageBox.Show("Please Enter Search Criteria", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

                searchClicked = False

                lblUserInfo.Visible = False

                ProgressBar1.Visible = False

                Exit Sub

            End If

            lblResultsInfo.Text = String.Empty

            ' The level radio buttons map to "Level1" to "Level3"; any other choice, such as
            ' rdbAll, leaves the level filter empty.
            If Me.rdbLevel1.Checked = True Then

                searchModelType = "Level1"

            ElseIf Me.rdbLevel2.Checked = True Then

                searchModelType = "Level2"

            ElseIf Me.rdbLevel3.Checked = True Then

                searchModelType = "Level3"

            Else

                searchModelType = String.Empty

            End If

            ' When neither units button is checked, searchModelDimType stays empty from the reset
            ' above.
            If Me.rbUnitsMetric.Checked = True Then

                searchModelDimType = "Metric"

            ElseIf Me.rbUnitsImperial.Checked = True Then

                searchModelDimType = "Imperial"

            End If

            If cmbManufacturer.Text.Equals("<Any>") Then

                searchModelManufacturer = String.Empty

            Else

                searchModelManufacturer = cmbManufacturer.Text.Trim

            End If

            ' Keywords are comma separated; ", " is reduced to "," and the term count becomes the
            ' match number. For example "door, window,frame" becomes "door,window,frame" with
            ' searchMatchNumber 3, while "door" gives 1.
            If Not txtKeywords.Text.Equals(String.Empty) Then

                searchKeywords = txtKeywords.Text.Trim

                If searchKeywords.Contains(",") Then

                    searchKeywords = searchKeywords.Replace(", ", ",")

                    searchMatchNumber = searchKeywords.Split(",").Length

                Else

                    searchMatchNumber = 1

                End If

            End If

            ' Builds the other number form of the untrimmed text: "doors" becomes "door" and
            ' "door" becomes "doors". The two branches are complements, so exactly one runs, and
            ' empty text gives "s".
            If txtKeywords.Text.ToLower.EndsWith("s") Then

                searchpluralSingularKeyword = txtKeywords.Text.Remove(txtKeywords.Text.Length - 1)

            ElseIf Not txtKeywords.Text.ToLower.EndsWith("s") Then

                searchpluralSingularKeyword = txtKeywords.Text & "s"

            End If

            ' The description filter reuses the keyword string, so the service gets the same text
            ' for both fields.
            searchModelDescription = searchKeywords

            Me.DataRepeater1.Visible = False

            ' Same pattern as Load: the query runs on BackgroundWorker1 while this loop pumps
            ' messages, which is why searchClicked guards re-entry.
            BackgroundWorker1.RunWorkerAsync()

            While BackgroundWorker1.IsBusy

                Application.DoEvents()

            End While

            ' Rebinding is needed because getSearchResults assigned a new table object to
            ' dtSearch.
            Me.DataRepeater1.DataSource = dtSearch

            searchResultsCount = dtSearch.Rows.Count

            Me.DataRepeater1.Visible = True

            If searchResultsCount = 0 Then

                cachedSearchLabel = "Your search returned 0 results"

                MessageBox.Show("Your Search Returned no Results", "Information", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            ElseIf searchResultsCount = 1 Then

                cachedSearchLabel = "Your search returned 1 result"

            Else

                cachedSearchLabel = "Your search returned " & searchResultsCount & " results"

            End If

            lblResultsInfo.Text = cachedSearchLabel

            ' Clearing the guard last allows the next search only after the results are bound and
            ' labelled.
            searchClicked = False

            lblUserInfo.Visible = False

            ProgressBar1.Visible = False

        End If

    End Sub

    'Control that draws each item in the data repeater

    Private Sub DataRepeater1_DrawItem(sender As Object, e As DataRepeaterItemEventArgs) Handles DataRepeater1.DrawItem

        ' Fills one repeater item from the dtSearch row with the same index, so dtSearch must be
        ' the repeater's current data source. The thumbnail is then sized from the row and centred
        ' in a 90 by 90 area.
        Dim myImagePoint As New Point

        Dim currentItemIndex As Integer = e.DataRepeaterItem.ItemIndex

        Dim imageLocationString As String = dtSearch.Rows(currentItemIndex).Item("ModelImageFileName").ToString

        ' Rebuilds the cache path exactly as the worker routines saved it, including the leading
        ' slash kept by Substring, so File.Exists finds the cached image.
        Dim fileNamePathString As String = exeWorkingDir & "/" & "WebconnectImages" & "/" & imageLocationString.Substring(imageLocationString.LastIndexOf("/"))

        Dim pic As PictureBox = e.DataRepeaterItem.Controls("PictureBox1")

        ' Child controls are looked up by name, so these strings must match the control names in
        ' the repeater's item template.
        e.DataRepeaterItem.Controls.Item("lblModelID").Text = dtSearch.Rows(currentItemIndex).Item("ModelID").ToString

        e.DataRepeaterItem.Controls.Item("lblModelDescription").Text = dtSearch.Rows(currentItemIndex).Item("ModelDescription").ToString

        e.DataRepeaterItem.Controls.Item("lblManufacturerInfo").Text = dtSearch.Rows(currentItemIndex).Item("ManufacturerName").ToString

        e.DataRepeaterItem.Controls.Item("lblUpdatedInfo").Text = dtSearch.Rows(currentItemIndex).Item("ModelUpdated").ToString

        e.DataRepeaterItem.Controls.Item("lblModelTypeInfo").Text = dtSearch.Rows(currentItemIndex).Item("ModelTypeDescription").ToString

        e.DataRepeaterItem.Controls.Item("lblUnitsInfo").Text = dtSearch.Rows(currentItemIndex).Item("ModelDimensionTypeName").ToString

        e.DataRepeaterItem.Controls.Item("lblNoOfItemsInfo").Text = dtSearch.Rows(currentItemIndex).Item("ModelNoItems").ToString

        ' A missing cached file, for example after a failed download, falls back to loading the
        ' image straight from the site.
        If cacheImages Then

            If Not File.Exists(fileNamePathString) Then

                pic.ImageLocation = siteAddress & dtSearch.Rows(currentItemIndex).Item("ModelImageFileName").ToString

            Else

                pic.ImageLocation = fileNamePathString

            End If

        Else

            pic.ImageLocation = siteAddress & dtSearch.Rows(currentItemIndex).Item("ModelImageFileName").ToString

        End If

        pic.Width = dtSearch.Rows(currentItemIndex).Item("imgWidth")

        pic.Height = dtSearch.Rows(currentItemIndex).Item("imgHeight")

        ' Centres the picture in a 90-pixel box whose corner is at (439, 13): a 60 by 90 image
        ' gives X = (90 - 60) / 2 + 439 = 454 and Y = 0 + 13 = 13.
        myImagePoint.X = ((90 - pic.Width) / 2) + 439

        myImagePoint.Y = ((90 - pic.Height) / 2) + 13

        pic.Location = myImagePoint


    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click

        DownloadWebContent(ContentOperation.DownloadContent)

    End Sub

    Private Sub btnCreatePackage_Click(sender As Object, e As EventArgs) Handles btnCreatePackage.Click

        DownloadWebContent(ContentOperation.CreatePackage)

    End Sub

    Private Sub btnInstallPackage_Click(sender As Object, e As EventArgs) Handles btnInstallPackage.Click

        DownloadWebContent(ContentOperation.InstallPackage)

    End Sub

    Sub removeTempDocs()

        client.removeTempDocs(tempFile)

    End Sub

    ''' <summary>
    ''' No selection cancels the menu; "Go To Model Entry" is enabled only for exactly one selected
    ''' item, since the view shows one row.
    ''' </summary>
    Private Sub contextMenuDownload_Opening(sender As Object, e As CancelEventArgs) Handles contextMenuDownload.Opening

        If Me.lstDownLoadList.SelectedItems.Count < 1 Then

            e.Cancel = True

        ElseIf Me.lstDownLoadList.SelectedItems.Count > 1 Then

            Me.contextMenuDownload.Items("GoToModelEntryToolStripMenuItem").Enabled = False

        Else

            Me.contextMenuDownload.Items("GoToModelEntryToolStripMenuItem").Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Shows the selected download entry alone in the repeater, first saving the current results to
    ''' dtTemp so Back can restore them.
    ''' </summary>
    Private Sub GoToModelEntryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GoToModelEntryToolStripMenuItem.Click

        Dim itemID As String

        Dim itemValue As String = String.Empty

        Dim toolTipBack As New ToolTip

        toolTipBack.SetToolTip(btnBack, "Click to go Back to Search Results")

        'Make the back button visible

        btnBack.Visible = True

        'Increment for each process

        downLoadSearch += 1

        For Each lItem As ListViewItem In lstDownLoadList.SelectedItems

            itemID = lItem.Tag

            itemValue = lItem.Text

            Dim dr As DataRow

            ' Rows.Find works because btntsAdd_Click made ModelID the primary key of dtDownload,
            ' and each list item's Tag holds that ID.
            dr = dtDownload.Rows.Find(itemID)

            copyToTempTable()

            ' dtSearch is emptied and reused rather than replaced, and ImportRow copies only
            ' columns whose names match, so columns dtDownload lacks, such as ModelNoItems, show
            ' as empty labels.
            dtSearch.Rows.Clear()

            dtSearch.ImportRow(dr)

        Next

        Me.DataRepeater1.DataSource = dtSearch

        lblResultsInfo.Text = "Viewing Download Entry: " & itemValue

    End Sub

    ''' <summary>
    ''' Deletes the selected rows from dtDownload, then rebuilds the whole list from the rows that
    ''' remain so list and table stay in step.
    ''' </summary>
    Private Sub DeleteEntryFromListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteEntryFromListToolStripMenuItem.Click

        Dim itemID As String

        Dim eachRow As DataRow

        Dim lvitem As ListViewItem

        For Each lItem As ListViewItem In lstDownLoadList.SelectedItems

            itemID = lItem.Tag

            eachRow = dtDownload.Rows.Find(itemID)

            ' Rows added with Rows.Add and never accepted are in the Added state, so Delete takes
            ' them out of the collection at once and the rebuild loop sees only the remaining
            ' rows.
            eachRow.Delete()

        Next

        Me.lstDownLoadList.Items.Clear()

        For i As Integer = 0 To dtDownload.Rows.Count - 1

            lvitem = New ListViewItem
            Dim myItemDescriptionString As String = dtDownload.Rows(i).Item("ModelDescription").ToString
            Dim myItemIDString As String = dtDownload.Rows(i).Item("ModelID").ToString

            lvitem.Text = myItemDescriptionString
            lvitem.Tag = myItemIDString

            Me.lstDownLoadList.Items.Add(lvitem)

        Next

    End Sub

    ''' <summary>
    ''' Copies the current repeater item into the download basket. It refuses content whose units
    ''' differ from the configuration and refuses a ModelID already in the list.
    ''' </summary>
    Private Sub btntsAdd_Click(sender As Object, e As EventArgs) Handles btntsAdd.Click

        Dim modelDim As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDimensionTypeName").ToString

        ' Only the exact names "imperial" and "metric", in any case, are refused; any other
        ' dimension type name passes in both modes.
        If isMetric And modelDim.ToLower = "imperial" Then

            MessageBox.Show("Download Imperial Content to Metric Configuration", "Invalid Operation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        ElseIf Not isMetric And modelDim.ToLower = "metric" Then

            MessageBox.Show("Download Metric Content to Imperial Configuration", "Invalid Operation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End If

        Dim ModelID As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelID").ToString

        Dim ModelDescription As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDescription").ToString

        Dim ModelOriginalFileName As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelOriginalFileName").ToString

        Dim ManufacturerName As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ManufacturerName").ToString

        Dim DateSubmitted As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("DateSubmitted").ToString

        Dim ModelUpdated As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelUpdated").ToString

        Dim ModelTypeDescription As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelTypeDescription").ToString

        Dim ModelType As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelType").ToString

        Dim ModelRevisionNumber As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelRevisionNumber").ToString

        Dim Username As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("Username").ToString

        Dim FileSize As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("FileSize").ToString

        Dim ModelImageFileName As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelImageFileName").ToString

        Dim ModelImageOriginalFileName As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelImageOriginalFileName").ToString

        Dim imgWidth As Integer = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("imgWidth")

        Dim imgHeight As Integer = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("imgHeight")

        Dim ModelFileName As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelFileName").ToString

        Dim ModelDocsList As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDocs").ToString

        Dim ModelDefaultPath As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDefaultPath").ToString

        Dim parentRow As DataRow

        Dim lvitem As New ListViewItem

        ' The schema is built only on the first add; Rows.Clear after a package keeps the columns,
        ' so this runs once per form.
        If dtDownload.Columns.Count = 0 Then

            Dim col1 As DataColumn = New DataColumn("ModelID")

            col1.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col1)

            Dim col2 As DataColumn = New DataColumn("ModelDescription")

            col2.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col2)

            Dim col3 As DataColumn = New DataColumn("ModelOriginalFileName")

            col3.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col3)

            Dim col4 As DataColumn = New DataColumn("ManufacturerName")

            col4.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col4)

            Dim col5 As DataColumn = New DataColumn("DateSubmitted")

            col5.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col5)

            Dim col6 As DataColumn = New DataColumn("ModelUpdated")

            col6.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col6)

            Dim col7 As DataColumn = New DataColumn("ModelTypeDescription")

            col7.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col7)

            Dim col8 As DataColumn = New DataColumn("ModelType")

            col8.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col8)

            Dim col9 As DataColumn = New DataColumn("ModelRevisionNumber")

            col9.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col9)

            Dim col10 As DataColumn = New DataColumn("Username")

            col10.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col10)

            Dim col11 As DataColumn = New DataColumn("FileSize")

            col11.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col11)

            Dim col12 As DataColumn = New DataColumn("ModelImageFileName")

            col12.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col12)

            Dim col13 As DataColumn = New DataColumn("ModelImageOriginalFileName")

            col13.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col13)

            Dim col14 As DataColumn = New DataColumn("imgWidth")

            col14.DataType = Type.GetType("System.Int32")

            dtDownload.Columns.Add(col14)

            Dim col15 As DataColumn = New DataColumn("imgHeight")

            col15.DataType = Type.GetType("System.Int32")

            dtDownload.Columns.Add(col15)

            Dim col16 As DataColumn = New DataColumn("ModelFileName")

            col16.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col16)

            Dim col17 As DataColumn = New DataColumn("ModelDocs")

            col17.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col17)

            Dim col18 As DataColumn = New DataColumn("ModelDefaultPath")

            col18.DataType = System.Type.GetType("System.String")

            dtDownload.Columns.Add(col18)

            ' The single-column primary key on ModelID is what lets Rows.Find look rows up by a
            ' list item's Tag, and Rows.Add would throw on a repeated ID.
            Dim pk(0) As DataColumn

            pk(0) = col1

            dtDownload.PrimaryKey = pk

        End If


        ' Duplicates are caught here by comparing list Tags with the ModelID, before the row add
        ' below could fail on the primary key.
        If Me.lstDownLoadList.Items.Count > 0 Then

            For Each lItem As ListViewItem In Me.lstDownLoadList.Items

                If lItem.Tag = ModelID Then

                    MessageBox.Show("The Content Entry is Already in the List", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Exit Sub

                End If

            Next

        End If

        ' The list item is added before the table row; both always get the same ModelID, which is
        ' how delete, view and download find each other's entries.
        lvitem.Tag = ModelID

        lvitem.Text = ModelDescription

        Me.lstDownLoadList.Items.Add(lvitem)

        parentRow = dtDownload.NewRow()

        parentRow("ModelID") = ModelID
        parentRow("ModelDescription") = ModelDescription
        parentRow("ModelOriginalFileName") = ModelOriginalFileName
        parentRow("ManufacturerName") = ManufacturerName
        parentRow("DateSubmitted") = DateSubmitted
        parentRow("ModelUpdated") = ModelUpdated
        parentRow("ModelTypeDescription") = ModelTypeDescription
        parentRow("ModelType") = ModelType
        parentRow("ModelRevisionNumber") = ModelRevisionNumber

        parentRow("Username") = Username
        parentRow("FileSize") = FileSize
        parentRow("ModelImageFileName") = ModelImageFileName
        parentRow("ModelImageOriginalFileName") = ModelImageOriginalFileName
        parentRow("imgWidth") = imgWidth
        parentRow("imgHeight") = imgHeight
        parentRow("ModelFileName") = ModelFileName
        parentRow("ModelDocs") = ModelDocsList
        parentRow("ModelDefaultPath") = ModelDefaultPath

        dtDownload.Rows.Add(parentRow)

    End Sub

    ''' <summary>
    ''' Builds an HTML page from the model's notes plus the documents table from modelDocs and shows
    ''' it in a modal frmModelNotes window. If the ModelID is not a GUID, the Guid constructor
    ''' throws.
    ''' </summary>
    Private Sub btntsViewNotes_Click(sender As Object, e As EventArgs) Handles btntsViewNotes.Click

        Dim modelid As New Guid(dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelID").ToString)

        Dim dt As New DataTable

        Dim showNotes As String = String.Empty

        Dim tempNotes As String = String.Empty

        Dim notesPage As String = String.Empty

        Dim viewDocuments As String = String.Empty

        Dim modelTitle As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDescription").ToString

        dt = Me.client.getModelNotes(modelid)

        If dt.Rows.Count = 0 Then

            MessageBox.Show("No Notes to View", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub

        Else

            For Each dRow As DataRow In dt.Rows

                ' Only notes that contain images get "/MAP%20Content/" replaced with the
                ' ContentAddress setting; the change is made in the local notes table only.
                If dRow.Item("ModelNotes").ToString.Contains("img src=") Then

                    dRow.Item("ModelNotes") = dRow.Item("ModelNotes").ToString.Replace("/MAP%20Content/", My.Settings.ContentAddress)

                End If

                ' Notes are inserted as HTML, unlike the encoded document fields, so their markup,
                ' including the rewritten images, is rendered.
                tempNotes = "<td valign=" & Chr(34) & "top" & Chr(34) & "><p>" & dRow.Item("ModelNotes").ToString & "</p></td></tr>"

                showNotes = showNotes & tempNotes

            Next

            ' Head, style and the Notes heading row; the body and html tags are closed only when
            ' the documents table is appended below.
            notesPage = "<html><head><style type=" & Chr(34) & "text/css" & Chr(34) & ">p{font-family: Tahoma,verdana,helvetica,arial,sans-serif; font-size: 11px;}table{width: 100%; cellpadding:0px; cellspacing:0px; border-spacing:0px; border: solid 1px #dcdcdc;}td{border: solid 1px #dcdcdc; padding: 5px; margin: 0px}</style></head><body><table cellspacing=" & Chr(34) + "0" + Chr(34) & "><tr><td><p><b>Notes</b></p></td></tr>" + showNotes + "</table>"

            viewDocuments = modelDocs()


            Dim modelNotesFrm As New frmModelNotes

            modelNotesFrm.WebBrowser1.DocumentText = notesPage & viewDocuments + "</body></html>"

            modelNotesFrm.Text = modelTitle

            modelNotesFrm.ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' Returns the HTML documents table for the current repeater item, or an empty string when the
    ''' row's ModelDocs field is empty, in which case the service is not asked. The result is set by
    ''' assigning to the function name.
    ''' </summary>
    Function modelDocs() As String

        Dim docModelID As New Guid(dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelID").ToString)

        Dim docModelType As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelType").ToString

        Dim dt As New DataTable

        Dim showDocs As String = String.Empty

        Dim tempDocs As String = String.Empty

        Dim attDocuments As String = String.Empty

        Dim modelTitle As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDescription").ToString

        Dim docBaseURL As String = Me.siteAddress & "Documents/"

        If dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDocs").ToString.Equals(String.Empty) Then

            modelDocs = String.Empty

        Else

            dt = Me.client.getModelDocuments(docModelID)

            For Each dRow As DataRow In dt.Rows

                ' Each field is HTML encoded, and the link is docBaseURL plus the original file
                ' name, for example siteAddress followed by "Documents/spec.pdf".
                tempDocs = "<tr><td valign=" & Chr(34) & "top" & Chr(34) & "><p>" & WebUtility.HtmlEncode(dRow.Item("DateSubmitted").ToString) & "</p></td><td valign=" & Chr(34) & "top" & Chr(34) & "><p>" & WebUtility.HtmlEncode(dRow.Item("ModelDocumentOriginalFileName").ToString) & "</p></td><td valign=" & Chr(34) & "top" & Chr(34) & ">" & WebUtility.HtmlEncode(dRow.Item("ModelDocumentDescription").ToString) & "</td><td valign=" & Chr(34) & "top" & Chr(34) & "><p><a target=" & Chr(34) + "_blank" + Chr(34) & " href=" & Chr(34) & WebUtility.HtmlEncode(docBaseURL & dRow.Item("ModelDocumentOriginalFileName").ToString) & Chr(34) & ">View</a></p></td></tr>"

                showDocs = showDocs & tempDocs

            Next

            attDocuments = "<br /><br /><style type=" & Chr(34) & "text/css" & Chr(34) & ">p{font-family: Tahoma,verdana,helvetica,arial,sans-serif; font-size: 11px;}table{width: 100%; cellpadding:0px; cellspacing:0px; border-spacing:0px; border: solid 1px #dcdcdc;}td{border: solid 1px #dcdcdc; padding: 5px; margin: 0px}th{border: solid 1px #dcdcdc; padding: 5px; margin: 0px}</style><table cellspacing=" + Chr(34) + "0" + Chr(34) & "><tr align=left><th colspan=4><p><b>Associated Documents</b></p></th></tr><tr><td><p><b>Submitted</b></p></td><td><p><b>Filename</b></p></td><td><p><b>Notes</b></p></td><td><p><b>View File</b></p></td></tr>" + showDocs + "</table>"


            modelDocs = attDocuments


        End If

    End Function

    ''' <summary>
    ''' Leaves the single-entry view: the saved results are copied back into dtSearch and rebound,
    ''' and the counter is reset so the next view saves a fresh snapshot.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click

        downLoadSearch = 0

        dtSearch.Rows.Clear()

        dtSearch = dtTemp.Copy

        dtTemp.Rows.Clear()

        Me.DataRepeater1.DataSource = dtSearch

        btnBack.Visible = False

        lblResultsInfo.Text = cachedSearchLabel

    End Sub

    ''' <summary>
    ''' Saves the results only on the first view since the last search or Back; Copy brings both
    ''' schema and rows, so dtTemp is independent of later changes to dtSearch.
    ''' </summary>
    Sub copyToTempTable()

        If downLoadSearch = 1 Then

            dtTemp = dtSearch.Clone

            dtTemp = dtSearch.Copy

        End If

    End Sub

    Private Sub txtKeywords_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtKeywords.KeyUp

        ' Enter with at least two characters runs the same handler as the Search button, including
        ' its re-entry guard.
        If e.KeyCode = Keys.Enter Then

            If Me.txtKeywords.Text.Length > 1 Then

                Me.btnSearch_Click(sender, e)

            End If

        End If

    End Sub

    Sub recordDownload(modelid As String)

        ' Reports a finished download of this model to the service; the first argument is always
        ' sent empty.
        client.recordDownload(String.Empty, modelid)

    End Sub

    ''' <summary>
    ''' Does one of three jobs and returns True on success. Install unpacks a chosen .ipk into the
    ''' working folder and closes the form. Download and CreatePackage fetch each basket model and
    ''' its documents and write the import XML; CreatePackage then moves everything into a zip
    ''' chosen by the user.
    ''' </summary>
    Function DownloadWebContent(operation As ContentOperation) As Boolean

        ' Install reads its content from a package file, so it is the only operation allowed with
        ' an empty download list.
        If lstDownLoadList.Items.Count = 0 And Not operation = ContentOperation.InstallPackage Then

            MessageBox.Show("No Content Selected for Download", "No Selection", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Return False

        End If

        If operation = ContentOperation.InstallPackage Then

            Dim ofd As New OpenFileDialog

            ofd.Filter = "ipk files (*.ipk)|*.ipk"

            ' A fresh GUID-named folder per install keeps unpacked files apart from files already
            ' in the working folder.
            Dim webconnectIEZPackageLoc As String = exeWorkingDir & "/" & Guid.NewGuid.ToString() & "/"


            If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Try

                    If Not Directory.Exists(webconnectIEZPackageLoc) Then

                        System.IO.Directory.CreateDirectory(webconnectIEZPackageLoc)

                    End If

                    ' Only files at the top level of the unpacked folder are copied below; any XML
                    ' file is renamed to the name from -xml= and overwrites it, so with several
                    ' XML files the last one copied wins.
                    ZipFile.ExtractToDirectory(ofd.FileName, webconnectIEZPackageLoc)

                    For Each filename As String In Directory.GetFiles(webconnectIEZPackageLoc)

                        If Path.GetExtension(filename).ToLower = ".xml" Then

                            File.Copy(filename, exeWorkingDir & "/" & xmlFileName, True)

                        Else

                            File.Copy(filename, exeWorkingDir & "/" & Path.GetFileName(filename), True)

                        End If

                    Next

                Catch ex As Exception

                    MessageBox.Show("Error Installing Package", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Return False

                Finally

                    If Directory.Exists(webconnectIEZPackageLoc) Then

                        Directory.Delete(webconnectIEZPackageLoc, True)

                    End If

                End Try

            Else

                Return False

            End If

            ' Marks success so FormClosed, raised by Close, does not overwrite the installed
            ' import file with an aborted one.
            downLoadTrue = True

            Me.Close()

        Else

            'Downloads ITM and IEZ files from web service and records them in the import XML

            Dim downLoadCount As Integer

            Dim modelFileUrl As String = String.Empty

            Dim modelImageUrl As String = String.Empty

            Dim modelID As String = String.Empty

            Dim modelTitle As String = String.Empty

            Dim modelFileName As String = String.Empty

            Dim datesubmitted As String = String.Empty

            Dim usersubmitted As String = String.Empty

            Dim modelLevel As String = String.Empty

            Dim modelOriginalFileName As String = String.Empty

            Dim imageOriginalFileName As String = String.Empty

            Dim imageFileName As String = String.Empty

            Dim downloadedModels As String = "The following model files have been downloaded" & Environment.NewLine & Environment.NewLine

            Dim productDocs As String

            Dim modelDefaultPath As String = String.Empty

            ' Opening the writer creates or overwrites the import file at once; the branch for an
            ' empty table at the end closes it and deletes it again.
            Dim xmlWriter As New XmlTextWriter(exeWorkingDir & "\" & xmlFileName, System.Text.Encoding.UTF8)

            Dim docFolder As String = String.Empty

            Dim arr() As String

            Dim lstDocsForPackage As New List(Of String)

            pbar.Visible = True

            pbar.Minimum = 1

            ' Two steps per model, one before and one after its download: 3 models give a range of
            ' 1 to 6.
            pbar.Maximum = lstDownLoadList.Items.Count * 2

            pbar.Value = 1

            pbar.Step = 1

            xmlWriter.Formatting = Formatting.Indented

            xmlWriter.WriteStartDocument()

            xmlWriter.WriteStartElement("import")

            Dim lastRowIndex As Integer = dtDownload.Rows.Count - 1

            Dim x As Integer = 0

            For x = 0 To lastRowIndex
                ' With exactly two rows an extra step is taken per row; PerformStep stops at
                ' Maximum, so a two-row run reaches 4 during the first row and stays there.
                If lastRowIndex = 1 Then
                    Me.pbar.PerformStep()
                End If

                Try

                    modelTitle = dtDownload.Rows(x).Item("ModelDescription")
                    modelDefaultPath = dtDownload.Rows(x).Item("ModelDefaultPath")
                    ' Keeps only the part after the last slash: "Models/Level1/abc.iez" becomes
                    ' "abc.iez", while the full relative path is still used for the address below.
                    modelFileName = dtDownload.Rows(x).Item("ModelFileName").ToString.Remove(0, (dtDownload.Rows(x).Item("ModelFileName").LastIndexOf("/") + 1))
                    datesubmitted = dtDownload.Rows(x).Item("DateSubmitted")
                    usersubmitted = dtDownload.Rows(x).Item("Username")
                    modelLevel = dtDownload.Rows(x).Item("ModelType")
                    imageFileName = dtDownload.Rows(x).Item("ModelImageFileName").ToString.Remove(0, (dtDownload.Rows(x).Item("ModelImageFileName").LastIndexOf("/") + 1))
                    modelOriginalFileName = dtDownload.Rows(x).Item("ModelOriginalFileName")
                    imageOriginalFileName = dtDownload.Rows(x).Item("ModelImageOriginalFileName")
                    modelID = dtDownload.Rows(x).Item("ModelID")
                    productDocs = dtDownload.Rows(x).Item("ModelDocs")
                    modelFileUrl = siteAddress & dtDownload.Rows(x).Item("ModelFileName")
                    ' The image address is rebuilt from the model level and the bare image name
                    ' rather than taken from ModelImageFileName.
                    modelImageUrl = siteAddress & "Models" & "/" & modelLevel & "/" & "Images" & "/" & imageFileName

                    Me.pbar.PerformStep()

                    Me.Cursor = Cursors.WaitCursor

                    ' Both names must resolve inside the working folder before anything is
                    ' fetched; inside the brackets And is used rather than AndAlso, so the image
                    ' download is tried even when the model file download failed.
                    If IsWithinFolder(exeWorkingDir, modelFileName) AndAlso IsWithinFolder(exeWorkingDir, imageFileName) AndAlso (Download(modelFileUrl, exeWorkingDir, "File") = True And Download(modelImageUrl, exeWorkingDir, "Image") = True) Then

                        If operation = ContentOperation.CreatePackage Then

                            lstDocsForPackage.Add(modelFileName)
                            lstDocsForPackage.Add(imageFileName)

                        End If


                        recordDownload(modelID)

                        downloadedModels = downloadedModels & modelTitle & Environment.NewLine

                        'Extracts ITM files from current IEZ

                        If Path.GetExtension(modelFileName).ToLower = ".iez" AndAlso Not String.IsNullOrEmpty(productDocs) Then

                            For Each prodDoc As String In productDocs.Split(",")

                                If Not String.IsNullOrEmpty(prodDoc) Then

                                    arr = prodDoc.Split("/")

                                    If Not String.IsNullOrEmpty(arr(0)) Then

                                        If arr(1) = "produpdate" Or arr(1) = "priceupdate" Then

                                            docFolder = "documents/"

                                            If IsWithinFolder(exeWorkingDir, arr(0).Trim) AndAlso Download(siteAddress & docFolder & arr(0).Trim, exeWorkingDir, "") Then

                                                If operation = ContentOperation.CreatePackage Then

                                                    lstDocsForPackage.Add(arr(0).Trim)

                                                End If

                                                ' downLoadCount is passed ByRef, so each ITM object
                                                ' found takes the next id before the model's own
                                                ' object is written.
                                                If Not ExtractITM(xmlWriter, modelFileName, arr(0), datesubmitted, usersubmitted, downLoadCount, arr(1), lstDocsForPackage, imageFileName, imageOriginalFileName) Then

                                                    MessageBox.Show("Error Extracting Items from " & modelTitle, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            Next

                        End If

                        'Apply XML
                        xmlWriter.WriteStartElement("object")

                        ' In VB + binds tighter than &, so the id is "Download" followed by the
                        ' count plus one. With count 0 and three ITM objects written by
                        ' ExtractITM, those get Download1 to Download3 and this model gets
                        ' Download4.
                        xmlWriter.WriteAttributeString("id", "Download" & downLoadCount + 1)

                        xmlWriter.WriteAttributeString("status", "Download Complete")

                        xmlWriter.WriteAttributeString("description", modelTitle)

                        xmlWriter.WriteAttributeString("level", modelLevel)

                        xmlWriter.WriteAttributeString("datesubmitted", datesubmitted)

                        xmlWriter.WriteAttributeString("usersubmitted", usersubmitted)

                        xmlWriter.WriteAttributeString("path", modelDefaultPath)

                        xmlWriter.WriteStartElement("file")

                        xmlWriter.WriteAttributeString("type", "object")

                        xmlWriter.WriteAttributeString("originalfilename", modelOriginalFileName)

                        xmlWriter.WriteString(modelFileName)

                        xmlWriter.WriteEndElement()

                        xmlWriter.WriteStartElement("file")

                        xmlWriter.WriteAttributeString("type", "image")

                        xmlWriter.WriteAttributeString("originalfilename", imageOriginalFileName)

                        xmlWriter.WriteString(imageFileName)

                        xmlWriter.WriteEndElement()

                        'DEAL with additional files
                        If Not String.IsNullOrEmpty(productDocs) Then

                            For Each prodDoc As String In productDocs.Split(",")

                                If Not String.IsNullOrEmpty(prodDoc) Then

                                    arr = prodDoc.Split("/")

                                    If Not String.IsNullOrEmpty(arr(0)) Then

                                        If arr(1) = "pricelist" Then

                                            docFolder = "pricelists/"

                                        Else

                                            docFolder = "documents/"

                                        End If

                                        If IsWithinFolder(exeWorkingDir, arr(0).Trim) AndAlso Download(siteAddress & docFolder & arr(0).Trim, exeWorkingDir, "") Then

                                            If operation = ContentOperation.CreatePackage Then

                                                lstDocsForPackage.Add(arr(0).Trim)

                                            End If

                                            xmlWriter.WriteStartElement("file")

                                            If arr(1) = "pricelist" Then

                                                xmlWriter.WriteAttributeString("type", "pricelist")

                                            ElseIf arr(1) = "installtimes" Then

                                                xmlWriter.WriteAttributeString("type", "installtimes")

                                            ElseIf arr(1) = "installupdate" Then

                                                xmlWriter.WriteAttributeString("type", "installupdate")
                                            Else
                                                xmlWriter.WriteAttributeString("type", "doc")

                                            End If

                                            xmlWriter.WriteString(arr(0))

                                            xmlWriter.WriteEndElement()

                                        End If

                                    End If

                                End If

                            Next

                        End If

                        xmlWriter.WriteEndElement()

                    Else

                        ' A failed model is still recorded, without the path attribute and without
                        ' documents, so the importer can report it.
                        xmlWriter.WriteStartElement("object")

                        xmlWriter.WriteAttributeString("id", "Download" & downLoadCount + 1)

                        xmlWriter.WriteAttributeString("status", "Download Failed")

                        xmlWriter.WriteAttributeString("description", modelTitle)

                        xmlWriter.WriteAttributeString("level", modelLevel)

                        xmlWriter.WriteAttributeString("datesubmitted", datesubmitted)

                        xmlWriter.WriteAttributeString("usersubmitted", usersubmitted)

                        xmlWriter.WriteStartElement("file")

                        xmlWriter.WriteAttributeString("type", "object")

                        xmlWriter.WriteAttributeString("originalfilename", modelOriginalFileName)

                        xmlWriter.WriteString(modelFileName)

                        xmlWriter.WriteEndElement()

                        xmlWriter.WriteStartElement("file")

                        xmlWriter.WriteAttributeString("type", "image")

                        xmlWriter.WriteAttributeString("originalfilename", imageOriginalFileName)

                        xmlWriter.WriteString(imageFileName)

                        xmlWriter.WriteEndElement()

                        xmlWriter.WriteEndElement()

                    End If

                Catch ex As Exception

                    ' An exception stops work on this row only; the loop goes on with the next
                    ' model.
                    MessageBox.Show("ErrorDownloading " & modelTitle, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

                pbar.PerformStep()

                ' The counter rises for every row, failed or not, so ids stay unique across the
                ' whole file.
                downLoadCount += 1

                Me.Cursor = Cursors.Default

            Next

            ' After a For loop VB leaves x one past the last index, so any row at all makes x
            ' positive (3 rows give 3); x is 0 only when dtDownload had no rows and the loop never
            ' ran.
            If x > 0 Then

                xmlWriter.WriteEndElement()

                xmlWriter.WriteEndDocument()

                xmlWriter.Close()

                If operation = ContentOperation.CreatePackage Then

                    Dim webconnectIEZPackageLoc As String = exeWorkingDir & "/" & Guid.NewGuid.ToString() & "/"

                    Try

                        ' The import XML goes into the package together with every downloaded file
                        ' and every ITM copy recorded in lstDocsForPackage.
                        lstDocsForPackage.Add(xmlFileName)

                        If Not Directory.Exists(webconnectIEZPackageLoc) Then

                            System.IO.Directory.CreateDirectory(webconnectIEZPackageLoc)

                        End If

                        Dim fileNamePath As String

                        For Each docForPackage As String In lstDocsForPackage

                            fileNamePath = exeWorkingDir & "/" & docForPackage

                            ' Files are moved, not copied, so they leave the working folder. A
                            ' name listed twice, such as a produpdate file added in both passes,
                            ' is skipped the second time because its source is already gone.
                            If IsWithinFolder(exeWorkingDir, docForPackage) AndAlso File.Exists(fileNamePath) Then

                                If File.Exists(webconnectIEZPackageLoc & Path.GetFileName(docForPackage)) Then File.Delete(webconnectIEZPackageLoc & Path.GetFileName(docForPackage))

                                File.Move(fileNamePath, webconnectIEZPackageLoc & Path.GetFileName(docForPackage))

                            End If

                        Next

                        Dim sfd As New SaveFileDialog

                        sfd.Filter = "ipk files (*.ipk)|*.ipk"

                        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then

                            ' ZipFile.CreateFromDirectory throws when the destination exists, so a
                            ' file chosen for overwrite is deleted first.
                            If File.Exists(sfd.FileName) Then

                                File.Delete(sfd.FileName)

                            End If

                            ZipFile.CreateFromDirectory(webconnectIEZPackageLoc, sfd.FileName)

                            Me.lstDownLoadList.Items.Clear()

                            dtDownload.Rows.Clear()

                            pbar.Value = 1

                            Directory.Delete(webconnectIEZPackageLoc, True)

                            MessageBox.Show("Package Created Successfully", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        Else

                            ' On cancel the staging folder is deleted with the files already moved
                            ' into it, and the basket is kept.
                            pbar.Value = 1

                            Directory.Delete(webconnectIEZPackageLoc, True)

                        End If


                    Catch ex As Exception

                        MessageBox.Show("Package Creation Failed", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End Try

                End If

                Thread.Sleep(1000)

                ' Set for both Download and CreatePackage, so a later close does not write the
                ' aborted import file; only a plain download closes the form here.
                downLoadTrue = True

                If operation = ContentOperation.DownloadContent Then

                    Me.Close()

                End If

                Return True

            ElseIf x = 0 Then

                'Close XML

                xmlWriter.Close()

                Me.DataRepeater1.Show()

                'Delete the existing XML File

                File.Delete(exeWorkingDir & "\" & xmlFileName)

                Return False

            End If

        End If

    End Function

    ''' <summary>
    ''' Unpacks one .iez into TempIEZ, copies every .ITM inside it, in any subfolder, to the working
    ''' folder under a GUID name, and writes one import object per ITM that reuses the parent
    ''' model's image and attaches the update document. Returns True only when the unpack and the
    ''' file search succeed; errors on single ITM files are skipped.
    ''' </summary>
    Function ExtractITM(ByRef xmlWriter As XmlTextWriter, iezFileName As String, prodUpdateFileName As String, dateSubmitted As String, userSubmitted As String, ByRef downloadCount As Integer, docType As String, ByRef lstDocs As List(Of String), modelImageName As String, modelOrigImageName As String) As Boolean

        Dim result As Boolean = False

        Dim iezExtractPath As String = exeWorkingDir & "/" & "TempIEZ" & "/"

        Try

            If Not Directory.Exists(iezExtractPath) Then

                System.IO.Directory.CreateDirectory(iezExtractPath)

            End If

            ' ExtractToDirectory throws when a target file already exists, so the Finally below
            ' deletes TempIEZ after every call to leave it empty for the next .iez.
            ZipFile.ExtractToDirectory(iezFileName, iezExtractPath)

            Dim FilesList() As String = System.IO.Directory.GetFiles(iezExtractPath, "*.ITM", System.IO.SearchOption.AllDirectories)

            If FilesList.Length > 0 Then

                For Each itmFile As String In FilesList

                    Try

                        If File.Exists(itmFile) Then

                            ' Gives the ITM's folder relative to the extract root: for an ITM in
                            ' TempIEZ/Doors/Oak, removing all but the last character of the root
                            ' path leaves "\Doors\Oak", and the trim and Replace turn it into
                            ' "Doors/Oak"; an ITM at the root gives "".
                            Dim pathNew As String = Path.GetDirectoryName(itmFile).Remove(0, iezExtractPath.Length - 1).TrimStart("/"c, "\"c)

                            pathNew = pathNew.Replace("\", "/")

                            ' A GUID name stops ITMs with the same name from different folders or
                            ' packages from overwriting each other in the working folder.
                            Dim uniqueFileName As String = System.Guid.NewGuid.ToString & ".ITM"

                            File.Copy(itmFile, exeWorkingDir & "/" & uniqueFileName)

                            lstDocs.Add(uniqueFileName)

                            xmlWriter.WriteStartElement("object")

                            ' Ids continue from the caller's count, which is passed ByRef and
                            ' raised at the end of each object, so numbering goes on across
                            ' models.
                            xmlWriter.WriteAttributeString("id", "Download" & downloadCount + 1)

                            xmlWriter.WriteAttributeString("status", "Download Complete")

                            xmlWriter.WriteAttributeString("description", Path.GetFileNameWithoutExtension(itmFile))

                            xmlWriter.WriteAttributeString("level", "Level1")

                            xmlWriter.WriteAttributeString("datesubmitted", dateSubmitted)

                            xmlWriter.WriteAttributeString("usersubmitted", userSubmitted)

                            xmlWriter.WriteAttributeString("path", pathNew)

                            xmlWriter.WriteStartElement("file")

                            xmlWriter.WriteAttributeString("type", "object")

                            xmlWriter.WriteAttributeString("originalfilename", Path.GetFileName(itmFile))

                            xmlWriter.WriteString(uniqueFileName)

                            xmlWriter.WriteEndElement()

                            'Image

                            xmlWriter.WriteStartElement("file")

                            xmlWriter.WriteAttributeString("type", "image")

                            xmlWriter.WriteAttributeString("originalfilename", modelOrigImageName)

                            xmlWriter.WriteString(modelImageName)

                            xmlWriter.WriteEndElement()

                            'File

                            xmlWriter.WriteStartElement("file")

                            ' The update document is listed under the type from the entry,
                            ' produpdate or priceupdate, unlike the model-level pass, which writes
                            ' it as "doc".
                            xmlWriter.WriteAttributeString("type", docType)

                            xmlWriter.WriteString(prodUpdateFileName)

                            xmlWriter.WriteEndElement()

                            xmlWriter.WriteEndElement()

                            downloadCount = downloadCount + 1

                        End If

                    Catch ex As Exception

                    End Try

                Next

            End If

            result = True

        Catch ex As Exception

        Finally

            Directory.Delete(iezExtractPath, True)

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Resolves relativePath against baseDir and reports whether the result still lies under
    ''' baseDir. For example, with base C:\w, "a.png" and "/a.png" both resolve to C:\w\a.png and
    ''' pass, while "..\x.png" resolves to C:\x.png and fails. Any path exception gives False.
    ''' </summary>
    Private Function IsWithinFolder(baseDir As String, relativePath As String) As Boolean

        Try

            ' The root always ends with exactly one separator, so a sibling folder such as C:\w2
            ' does not match the prefix C:\w\.
            Dim root As String = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar

            Dim target As String = Path.GetFullPath(baseDir & Path.DirectorySeparatorChar & relativePath)

            ' The case-insensitive prefix test matches Windows file names, which ignore case.
            Return target.StartsWith(root, StringComparison.OrdinalIgnoreCase)

        Catch ex As Exception

            Return False

        End Try

    End Function

End Class
