Imports System.Net

Imports System.ServiceModel

Public Class webconnect_functions

    ''' <summary>
    ''' Downloads file to same path as the Exe is running from
    ''' </summary>
    ''' <param name="webFilePath">Web path to the file as string</param>
    ''' <returns>True if succesfully downloaded or false if failed as boolean</returns>
    ''' <remarks>Downloads file to same path as the Exe is running from</remarks>
    Public Shared Function Download(webFilePath As String, exeWorkingDir As String, fileType As String) As Boolean

        ' Keep the order of the checks: the URI is built first, so a malformed webFilePath throws
        ' before any file is touched and the function returns False.
        Dim clientWC As New System.Net.WebClient
        Try
            Dim uriP As Uri   'Instantiate a Uri object.
            uriP = New Uri(webFilePath)  'Assign the URL of the file to be 
            'downloaded'to the Uri object.
            Dim fileName As String
            fileName = webFilePath.Remove(0, webFilePath.LastIndexOf("/") + 1)

            'lets check if it is an image and look for it locally first
            If (fileType = "Image") Then
                'have we downloaded it before
                If Not System.IO.File.Exists(exeWorkingDir + "/WebconnectImages/" + fileName) Then
                    ' Images missing from WebconnectImages are downloaded into the working
                    ' directory only. The cache folder is not filled here.
                    clientWC.DownloadFile(uriP, exeWorkingDir + "/" + fileName)
                Else
                    'create new file in working directory from local image cache
                    System.IO.File.Copy(exeWorkingDir + "/WebconnectImages/" + fileName, exeWorkingDir + "/" + fileName, True)
                End If
            Else
                ' Non-image files always come from the web and replace any file of the same name
                ' in the working directory.
                clientWC.DownloadFile(uriP, exeWorkingDir + "/" + fileName)
            End If

            ' True only after the download or cache copy has finished without an exception.
            Return True
        Catch ex As Exception

            ' The exception is dropped, so a bad URL, a network error and a file error all look
            ' the same to the caller.
            Return False
        Finally
            clientWC.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Extract the reg entries for the Webconnect user, if none exists leave null
    ''' </summary>
    ''' <returns>Arraylist containing username and password strings or null if entries do not exist</returns>
    Public Shared Function getRegistryEntries() As ArrayList

        Dim regResults As New ArrayList
        Try
            ' The existence of the key decides the branch, not the values in it. An existing key
            ' with missing values gives two empty strings.
            Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\LANVEDEX\Webconnect")
            If (key IsNot Nothing) Then
                key.Close()
                'reg entries exist so return their respective values
                Dim uname As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Username", "")
                Dim pword As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", "")
                'the password is stored encrypted for the current Windows user (see writeRegistryEntries)
                If pword <> "" Then pword = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(pword), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
                ' Index 0 is the username and index 1 is the password. Readers of the list depend
                ' on this order.
                regResults.Add(uname)
                regResults.Add(pword)
            Else
                'Create Reg entries and leave blank values
                My.Computer.Registry.CurrentUser.CreateSubKey("Software\LANVEDEX\Webconnect", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).Close()
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Username", "")
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", "")
                ' On first run blank values are written but Nothing is returned, so Nothing means
                ' both "new key" and "error".
                regResults = Nothing
            End If
        Catch ex As Exception
            regResults = Nothing
            Return regResults
        Finally
            My.Computer.Registry.CurrentUser.Close()
        End Try

        Return regResults

    End Function

    Public Shared Sub writeRegistryEntries(uname As String, pword As String)

        Try

            ' Registry.SetValue creates the key if it is missing, so this works even if
            ' getRegistryEntries never ran. Any failure is ignored silently. The password is stored
            ' encrypted for the current Windows user (DPAPI), never as plain text.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Username", uname)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(pword), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)))

        Catch ex As Exception

        Finally

            My.Computer.Registry.CurrentUser.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new empty table with no columns or rows.
    ''' </summary>
    Public Shared Function getData() As DataTable

        Return New DataTable

    End Function


    Public Shared Function IsConnectionAvailable() As Boolean

        ' Initialise the Web Request Class in the System.Net Namespace 
        Dim objWebReq As WebRequest = WebRequest.Create(New Uri("http://www.google.com/"))
        Try
            ' Any WebException counts as no connection, including an HTTP error status from the
            ' server. Other exception types reach the caller.
            objWebReq.GetResponse().Close()
            ' Clean Up the Web Request Object just in case it didn't Clean Up automatically 
            ' in the Life-Time of the Procedure
            objWebReq = Nothing

            ' Return True if the Connection is Available 
            Return True
        Catch wex As WebException
            ' Clean Up the Web Request Object just in case it didn't Clean Up automatically 
            ' in the Life-Time of the Procedure
            objWebReq = Nothing

            ' Return False if the Connection is NOT Available 
            Return False
        End Try
    End Function
End Class
