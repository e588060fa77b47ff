' Collects application errors together with product and machine details into one object, which is
' serialized as XML to an Errors.Log file in a per-user application-data folder named from the
' company, the product and a major.minor version. The parameterized constructor fills in the
' environment details and registers the instance and a default language in modGlobal; the
' parameterless one exists for XmlSerializer. AddError inserts an entry and rewrites the file,
' while Load restores only the errors and user settings, so environment fields keep the values
' from construction. SubmitReport writes the log and uploads it, synchronously or through a
' WebClient whose completion handler removes the sent errors, re-saves and retries failed uploads.
' Init adds a toolbar button that opens the settings form and may then open the submit form.
Imports System.Diagnostics
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.ComponentModel
Imports System.Net

Imports WTLanguageManager.Classes
Imports WTErrorReporting.SendFileTo

Imports System.Threading

''' <summary>
''' Serializable, with the XML root element named errorreporting; Save and Load both serialize
''' through Me.GetType().
''' </summary>
<Serializable()> _
<XmlRootAttribute("errorreporting")> _
Public Class ErrorReporting

#Region "Public_Enums"

    ''' <summary>
    ''' Persisted as the erroroption element. A new instance starts with EOT_ASK.
    ''' </summary>
    Public Enum ERROROPTIONTYPES
        EOT_SEND = 1
        EOT_ASK = 2
        EOT_NOSEND = 3
    End Enum

#End Region

#Region "Private_Variables"

    ''' <summary>
    ''' Declared WithEvents so that mClient_UploadFileCompleted is bound to whichever client the
    ''' field holds. SubmitReport replaces it on every call and disposes the previous client first.
    ''' </summary>
    Private WithEvents mClient As WebClient = Nothing
    ''' <summary>
    ''' Created only by Init and Nothing until then. Enabled and ChangeLanguage check it before
    ''' touching it.
    ''' </summary>
    Dim tlsBtnErrorReporting As ToolStripButton = Nothing
    ''' <summary>
    ''' Shared pause that the upload-completion handler sleeps for before each retry.
    ''' </summary>
    Private Shared waitTime As TimeSpan

#End Region

#Region "Private_Properties"

#End Region

#Region "Private_Shared_Properties"

#End Region

#Region "Private_Methods"

#End Region

#Region "Constructors"

#End Region

#Region "Public_Properties"

    ''' <summary>
    ''' These elements make up the saved file. Load copies back only Errors, IsUserDenied,
    ''' ErrorOption, Email and Comments, so the product and OS values always come from the running
    ''' instance.
    ''' </summary>
    <XmlElementAttribute("productname")> _
    Public Property ProductName As String = ""
    <XmlElementAttribute("productversion")> _
    Public Property Version As String = ""
    <XmlElementAttribute("builddate")> _
    Public Property BuildDate As Date = Nothing
    <XmlElementAttribute("osname")> _
    Public Property OSName As String = ""
    <XmlElementAttribute("osversion")> _
    Public Property OSVersion As String = ""
    <XmlElementAttribute("osservicepack")> _
    Public Property OSServicePack As String = ""
    <XmlElementAttribute("osarchitecture")> _
    Public Property OSArchitecture As String = ""
    <XmlElementAttribute("executablepath")> _
    Public Property ExecutablePath As String = ""
    <XmlElementAttribute("windowsroot")> _
    Public Property WindowsRoot As String = ""
    <XmlElementAttribute("systemroot")> _
    Public Property SystemRoot As String = ""
    <XmlElementAttribute("locale")> _
    Public Property Locale As String = ""
    ''' <summary>
    ''' Written as an errors element holding one errorlog element per entry, newest first because
    ''' AddError inserts at index 0. Stays Nothing after the parameterless constructor, and AddError
    ''' then ignores new errors.
    ''' </summary>
    <XmlArrayAttribute("errors")> _
    <XmlArrayItemAttribute("errorlog")> _
    Public Property Errors As List(Of ErrorLog) = Nothing
    <XmlElementAttribute("isuserdenied")> _
    Public Property IsUserDenied As Boolean = Nothing
    <XmlElementAttribute("erroroption")> _
    Public Property ErrorOption As ERROROPTIONTYPES = ERROROPTIONTYPES.EOT_ASK
    <XmlElementAttribute("email")> _
    Public Property Email As String = ""
    ''' <summary>
    ''' XmlSerializer writes a byte array as base64 text inside the comments element.
    ''' </summary>
    <XmlElementAttribute("comments")> _
    Public Property Comments As Byte() = New Byte() {}
    ''' <summary>
    ''' Not serialized. Forwards to the toolbar button's Enabled flag, so before Init it reads False
    ''' and ignores writes.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Enabled As Boolean
        Set(value As Boolean)
            If tlsBtnErrorReporting IsNot Nothing Then tlsBtnErrorReporting.Enabled = value
        End Set
        Get
            Return If(tlsBtnErrorReporting IsNot Nothing, tlsBtnErrorReporting.Enabled, False)
        End Get
    End Property

    <XmlIgnoreAttribute()> _
    Public ReadOnly Property Product_Name As String
        Get
            Return Application.ProductName
        End Get
    End Property

    <XmlIgnoreAttribute()> _
    Public ReadOnly Property Product_Version As String
        Get
            Dim pv As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            If pv IsNot Nothing Then
                Return String.Format("{0}.{1}", _
                                pv.ProductMajorPart, pv.ProductMinorPart)
            Else
                Return Application.ProductVersion
            End If
        End Get
    End Property

