' Serves the page for adding one mailing-list record. Page_Load builds a cMailingList_add tied to
' the parent page and runs Page_Init, which checks login and add permission. It then runs
' Page_Main, which shows a blank form, prefills a copy of an existing record chosen by MailingID
' in the query string, or inserts posted values. Posted values go through LoadFormValues,
' ValidateForm and AddRow, and on failure RestoreFormValues puts the user's input back before
' RenderRow prepares the fields. Messages are kept under session keys so they survive the redirect
' that Page_Terminate issues after a successful insert.
Imports System.Web
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Collections.Specialized

Partial Public Class MailingListadd
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Holds the page object created in Page_Load; Page_Unload checks it for Nothing before
    ''' disposing, so an unload without a completed Page_Load does nothing.
    ''' </summary>
    Public MailingList_add As cMailingList_add

#Region "Page class"

    '
    ' Page Class
    '
    Public Class cMailingList_add
        Inherits AspNetMakerPage
        Implements IDisposable

        Dim RsWrk As ArrayList
        Dim drWrk As DbDataReader
        Dim sSqlWrk As String
        Dim sWhereWrk As String
        Dim sFilterWrk As String
        Dim arwrk() As String
        ''' <summary>
        ''' alwrk and odwrk are reused by RenderRow to build the option lists for Active and Remove;
        ''' each build replaces them with new instances.
        ''' </summary>
        Dim alwrk As ArrayList
        Dim odwrk As OrderedDictionary
        Dim armultiwrk() As String

        ' Page Variables
        Public PageHeader As String = ""
        ''' <summary>
        ''' Both start empty; ShowPageHeader and ShowPageFooter print them only if they are still
        ''' non-empty after the rendering hooks had a chance to change them.
        ''' </summary>
        Public PageFooter As String = ""

        ' Master table/Detail table/Master filter
        Public DbMasterFilter As String
        Public DbDetailFilter As String

        ' Action result
        Public Priv As Integer

        ' Actual record
        Public OldRecordset As SqlDataReader = Nothing
        ''' <summary>
        ''' Set by Page_Main: True when a MailingID key was found in the query string or in the
        ''' table's stored key, False otherwise.
        ''' </summary>
        Public CopyRecord As Boolean

        '
        ' Properties
        '
        Public Property Message() As String
            Get
                ' Returns Nothing when the session key was never set.
                Return CType(ew_Session("Travel_System_Centralized_Message"), String)
            End Get
            Set(ByVal v As String)
                ' The setter appends rather than replaces: it reads the stored text
                ' (Convert.ToString turns a missing value into ""), merges v in with ew_AddMessage
                ' and writes it back. Two assignments therefore keep both texts; clearing is done
                ' by writing "" straight to the session, as ShowMessage does.
                Dim sv As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(sv, v)
                ew_Session("Travel_System_Centralized_Message") = sv
            End Set
        End Property
        ''' <summary>
        ''' Same appending pattern as Message, under its own session key, so failure text never
        ''' mixes with the other kinds.
        ''' </summary>
        Public Property FailureMessage() As String
            Get
                Return CType(ew_Session("Travel_System_Centralized_Failure_Message"), String)
            End Get
            Set(ByVal v As String)
                Dim sv As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(sv, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = sv
            End Set
        End Property
        ''' <summary>
        ''' Same appending pattern, under the success key.
        ''' </summary>
        Public Property SuccessMessage() As String
            Get
                Return CType(ew_Session("Travel_System_Centralized_Success_Message"), String)
            End Get
            Set(ByVal v As String)
                Dim sv As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(sv, v)
                ew_Session("Travel_System_Centralized_Success_Message") = sv
            End Set
        End Property

        ' 
        ' Show message
        '
        Public Sub ShowMessage()
            ' Each of the three message kinds goes through Message_Showing with its type ("",
            ' "success", "failure"), which may edit the text. A message is written only if still
            ' non-empty and its session key is then cleared, so it shows once.
            Dim sMessage As String = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            Dim sErrorMessage As String = FailureMessage
            Message_Showing(sErrorMessage, "failure")
            If ew_NotEmpty(sErrorMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        '
        ' Show Page Header
        '
        Public Sub ShowPageHeader()
            ' Page_DataRendering receives the header by reference and may change or blank it
            ' before the emptiness check.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        '
        ' Show Page Footer
        '
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        ' Validate page request
        Public Function IsPageRequest() As Boolean
            ' With URL tokens on, the request belongs to this page only when its "t" value equals
            ' TableVar. A non-empty query-string "t" overrides the form value: form t matching but
            ' query t different gives False. Without tokens every request counts.
            If MailingList.UseTokenInUrl Then
                Dim bPageRequest As Boolean = False
                If Not ObjForm Is Nothing Then
                    bPageRequest = (MailingList.TableVar = ObjForm.GetValue("t"))
                End If
                If ew_Get("t") <> "" Then
                    bPageRequest = (MailingList.TableVar = ew_Get("t"))
                End If
                Return bPageRequest
            Else
                Return True
            End If
        End Function
        Public ReadOnly Property PageUrl() As String
            Get
                ' Ends with "?" or "&" so callers can append further parameters directly; with
                ' tokens on this is the current page plus "?t=" and TableVar and "&".
                Dim sUrl As String = ew_CurrentPage() & "?"
                If MailingList.UseTokenInUrl Then
                    sUrl &= "t=" & MailingList.TableVar & "&"
                End If
                Return sUrl
            End Get
        End Property
        Public ReadOnly Property AspNetPage() As MailingListadd
            Get
                ' m_ParentPage is set from the constructor argument, so this cast returns the page
                ' that created this object.
                Return CType(m_ParentPage, MailingListadd)
            End Get
        End Property

        Public Property MailingList() As cMailingList
            Get
                ' The table objects live on the parent page, so this page object and its parent
                ' share one MailingList and one Users instance.
                Return ParentPage.MailingList
            End Get
            Set(ByVal v As cMailingList)
                ParentPage.MailingList = v
            End Set
        End Property

        Public Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal v As cUsers)
                ParentPage.Users = v
            End Set
        End Property

        '
        ' Page class constructor
        ' 
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' The parent page reference is stored first because the MailingList and Users
            ' properties used further down read through ParentPage.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "add"
            m_PageObjName = "MailingList_add"
            m_PageObjTypeName = "cMailingList_add"

            ' Initialize Language object
            If Language Is Nothing Then
                ' Created only when none exists, so an existing Language instance is reused.
                Language = New cLanguage(Me)
            End If

            ' Initialize table object
            If MailingList Is Nothing Then
                ' Table objects are created only if the parent page does not already hold them.
                MailingList = New cMailingList(Me)
            End If
            If Users Is Nothing Then
                Users = New cUsers(Me)
            End If

            ' Table name (for backward compatibility)
            m_TableName = "MailingList"

            ' Initialize table object
            m_Table = MailingList
            ' m_Table and CurrentTable both point at the same MailingList instance.
            CurrentTable = MailingList

            ' Connect to database
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        '
        ' Page initialize
        '
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)

            ' Security
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            ' AutoLogin is tried once before this check; if the user is still not logged in, the
            ' current URL is saved and Page_Terminate redirects to login.aspx.
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Security
            Security.TablePermission_Loading()
            ' The user level is loaded for this table between its two hooks, and login is checked
            ' again afterwards.
            Security.LoadCurrentUserLevel(Me.TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A logged-in user without add permission is sent to the list page instead.
            If Not Security.CanAdd() Then
                Security.SaveLastUrl()
                Page_Terminate("MailingListlist.aspx")
            End If

            ' The user ID is loaded only for a logged-in user, between its loading and loaded
            ' hooks.
            Security.UserID_Loading()
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Create form object
            ObjForm = New cFormObj()

            ' Global page loading event
            ParentPage.Page_Loading()

            ' Page load event, used in current page
            Page_Load()
        End Sub

        '
        ' Page run
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Terminate page

            Page_Terminate("")
        End Sub

        '
        ' Terminate page
        '
        Public Sub Page_Terminate(ByVal url As String)
            ' Page unload event, used in current page
            Page_Unload()

            ' Global page unloaded event
            ParentPage.Page_Unloaded()

            ' Page Redirecting event
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()

            ' Dispose
            MailingList.Dispose()
            ' The connection and both table objects are disposed whatever url is, so nothing in
            ' this page object may use them after Page_Terminate returns.
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(url) Then
                ' Clear drops any output already buffered so only the redirect reaches the client;
                ' with an empty url, as from Dispose, no redirect happens.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        ' Message Showing event
        ' $type = ''|'success'|'failure'
        Public Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

        ' Page Load event
        Public Sub Page_Load()
        End Sub

        ' Page Unload event
        Public Sub Page_Unload()
        End Sub

        ' Page Redirecting event
        Public Sub Page_Redirecting(ByRef url As String)
        End Sub

        ' Page Data Rendering event
        Public Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)
        End Sub

        ' Form Custom Validate event
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean
            ' The default accepts every form. ValidateForm combines the result with AndAlso and
            ' appends CustomError to gsFormError, so a version returning False with a message
            ' blocks the insert and shows that message.
            Return True
        End Function

#Region "Page Function"

        ' Show Page
        Public Sub Page_Main()
            ' Used only after a successful insert to choose where to redirect.
            Dim sReturnUrl As String
            ' A non-empty a_add form field marks a postback, and its value becomes the action code
            ' that the Select Case below acts on.
            If ew_NotEmpty(ObjForm.GetValue("a_add")) Then
                MailingList.CurrentAction = ObjForm.GetValue("a_add") ' Get action code
                ' The old record is read before the posted values so that the posted ones replace
                ' what LoadRowValues put into the fields.
                CopyRecord = LoadOldRecord() ' Load old record
                LoadFormValues() ' Get form values

                ' Validate form
                If Not ValidateForm() Then
                    ' On validation failure the action is reset to "I", so the Select Case does
                    ' nothing and no insert runs. RestoreFormValues refills the fields with the
                    ' posted text, and the collected errors become the failure message.
                    MailingList.CurrentAction = "I" ' Form error, reset action
                    MailingList.EventCancelled = True
                    RestoreFormValues() ' Restore form values
                    FailureMessage = gsFormError
                End If
            Else ' Not post back
                ' First request: a MailingID in the query string selects copy mode. With
                ' add.aspx?MailingID=5 the key "5" is stored through SetKey, the action becomes
                ' "C", and LoadRow prefills the form from row 5.
                CopyRecord = True ' Copy record
                If ew_Get("MailingID") <> "" Then
                    MailingList.MailingID.QueryStringValue = ew_Get("MailingID")
                    MailingList.SetKey("MailingID", MailingList.MailingID.CurrentValue) ' Set up key
                Else
                    ' The stored key is cleared when no MailingID is given, so a key left over
                    ' from an earlier request cannot make LoadOldRecord pick up an old row on the
                    ' next post.
                    MailingList.SetKey("MailingID", "") ' Set up key
                    CopyRecord = False
                End If
                If CopyRecord Then
                    MailingList.CurrentAction = "C" ' Copy record
                Else
                    MailingList.CurrentAction = "I" ' Display blank record
                    ' A blank form starts from LoadDefaultValues, which sets every editable field
                    ' to DBNull.
                    LoadDefaultValues() ' Load default values
                End If
            End If

            ' Perform action based on action code
            Select Case MailingList.CurrentAction
                Case "I" ' Blank record, no action required

                Case "C" ' Copy an existing record
                    ' LoadRow returns False both when the key matches no row and when the query
                    ' throws, so either case sets the no-record message and returns to the list.
                    If Not LoadRow() Then ' Load row
                        FailureMessage = Language.Phrase("NoRecord") ' Set no record message
                        Page_Terminate("MailingListlist.aspx") ' Clean up and go back to list
                    End If
                Case "A" ' Add new record
                    ' Set on the table object just before the insert is attempted.
                    MailingList.SendEmail = True ' Send email on add success

                    ' Conn.GetRow turns the old reader's current row into the RsOld dictionary
                    ' that AddRow passes to Row_Inserting and Row_Inserted.
                    If (AddRow(Conn.GetRow(OldRecordset))) Then ' Add successful
                        SuccessMessage = Language.Phrase("AddSuccess") ' Set up success message
                        sReturnUrl = MailingList.ReturnUrl
                        ' When the stored return URL points at the view page, the table's ViewUrl
                        ' is used instead.
                        If (ew_GetPageName(sReturnUrl) = "MailingListview.aspx") Then
                            sReturnUrl = MailingList.ViewUrl ' View paging, return to view page with keyurl directly
                        End If
                        Page_Terminate(sReturnUrl) ' Clean up and return
                    Else
                        ' AddRow has already set FailureMessage. The form is redrawn with the
                        ' user's input because the action stays "A" and the row is rendered as an
                        ' add row below.
                        MailingList.EventCancelled = True ' Event cancelled
                        RestoreFormValues() ' Add failed, restore form values
                    End If
            End Select

            ' Render row based on row type
            MailingList.RowType = EW_ROWTYPE_ADD  ' Render add type

            ' Reset attributes for add row
            MailingList.ResetAttrs()

            ' Render row
            RenderRow()
        End Sub

        ' Get upload files
        Sub GetUploadFiles()
            ' Index is set to 0 to read the form-level a_confirm field and then put back, so
            ' callers that read indexed form fields keep their position.
            Dim bPostBack As Boolean, iOldIndex As Integer
            iOldIndex = ObjForm.Index
            ObjForm.Index = 0
            bPostBack = ew_NotEmpty(ObjForm.GetValue("a_confirm"))
            ObjForm.Index = iOldIndex
        End Sub

        '
        ' Load default values
        '
        Sub LoadDefaultValues()
            ' Every editable field gets DBNull as both current and old value. MailingID is not set
            ' here, because AddRow takes it from Conn.GetLastInsertId after the insert.
            MailingList.RegisterDate.CurrentValue = DBNull.Value
            MailingList.RegisterDate.OldValue = MailingList.RegisterDate.CurrentValue
            MailingList.zName.CurrentValue = DBNull.Value
            MailingList.zName.OldValue = MailingList.zName.CurrentValue
            MailingList.CompanyName.CurrentValue = DBNull.Value
            MailingList.CompanyName.OldValue = MailingList.CompanyName.CurrentValue
            MailingList.MobileNo.CurrentValue = DBNull.Value
            MailingList.MobileNo.OldValue = MailingList.MobileNo.CurrentValue
            MailingList.zEmail.CurrentValue = DBNull.Value
            MailingList.zEmail.OldValue = MailingList.zEmail.CurrentValue
            MailingList.Active.CurrentValue = DBNull.Value
            MailingList.Active.OldValue = MailingList.Active.CurrentValue
            MailingList.Remove.CurrentValue = DBNull.Value
            MailingList.Remove.OldValue = MailingList.Remove.CurrentValue
        End Sub

        '
        ' Load form values
        '
        Sub LoadFormValues()

            ' Get from form values
            If Not MailingList.RegisterDate.FldIsDetailKey Then
                ' Fields flagged as detail keys are skipped, keeping values set elsewhere. Posted
                ' field names are the field variable with an "x_" prefix.
                MailingList.RegisterDate.FormValue = ObjForm.GetValue("x_RegisterDate")
                If ObjForm.HasValue("x_RegisterDate") Then
                    ' The date is unformatted with format code 7 only when the field was posted.
                    ' The same code is used in RestoreFormValues, RenderRow and AddRow, so posted
                    ' and displayed dates convert the same way.
                    MailingList.RegisterDate.CurrentValue = ew_UnformatDateTime(MailingList.RegisterDate.CurrentValue, 7)
                End If
            End If
            If Not MailingList.zName.FldIsDetailKey Then
                MailingList.zName.FormValue = ObjForm.GetValue("x_zName")
            End If
            If Not MailingList.CompanyName.FldIsDetailKey Then
                MailingList.CompanyName.FormValue = ObjForm.GetValue("x_CompanyName")
            End If
            If Not MailingList.MobileNo.FldIsDetailKey Then
                MailingList.MobileNo.FormValue = ObjForm.GetValue("x_MobileNo")
            End If
            If Not MailingList.zEmail.FldIsDetailKey Then
                MailingList.zEmail.FormValue = ObjForm.GetValue("x_zEmail")
            End If
            If Not MailingList.Active.FldIsDetailKey Then
                MailingList.Active.FormValue = ObjForm.GetValue("x_Active")
            End If
            If Not MailingList.Remove.FldIsDetailKey Then
                MailingList.Remove.FormValue = ObjForm.GetValue("x_Remove")
            End If
            ' MailingID is read without the detail-key guard the other fields have.
            MailingList.MailingID.FormValue = ObjForm.GetValue("x_MailingID")
        End Sub

        '
        ' Restore form values
        '
        Sub RestoreFormValues()
            ' LoadOldRecord reloads the stored row and reopens OldRecordset, then every current
            ' value is overwritten with the posted FormValue, so the form shows the user's input
            ' rather than the stored data.
            LoadOldRecord()
            MailingList.RegisterDate.CurrentValue = MailingList.RegisterDate.FormValue
            ' RegisterDate is assigned the raw posted text first and then unformatted with the
            ' same format code as LoadFormValues.
            MailingList.RegisterDate.CurrentValue = ew_UnformatDateTime(MailingList.RegisterDate.CurrentValue, 7)
            MailingList.zName.CurrentValue = MailingList.zName.FormValue
            MailingList.CompanyName.CurrentValue = MailingList.CompanyName.FormValue
            MailingList.MobileNo.CurrentValue = MailingList.MobileNo.FormValue
            MailingList.zEmail.CurrentValue = MailingList.zEmail.FormValue
            MailingList.Active.CurrentValue = MailingList.Active.FormValue
            MailingList.Remove.CurrentValue = MailingList.Remove.FormValue
            MailingList.MailingID.CurrentValue = MailingList.MailingID.FormValue
        End Sub

        ' Load row based on key values
        Function LoadRow() As Boolean
            ' The filter comes from the current key; Row_Selecting may rewrite it before it
            ' becomes CurrentFilter and so shapes the SQL the table builds.
            Dim drRow As SqlDataReader = Nothing
            Dim sFilter As String = MailingList.KeyFilter

            ' Call Row Selecting event
            MailingList.Row_Selecting(sFilter)

            ' Load SQL based on filter
            MailingList.CurrentFilter = sFilter
            Dim sSql As String = MailingList.SQL
            ' Any exception gives False, so a malformed key behaves like a missing record; the
            ' temporary reader is closed in Finally on every path.
            Try
                drRow = Conn.GetTempDataReader(sSql)
                If Not drRow.Read() Then
                    LoadRow = False
                Else
                    LoadRowValues(drRow) ' Load row values
                    LoadRow = True
                End If
            Catch
                LoadRow = False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Sub LoadRowValues(ByRef dr As SqlDataReader)
            ' A Nothing reader leaves all fields unchanged.
            Dim row As OrderedDictionary
            If Not dr Is Nothing Then

                ' Call Row Selected event
                row = Conn.GetRow(dr)
                MailingList.Row_Selected(row)

                ' Get the field contents
                MailingList.MailingID.DbValue = row.Item("MailingID")
                MailingList.RegisterDate.DbValue = row.Item("RegisterDate")
                MailingList.zName.DbValue = row.Item("Name")
                MailingList.CompanyName.DbValue = row.Item("CompanyName")
                MailingList.MobileNo.DbValue = row.Item("MobileNo")
                MailingList.zEmail.DbValue = row.Item("Email")
                ' The flags are normalised to the strings "1" and "0": a stored True gives "1".
                ' These are the strings RenderRow compares against and the option values it
                ' offers.
                MailingList.Active.DbValue = IIf(ew_ConvertToBool(row.Item("Active")), "1", "0")
                MailingList.Remove.DbValue = IIf(ew_ConvertToBool(row.Item("Remove")), "1", "0")
            End If
        End Sub

        ' Load old record
        Function LoadOldRecord() As Boolean
            ' Load key values from Session
            Dim bValidKey As Boolean = True
            ' The key comes from what SetKey stored in Page_Main, not from the posted form.
            If ew_NotEmpty(MailingList.GetKey("MailingID")) Then
                MailingList.MailingID.CurrentValue = MailingList.GetKey("MailingID") ' MailingID
            Else
                bValidKey = False
            End If

            ' Load old recordset
            If bValidKey Then
                MailingList.CurrentFilter = MailingList.KeyFilter
                Dim sSql As String = MailingList.SQL
                OldRecordset = Conn.GetTempDataReader(sSql)
                If Not OldRecordset Is Nothing AndAlso OldRecordset.Read Then
                    LoadRowValues(OldRecordset) ' Load row values
                    Return True
                End If
            Else
                OldRecordset = Nothing
            End If
            Return bValidKey
        End Function

        ' Render row values based on field settings
        Sub RenderRow()

            ' Call Row Rendering event
            MailingList.Row_Rendering()

            ' ----------------
            ' View  row
            ' ----------------

            If MailingList.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' RegisterDate
                MailingList.RegisterDate.ViewValue = MailingList.RegisterDate.CurrentValue
                ' The view value starts as the raw date and is then formatted with the shared
                ' format code 7.
                MailingList.RegisterDate.ViewValue = ew_FormatDateTime(MailingList.RegisterDate.ViewValue, 7)
                MailingList.RegisterDate.ViewCustomAttributes = ""

                ' zName
                MailingList.zName.ViewValue = MailingList.zName.CurrentValue
                MailingList.zName.ViewCustomAttributes = ""

                ' CompanyName
                MailingList.CompanyName.ViewValue = MailingList.CompanyName.CurrentValue
                MailingList.CompanyName.ViewCustomAttributes = ""

                ' MobileNo
                MailingList.MobileNo.ViewValue = MailingList.MobileNo.CurrentValue
                MailingList.MobileNo.ViewCustomAttributes = ""

                ' zEmail
                MailingList.zEmail.ViewValue = MailingList.zEmail.CurrentValue
                MailingList.zEmail.ViewCustomAttributes = ""

                ' Active
                If Convert.ToString(MailingList.Active.CurrentValue) = "1" Then
                    MailingList.Active.ViewValue = IIf(MailingList.Active.FldTagCaption(1) <> "", MailingList.Active.FldTagCaption(1), "Y")
                Else
                    MailingList.Active.ViewValue = IIf(MailingList.Active.FldTagCaption(2) <> "", MailingList.Active.FldTagCaption(2), "N")
                End If
                MailingList.Active.ViewCustomAttributes = ""

                ' Remove
                If Convert.ToString(MailingList.Remove.CurrentValue) = "1" Then
                    MailingList.Remove.ViewValue = IIf(MailingList.Remove.FldTagCaption(1) <> "", MailingList.Remove.FldTagCaption(1), "Y")
                Else
                    MailingList.Remove.ViewValue = IIf(MailingList.Remove.FldTagCaption(2) <> "", MailingList.Remove.FldTagCaption(2), "N")
                End If
                MailingList.Remove.ViewCustomAttributes = ""

                ' RegisterDate
                MailingList.RegisterDate.LinkCustomAttributes = ""
                MailingList.RegisterDate.HrefValue = ""
                MailingList.RegisterDate.TooltipValue = ""

                ' zName
                MailingList.zName.LinkCustomAttributes = ""
                MailingList.zName.HrefValue = ""
                MailingList.zName.TooltipValue = ""

                ' CompanyName
                MailingList.CompanyName.LinkCustomAttributes = ""
                MailingList.CompanyName.HrefValue = ""
                MailingList.CompanyName.TooltipValue = ""

                ' MobileNo
                MailingList.MobileNo.LinkCustomAttributes = ""
                MailingList.MobileNo.HrefValue = ""
                MailingList.MobileNo.TooltipValue = ""

                ' zEmail
                MailingList.zEmail.LinkCustomAttributes = ""
                If Not IsDBNull(MailingList.zEmail.CurrentValue) Then
                    ' The mailto link uses the view value when non-empty and the raw value
                    ' otherwise; when Export is set it is turned into a full URL.
                    MailingList.zEmail.HrefValue = "mailto:" & IIf(ew_NotEmpty(MailingList.zEmail.ViewValue), Convert.ToString(MailingList.zEmail.ViewValue), Convert.ToString(MailingList.zEmail.CurrentValue))
                    MailingList.zEmail.LinkAttrs("target") = "_blank"
                    If MailingList.Export <> "" Then MailingList.zEmail.HrefValue = ew_ConvertFullUrl(Convert.ToString(MailingList.zEmail.HrefValue))
                Else
                    MailingList.zEmail.HrefValue = ""
                End If
                MailingList.zEmail.TooltipValue = ""

                ' Active
                MailingList.Active.LinkCustomAttributes = ""
                MailingList.Active.HrefValue = ""
                MailingList.Active.TooltipValue = ""

                ' Remove
                MailingList.Remove.LinkCustomAttributes = ""
                MailingList.Remove.HrefValue = ""
                MailingList.Remove.TooltipValue = ""

                ' ----------------
                '  Add row
                ' ----------------

            ElseIf MailingList.RowType = EW_ROWTYPE_ADD Then ' Add row

                ' RegisterDate
                MailingList.RegisterDate.EditCustomAttributes = ""
                ' The date is formatted for the input box with format code 7, the same code
                ' LoadFormValues uses to read it back.
                MailingList.RegisterDate.EditValue = ew_FormatDateTime(MailingList.RegisterDate.CurrentValue, 7)

                ' zName
                MailingList.zName.EditCustomAttributes = ""
                ' Text fields are HTML-encoded because EditValue is placed into the form's input
                ' values.
                MailingList.zName.EditValue = ew_HtmlEncode(MailingList.zName.CurrentValue)

                ' CompanyName
                MailingList.CompanyName.EditCustomAttributes = ""
                MailingList.CompanyName.EditValue = ew_HtmlEncode(MailingList.CompanyName.CurrentValue)

                ' MobileNo
                MailingList.MobileNo.EditCustomAttributes = ""
                MailingList.MobileNo.EditValue = ew_HtmlEncode(MailingList.MobileNo.CurrentValue)

                ' zEmail
                MailingList.zEmail.EditCustomAttributes = ""
                MailingList.zEmail.EditValue = ew_HtmlEncode(MailingList.zEmail.CurrentValue)

                ' Active
                MailingList.Active.EditCustomAttributes = ""
                ' Each option is an OrderedDictionary with key "0" holding the stored value and
                ' key "1" holding the label: first "1" with caption 1 or "Yes", then "0" with
                ' caption 2 or "No". These values match what LoadRowValues produces and what
                ' AddRow converts with ew_ConvertToBool.
                alwrk = New ArrayList()
                odwrk = New OrderedDictionary
                odwrk.Add("0", "1")
                odwrk.Add("1", IIf(ew_NotEmpty(MailingList.Active.FldTagCaption(1)), MailingList.Active.FldTagCaption(1), "Yes"))
                alwrk.Add(odwrk)
                odwrk = New OrderedDictionary
                odwrk.Add("0", "0")
                odwrk.Add("1", IIf(ew_NotEmpty(MailingList.Active.FldTagCaption(2)), MailingList.Active.FldTagCaption(2), "No"))
                alwrk.Add(odwrk)
                MailingList.Active.EditValue = alwrk

                ' Remove
                MailingList.Remove.EditCustomAttributes = ""
                alwrk = New ArrayList()
                odwrk = New OrderedDictionary
                odwrk.Add("0", "1")
                odwrk.Add("1", IIf(ew_NotEmpty(MailingList.Remove.FldTagCaption(1)), MailingList.Remove.FldTagCaption(1), "Yes"))
                alwrk.Add(odwrk)
                odwrk = New OrderedDictionary
                odwrk.Add("0", "0")
                odwrk.Add("1", IIf(ew_NotEmpty(MailingList.Remove.FldTagCaption(2)), MailingList.Remove.FldTagCaption(2), "No"))
                alwrk.Add(odwrk)
                MailingList.Remove.EditValue = alwrk

                ' Edit refer script
                ' RegisterDate

                MailingList.RegisterDate.HrefValue = ""

                ' zName
                MailingList.zName.HrefValue = ""

                ' CompanyName
                MailingList.CompanyName.HrefValue = ""

                ' MobileNo
                MailingList.MobileNo.HrefValue = ""

                ' zEmail
                If Not IsDBNull(MailingList.zEmail.CurrentValue) Then
                    ' Unlike the view branch, the address here comes from EditValue, which is the
                    ' HTML-encoded email.
                    MailingList.zEmail.HrefValue = "mailto:" & IIf(ew_NotEmpty(MailingList.zEmail.EditValue), Convert.ToString(MailingList.zEmail.EditValue), Convert.ToString(MailingList.zEmail.CurrentValue))
                    MailingList.zEmail.LinkAttrs("target") = "_blank"
                    If MailingList.Export <> "" Then MailingList.zEmail.HrefValue = ew_ConvertFullUrl(Convert.ToString(MailingList.zEmail.HrefValue))
                Else
                    MailingList.zEmail.HrefValue = ""
                End If

                ' Active
                MailingList.Active.HrefValue = ""

                ' Remove
                MailingList.Remove.HrefValue = ""
            End If
            ' Field titles are set up for add, edit and search rows.
            If MailingList.RowType = EW_ROWTYPE_ADD OrElse _
                 MailingList.RowType = EW_ROWTYPE_EDIT OrElse _
                 MailingList.RowType = EW_ROWTYPE_SEARCH Then ' Add / Edit / Search row

                MailingList.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            If MailingList.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                ' Rows of the aggregate-init type skip the Row_Rendered hook.
                MailingList.Row_Rendered()
            End If
        End Sub

        ' Validate form
        Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""

            ' Check field name "RegisterDate" first before field var "x_RegisterDate"
            If ew_Empty(MailingList.RegisterDate.FormValue) Then
                ' RegisterDate is required; the error is the required-field phrase followed by the
                ' field caption.
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & MailingList.RegisterDate.FldCaption)
            End If
            ' The date format is checked even after the required-field error, so an empty date may
            ' add a second error.
            If Not ew_CheckEuroDate(MailingList.RegisterDate.FormValue) Then
                ew_AddMessage(gsFormError, MailingList.RegisterDate.FldErrMsg)
            End If

            ' Check if valid email
            If Not ew_CheckEmail(MailingList.zEmail.FormValue) Then
                ew_AddMessage(gsFormError, MailingList.zEmail.FldErrMsg)
            End If

            ' Return validate result
            Dim bValidForm As Boolean = ew_Empty(gsFormError)

            ' Call Form_CustomValidate event
            Dim sFormCustomError As String = ""
            ' AndAlso runs Form_CustomValidate only when the built-in checks passed: a bad email
            ' gives False and the custom check is skipped. Its error text is appended either way,
            ' and is empty when it did not run.
            bValidForm = bValidForm AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return bValidForm
        End Function

        ' Add record
        Function AddRow(ByVal RsOld As OrderedDictionary) As Boolean
            ' Each field's value is put into rsnew through SetDbValue with DBNull as its default.
            ' Active and Remove are converted to real Booleans.
            Dim bInsertRow As Boolean = False
            Dim rsnew As OrderedDictionary = New OrderedDictionary
            Try

                ' Field RegisterDate
                MailingList.RegisterDate.SetDbValue(rsnew, ew_UnformatDateTime(MailingList.RegisterDate.CurrentValue, 7), DBNull.Value, False)
                ' Field Name
                MailingList.zName.SetDbValue(rsnew, MailingList.zName.CurrentValue, DBNull.Value, False)
                ' Field CompanyName
                MailingList.CompanyName.SetDbValue(rsnew, MailingList.CompanyName.CurrentValue, DBNull.Value, False)
                ' Field MobileNo
                MailingList.MobileNo.SetDbValue(rsnew, MailingList.MobileNo.CurrentValue, DBNull.Value, False)
                ' Field Email
                MailingList.zEmail.SetDbValue(rsnew, MailingList.zEmail.CurrentValue, DBNull.Value, False)
                ' Field Active
                MailingList.Active.SetDbValue(rsnew, If(ew_ConvertToBool(MailingList.Active.CurrentValue), True, False), DBNull.Value, False)
                ' Field Remove
                MailingList.Remove.SetDbValue(rsnew, If(ew_ConvertToBool(MailingList.Remove.CurrentValue), True, False), DBNull.Value, False)
            Catch e As Exception
                ' A failure while building the new row, such as a date conversion error, stops the
                ' add before any insert is attempted.
                FailureMessage = e.Message
                Return False
            End Try

            ' Call Row Inserting event
            If MailingList.Row_Inserting(RsOld, rsnew) Then
                Try
                    ' An exception from the insert sets its message as the failure text, and the
                    ' method returns False.
                    MailingList.Insert(rsnew)
                    bInsertRow = True
                Catch e As Exception
                    FailureMessage = e.Message
                    bInsertRow = False
                End Try
            Else
                If MailingList.CancelMessage <> "" Then
                    FailureMessage = MailingList.CancelMessage
                    MailingList.CancelMessage = ""
                Else
                    FailureMessage = Language.Phrase("InsertCancelled")
                End If
                bInsertRow = False
            End If

            ' Get insert id if necessary
            If bInsertRow Then
                ' The new identity value is read right after a successful insert and copied into
                ' the field and into rsnew, so Row_Inserted receives the complete row.
                MailingList.MailingID.DbValue = Conn.GetLastInsertId()
                rsnew.Item("MailingID") = MailingList.MailingID.DbValue
            End If

            ' Call Row Inserted event
            If bInsertRow Then
                MailingList.Row_Inserted(RsOld, rsnew)
            End If
            ' True only when the insert ran and did not throw.
            Return bInsertRow
        End Function

#End Region

    End Class

#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Order matters: the page object is made current before Page_Init, whose security checks
        ' may redirect before any header is written or Page_Main runs.
        MailingList_add = New cMailingList_add(Me)
        ' Set up current page object
        CurrentPage = MailingList_add

        ' Page init
        MailingList_add.Page_Init()

        ' Response buffer on (necessary for header/footer option)
        Response.Buffer = True

        ' Write header
        ew_Header(False)

        ' Run page main
        MailingList_add.Page_Main()
    End Sub

    ''' <summary>
    ''' Dispose calls Page_Terminate with an empty url, so unloading releases the connection and
    ''' table objects without redirecting.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Run page terminate
        If Not MailingList_add Is Nothing Then MailingList_add.Dispose()
    End Sub

End Class