#End Region

#Region "Public_Shared_Properties"

    ''' <summary>
    ''' Default parameterized property. It builds ApplicationData\company\product and then appends "
    ''' major.minor" to the last folder name instead of combining it, so version 2.5 of product Tool
    ''' gives ...\company\Tool 2.5. Every file method in this class locates Errors.Log in this
    ''' folder. GetVersionInfo throws for a missing executable, and callers swallow that.
    ''' </summary>
    <XmlIgnoreAttribute()> _
   Default Public ReadOnly Property GetSystemRoamingFolderPath(ByVal vExecutablePath As String, ByVal vCompanyName As String, ByVal vProductName As String) As String
        Get
            Dim pv As FileVersionInfo = FileVersionInfo.GetVersionInfo(vExecutablePath)
            Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            path = IO.Path.Combine(path, vCompanyName)
            path = IO.Path.Combine(path, vProductName)
            path = path & String.Format(" {0}.{1}", pv.ProductMajorPart, pv.ProductMinorPart)
            pv = Nothing
            Return path
        End Get
    End Property

    ''' <summary>
    ''' Same construction as GetSystemRoamingFolderPath, but rooted at the all-users
    ''' CommonApplicationData folder.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public ReadOnly Property GetCommonRoamingFolderPath(ByVal vExecutablePath As String, ByVal vCompanyName As String, ByVal vProductName As String) As String
        Get
            Dim pv As FileVersionInfo = FileVersionInfo.GetVersionInfo(vExecutablePath)
            Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            path = IO.Path.Combine(path, vCompanyName)
            path = IO.Path.Combine(path, vProductName)
            path = path & String.Format(" {0}.{1}", pv.ProductMajorPart, pv.ProductMinorPart)
            pv = Nothing
            Return path
        End Get
    End Property

#End Region

#Region "Public_Methods"

    ''' <summary>
    ''' vDummay is never read; it only separates this constructor from the parameterless one used by
    ''' XmlSerializer.
    ''' </summary>
    Public Sub New(ByVal vDummay As Object)

        ' Creates a new instance of the Error Reporting class and 
        ' automatically intialize the general
        ' information like the build date of the program and the OS Name and Version of the machine.

        Me.ProductName = Product_Name
        Me.Version = Product_Version
        ' BuildDate is the last-write time of the assembly that called this constructor, and
        ' ExecutablePath is that same assembly's location.
        Me.BuildDate = New IO.FileInfo(System.Reflection.Assembly.GetCallingAssembly.Location).LastWriteTime
        Me.ExecutablePath = System.Reflection.Assembly.GetCallingAssembly.Location
        Me.WindowsRoot = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
        Me.SystemRoot = Environment.SystemDirectory
        Me.Locale = System.Globalization.CultureInfo.CurrentCulture.EnglishName
        Me.Errors = New List(Of ErrorLog)
        Me.IsUserDenied = False

        SystemInfo.getOSInfo(_OSName, _OSVersion, _OSServicePack, _OSArchitecture)

        ' Registers this instance globally. The toolbar click handler reads ErrorOption and Errors
        ' through modGlobal.ErrorReporting, so a later constructed instance takes over that role.
        modGlobal.ErrorReporting = Me
        modGlobal.Language = New Language
        modGlobal.Language.LoadDefaultLanguage(My.Resources.Error_English)

    End Sub

    ''' <summary>
    ''' XmlSerializer needs a parameterless constructor. This one sets nothing and leaves modGlobal
    ''' alone, so the temporary instance made by Load does not replace the global registration.
    ''' </summary>
    <Obsolete("This method has been deprecated and is used internally for xml serialization. Please use ErrorReporting(ByVal vDummay) instead.")> _
    Public Sub New()
    End Sub


    Public Sub AddError(ByVal vError As String, ByVal vSourceName As String)

        ' Adds an error to the Errors array list variable

        Try
            ' Null or empty messages are dropped. Any accepted error clears IsUserDenied.
            ' Exceptions, including a failed Save, are swallowed, so the caller is never told.
            If _Errors IsNot Nothing AndAlso Not String.IsNullOrEmpty(vError) Then
                ' Newest errors go first. Every accepted error rewrites the whole log at once.
                ' The lock keeps this apart from an upload's completion on another thread.
                SyncLock Me
                    _Errors.Insert(0, New ErrorLog(vError, Now, vSourceName))
                End SyncLock
                _IsUserDenied = False
                Save()
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Adds the button at most once, since it does nothing once tlsBtnErrorReporting exists. It
    ''' goes directly after the item keyed vToolButtonCaption: an item at index 3 puts the button at
    ''' 4. If no item has that key, Items(key) returns Nothing and no button is added.
    ''' </summary>
    Public Sub Init(ByVal vToolStrip As ToolStrip, Optional ByVal vToolButtonCaption As String = "tlsBtnUpdater")
        Try
            If vToolStrip IsNot Nothing AndAlso tlsBtnErrorReporting Is Nothing Then
                Dim ti As ToolStripItem
                Dim i As Integer

                ti = vToolStrip.Items(vToolButtonCaption)
                If ti IsNot Nothing Then
                    i = vToolStrip.Items.IndexOfKey(vToolButtonCaption)

                    ' The caption comes from language string 2016, with the English fallback.
                    ' ChangeLanguage refreshes it later.
                    tlsBtnErrorReporting = New ToolStripButton(GetStringByID(2016, "Error Reporting"))
                    With tlsBtnErrorReporting
                        .TextAlign = ContentAlignment.BottomCenter
                        .TextImageRelation = TextImageRelation.ImageAboveText
                        .ImageScaling = ToolStripItemImageScaling.None
                        .Image = My.Resources.errorreporting
                        AddHandler .Click, AddressOf tlsBtnErrorReporting_ButtonClick
                    End With

                    vToolStrip.Items.Insert(i + 1, tlsBtnErrorReporting)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Overwrites Errors.Log with the whole object. It returns True only after serialization
    ''' finishes; every exception path falls through and returns the default False. The Finally
    ''' block closes the writer even after the Return.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            Dim sPath As String = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            sPath = IO.Path.Combine(sPath, "Errors.Log")


            ' Uploads complete on other threads, so writing the log is serialized with the
            ' changes to Errors.
            SyncLock Me
                Try
                    Dim writer As XmlTextWriter = Nothing
                    Dim ser As XmlSerializer = Nothing
                    Try

                        ser = New XmlSerializer(Me.GetType())
                        writer = New XmlTextWriter(sPath, Encoding.UTF8)
                        writer.Formatting = Formatting.Indented
                        writer.WriteStartDocument()
                        ' Writes an XML comment naming the product and version before the root
                        ' element.
                        writer.WriteComment(String.Format("{0} {1} Error Reporting File", _ProductName, _Version))
                        ser.Serialize(writer, Me)
                        Return True

                    Catch ex As Exception
                        Exit Try

                    Finally

                        If writer IsNot Nothing Then writer.Close()

                    End Try
                Catch ex As Exception

                End Try
            End SyncLock

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Returns True only after a file was read and its values copied. If the file is missing or
    ''' fails to parse, it returns False and leaves every field unchanged. On success the list from
    ''' the file replaces Errors, so errors added in memory but never saved are dropped.
    ''' </summary>
    Public Function Load() As Boolean

        Try
            Dim sPath As String = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            sPath = IO.Path.Combine(sPath, "Errors.Log")

            If IO.File.Exists(sPath) Then
                Dim tmpErrRpt As ErrorReporting = Nothing
                Dim fs As FileStream = Nothing
                Dim ser As XmlSerializer = Nothing
                Dim xmlFile As IO.FileInfo

                Try
                    ser = New XmlSerializer(Me.GetType())

                    xmlFile = New IO.FileInfo(sPath)
                    If xmlFile.Exists Then
                        fs = xmlFile.OpenRead()
                        ' Deserialization builds the instance through the parameterless
                        ' constructor.
                        tmpErrRpt = CType(ser.Deserialize(fs), ErrorReporting)

                        If tmpErrRpt IsNot Nothing Then
                            _Errors = tmpErrRpt.Errors
                            _IsUserDenied = tmpErrRpt.IsUserDenied
                            _ErrorOption = tmpErrRpt.ErrorOption
                            _Email = tmpErrRpt.Email
                            _Comments = tmpErrRpt.Comments
                            Return True
                        End If
                    End If

                Catch ex As Exception
                    Exit Try
                Finally
                    If fs IsNot Nothing Then fs.Close()
                End Try
            End If
        Catch ex As Exception

        End Try


    End Function


    ''' <summary>
    ''' Returns True whenever the file is absent afterwards, including when it never existed, and
    ''' False if an exception occurs. The in-memory Errors list is not cleared.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            Dim sPath As String = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            sPath = IO.Path.Combine(sPath, "Errors.Log")

            If IO.File.Exists(sPath) Then
                IO.File.Delete(sPath)
            End If

            Return Not IO.File.Exists(sPath)
        Catch ex As Exception
            Exit Try
        End Try

    End Function


    ''' <summary>
    ''' File.Copy does not overwrite, so an existing target makes it throw, and the exception is
    ''' swallowed. The result only checks that the target exists, which means a pre-existing target
    ''' returns True even though nothing was copied.
    ''' </summary>
    Public Function SaveToDisk(ByVal vDiskFileName As String) As Boolean

        ' Saves our log files somewhere else besides our local roaming folder !

        Try
            Dim sPath As String = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            sPath = IO.Path.Combine(sPath, "Errors.Log")


            If IO.File.Exists(sPath) Then
                IO.File.Copy(sPath, vDiskFileName)
            End If

        Catch ex As Exception

        End Try

        Return IO.File.Exists(vDiskFileName)

    End Function


    ''' <summary>
    ''' Opens the log with whatever program the shell associates with it. It does nothing if the
    ''' file is absent.
    ''' </summary>
    Public Sub ShowReport()

        Try
            Dim sPath As String = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            sPath = IO.Path.Combine(sPath, "Errors.Log")

            If IO.File.Exists(sPath) Then
                Process.Start(sPath)
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Attaches the file as last saved, without calling Save first. It returns True once the mail
    ''' popup call returns, whatever the user then does in it.
    ''' </summary>
    Public Function SendToEmail() As Boolean
        Dim mailer As SendFileTo.MAPI
        Dim header As String

        Try
            Dim sPath As String = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            sPath = IO.Path.Combine(sPath, "Errors.Log")

            If IO.File.Exists(sPath) Then
                header = String.Format("Error Report Submission [{0} {1}]", Product_Name, Product_Version)

                mailer = New SendFileTo.MAPI
                mailer.AddAttachment(sPath)

                mailer.SendMailPopup(header, "Please write any additional information you may have.")
                mailer = Nothing

                Return True
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Runs SubmitReport(True) on a new thread, so the caller does not wait for Save or for the
    ''' upload to start. SubmitReport's result is discarded.
    ''' </summary>
    Public Sub SubmitReportOnThread()
        Try

            Dim threadDelegate As ThreadStart = AddressOf SubmitReportAsync
            Dim workerThread As New Thread(threadDelegate)
            workerThread.Start()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When synchronous, this returns True only for an exact "OK" reply, after removing the
    ''' uploaded errors and re-saving the log. When asynchronous, it returns True as soon as the
    ''' upload is started.
    ''' </summary>
    Public Function SubmitReport(Optional ByVal isAsync As Boolean = False) As Boolean

        Dim errReportUrl As String
        Dim errRptFilePath As String
        Dim rData As Byte()
        Dim rText As String
        Dim sentErrors As ErrorLog()

        Try
            errReportUrl = "http://www.errorreports.example/error/errorsubmit.php"
            ' Taken before the log is written, so every error here is in the uploaded file. Only
            ' these are removed after an "OK"; one added meanwhile stays, at worst sent twice.
            SyncLock Me
                sentErrors = Me.Errors.ToArray()
            End SyncLock
            ' If the log cannot be written, nothing is uploaded and the function returns False.
            If Me.Save Then

                errRptFilePath = Me.GetSystemRoamingFolderPath(Application.ExecutablePath, Application.CompanyName, Application.ProductName)
                If Not IO.Directory.Exists(errRptFilePath) Then IO.Directory.CreateDirectory(errRptFilePath)
                errRptFilePath = IO.Path.Combine(errRptFilePath, "Errors.Log")

                If IO.File.Exists(errRptFilePath) Then

                    ' Each submission gets a fresh client; assigning the WithEvents field rebinds
                    ' the completion handler to it.
                    If mClient IsNot Nothing Then
                        mClient.Dispose()
                        mClient = Nothing
                    End If

                    mClient = New WebClient

                    With mClient
                        .Headers.Add("UPLOAD_ID", "YOUR_UPLOAD_ID")
                        If Not isAsync Then
                            ' The response body is decoded as UTF-8. Any reply other than exactly
                            ' "OK" keeps the errors and returns False, and network exceptions land
                            ' in the outer Catch, which also returns False.
                            rData = .UploadFile(errReportUrl, errRptFilePath)
                            rText = System.Text.Encoding.UTF8.GetString(rData)
                            If rText = "OK" Then
                                Debug.Print("Sent OK")
                                SyncLock Me
                                    Me.Errors.RemoveAll(Function(x) sentErrors.Contains(x))
                                End SyncLock
                                Me.Save()
                                Return True
                            End If
                        Else
                            ' Posts the file and passes the sentErrors snapshot as user state,
                            ' which the completion handler casts back to decide what to remove.
                            .UploadFileAsync(New Uri(errReportUrl), "POST", errRptFilePath, sentErrors)
                            Return True
                        End If
                    End With
                End If

            End If

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Shows the form modally and disposes it once it closes.
    ''' </summary>
    Public Sub ShowSubmitForm(ByVal vOwner As Form)


        Try
            Dim frmSubmit As New frmSubmitErrorReport
            frmSubmit.Owner = vOwner
            frmSubmit.ShowDialog()
            frmSubmit.Dispose()
            frmSubmit = Nothing
        Catch ex As Exception

        End Try
    End Sub


    Public Sub ShowSettingsForm(ByVal vOwner As Form)
        Dim frmSettings As frmErrorSettings
        Try
            frmSettings = New frmErrorSettings
            With frmSettings
                .Owner = vOwner
                .ShowDialog()
                .Dispose()
            End With
            frmSettings = Nothing
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' A path without "Error_" gets that prefix on its file name: C:\Lang\German.xml becomes
    ''' C:\Lang\Error_German.xml. A path containing "Error_" anywhere, directory included, is used
    ''' unchanged. A missing file or an empty path loads the embedded English strings and returns
    ''' False. Only a successful LoadLanguage from the file returns True.
    ''' </summary>
    Public Function ChangeLanguage(ByVal vLanguageFilePath As String)
        Dim sf As String
        Dim ret As Boolean = False

        If Not String.IsNullOrEmpty(vLanguageFilePath) Then
            sf = vLanguageFilePath
            If Not sf.Contains("Error_") Then
                sf = IO.Path.GetDirectoryName(vLanguageFilePath) & "\Error_" & IO.Path.GetFileName(vLanguageFilePath)
            End If

            If IO.File.Exists(sf) Then
                ret = modGlobal.Language.LoadLanguage(sf)
            Else
                modGlobal.Language.LoadDefaultLanguage(My.Resources.Error_English)
            End If
        Else
            modGlobal.Language.LoadDefaultLanguage(My.Resources.Error_English)
        End If

        ' Refreshes the button caption so it follows the newly loaded language.
        If tlsBtnErrorReporting IsNot Nothing Then
            tlsBtnErrorReporting.Text = GetStringByID(2016, "Error Reporting")
        End If

        Return ret
    End Function

#End Region

#Region "Private_Methods"

    ''' <summary>
    ''' failCount is a Static local, so it persists between completions. The first and second
    ''' consecutive failures each trigger a retry, and the third resets the count and gives up, for
    ''' at most three attempts. A success resets the count to zero.
    ''' </summary>
    Private Sub mClient_UploadFileCompleted(sender As Object, e As System.Net.UploadFileCompletedEventArgs) Handles mClient.UploadFileCompleted

        Dim rText As String

        Static failCount As Integer = 0

        Try

            ' e.Result is only read when no error occurred, because reading it after a failure
            ' throws.
            If e.Error Is Nothing Then
                failCount = 0
                rText = System.Text.Encoding.UTF8.GetString(e.Result)
                If rText = "OK" Then
                    Debug.Print("Sent OK")
                    ' UserState holds the errors that this upload sent.
                    SyncLock Me
                        Me.Errors.RemoveAll(Function(x) CType(e.UserState, ErrorLog()).Contains(x))
                    End SyncLock
                    Me.Save()
                End If
            Else
                If failCount < 2 Then
                    failCount += 1
                    Debug.Print("Sent Failed!")
                    Debug.Print("Going to try again in 1 min at {1},  Attempt : {0}", failCount, Now.AddMinutes(1).ToString("HH:mm:ss"))
                    ' Blocks whichever thread raised the completion event for the whole wait.
                    System.Threading.Thread.Sleep(waitTime)
                    Debug.Print("Thread wait time reached, resuming and trying again at : {0} ", Now.ToString("HH:mm:ss"))
                    ' The retry takes a fresh snapshot and a new client, disposing the one that
                    ' raised this event.
                    SubmitReport(True)
                Else
                    failCount = 0
                    Debug.Print("Sent Failed", failCount)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Records ErrorOption before showing the settings form. The submit form then opens only if the
    ''' user switched the option to EOT_ASK from another value and errors are still pending.
    ''' </summary>
    Private Sub tlsBtnErrorReporting_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oErr As ErrorReporting.ERROROPTIONTYPES

        oErr = modGlobal.ErrorReporting.ErrorOption

        ' The form hosting the toolbar becomes the dialog owner when the tool strip's parent is a
        ' Form; otherwise no owner is given.
        If TypeOf tlsBtnErrorReporting.Owner.Parent Is Form Then
            ShowSettingsForm(DirectCast(tlsBtnErrorReporting.Owner.Parent, Form))
        Else
            ShowSettingsForm(Nothing)
        End If

        If modGlobal.ErrorReporting.ErrorOption = ErrorReporting.ERROROPTIONTYPES.EOT_ASK AndAlso Not (oErr = ErrorReporting.ERROROPTIONTYPES.EOT_ASK) _
            AndAlso modGlobal.ErrorReporting.Errors.Count > 0 Then
            If TypeOf tlsBtnErrorReporting.Owner.Parent Is Form Then
                modGlobal.ErrorReporting.ShowSubmitForm(DirectCast(tlsBtnErrorReporting.Owner.Parent, Form))
            Else
                modGlobal.ErrorReporting.ShowSubmitForm(Nothing)
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Parameterless wrapper so that SubmitReport(True) fits the ThreadStart delegate used by
    ''' SubmitReportOnThread.
    ''' </summary>
    Private Sub SubmitReportAsync()
        SubmitReport(True)
    End Sub
End Class
