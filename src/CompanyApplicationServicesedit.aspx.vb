' Serves the edit form for one CompanyApplicationServices record, chosen by ComAppServ_ID in the
' query string. The outer ASP.NET page saves the posted form in Session, builds the nested page
' object, and runs its Page_Init and then its Page_Main; Page_Unload later clears that Session
' entry and disposes the object. Page_Init checks login and edit permission before any posted data
' is read. Page_Main then takes one of two paths. It either loads the stored row for display
' (action "I"), or, on a post carrying a_edit, loads and validates the posted values and calls
' EditRow (action "U"). When a detail table is active, EditRow saves the row and the
' CompanyApplicationServices_Archive grid in one transaction. RenderRow finally turns the current
' field values into edit-control data, including option lists read from related tables.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Collections.Specialized
Imports System.Web

''' <summary>
''' The handlers here only drive the nested cCompanyApplicationServices_edit object. The table
''' objects the nested class uses are stored on this page through its base class, so the page object
''' and any detail grid it creates share the same instances.
''' </summary>
Public Class CompanyApplicationServicesedit
    Inherits AspNetMaker9_Travel_System_Centralized

    ' Page object
    Public CompanyApplicationServices_edit As cCompanyApplicationServices_edit

#Region "Page Events"

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Create page object
        CompanyApplicationServices_edit = New cCompanyApplicationServices_edit(Me)

        ' Keep the posted form values
        Dim formValues As NameValueCollection = New NameValueCollection()
        ' The whole posted form is copied into a new collection and kept in Session under
        ' EW_FORM_VALUES, so code running during this request can read the raw submission there.
        ' Page_Unload empties and removes the entry at the end of the request.
        formValues.Add(Request.Form)
        Session("EW_FORM_VALUES") = formValues
        ' CurrentPage is set before Page_Init runs, so everything reached from initialisation and
        ' from Page_Main already sees this page object as the current one.
        CurrentPage = CompanyApplicationServices_edit

        ' Page init
        CompanyApplicationServices_edit.Page_Init()
        ' Buffering keeps output in memory. A later Page_Terminate with a URL can then still call
        ' Response.Clear and redirect, even after ew_Header has written headers.
        Response.Buffer = True
        ew_Header(False)

        ' Page main
        CompanyApplicationServices_edit.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)
        ' The collection is emptied before the key is removed, so any other reference to the same
        ' collection object also sees it empty afterwards.
        If Session("EW_FORM_VALUES") IsNot Nothing Then
            CType(Session("EW_FORM_VALUES"), NameValueCollection).Clear()
            Session.Remove("EW_FORM_VALUES")
        End If

        ' Dispose page object
        If CompanyApplicationServices_edit IsNot Nothing Then CompanyApplicationServices_edit.Dispose()
    End Sub

#End Region

#Region "Page Class"

    '
    ' Page class for table/view CompanyApplicationServices
    '
    Public Class cCompanyApplicationServices_edit
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

        ' Used by system generated functions
        Private RsWrk As ArrayList

        ''' <summary>
        ''' Reader for the single-row lookups in RenderRow's view branch. Each lookup opens it
        ''' through Conn.GetTempDataReader and closes it with Conn.CloseTempDataReader before the
        ''' next lookup reuses it.
        ''' </summary>
        Private drWrk As DbDataReader

        ''' <summary>
        ''' SQL text assembled field by field in RenderRow. It is reassigned from scratch at the
        ''' start of every lookup, so nothing carries over from the previous field.
        ''' </summary>
        Private sSqlWrk As String

        ''' <summary>
        ''' WHERE body built from sFilterWrk. It starts empty for each field, so the first filter is
        ''' added without a leading " AND ".
        ''' </summary>
        Private sWhereWrk As String

        ''' <summary>
        ''' Filter for one lookup. In the edit branch it is "" for a full list, so no WHERE clause
        ''' is added, or "0=1" when the field has no current value, so the query returns no rows.
        ''' </summary>
        Private sFilterWrk As String

        Private arwrk() As String

        ''' <summary>
        ''' Option list handed to a field's EditValue. It holds either the rows from Conn.GetRows
        ''' with a placeholder inserted at index 0, or the two-item Yes/No list built by hand for
        ''' the flag fields.
        ''' </summary>
        Private alwrk As ArrayList

        ''' <summary>
        ''' One option of the hand-built Yes/No lists: key "0" holds the stored value and key "1"
        ''' holds the caption shown to the user.
        ''' </summary>
        Private odwrk As OrderedDictionary

        Private armultiwrk() As String

        ' Page header / footer
        Public PageHeader As String = ""

        ''' <summary>
        ''' Text handed by reference to the Page_DataRendered hook in ShowPageFooter. It is written
        ''' inside a paragraph only when it is non-empty after the hook has run.
        ''' </summary>
        Public PageFooter As String = ""

        ' Master / detail filters
        Public DbMasterFilter As String

        Public DbDetailFilter As String

#Region "Form Message"

        ' Message (for non page specific message)
        Public Property Message() As String
            Get
                ' Messages live in Session rather than on the page object. A message set just
                ' before a redirect therefore survives until some page calls ShowMessage.
                Return HttpContext.Current.Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                Dim msg As String = HttpContext.Current.Session("Travel_System_Centralized_Message")
                ' The setter appends rather than replaces: ew_AddMessage joins v to the text
                ' already stored. Two assignments in one request therefore show both messages, and
                ' only ShowMessage empties the entry.
                ew_AddMessage(msg, v)
                HttpContext.Current.Session("Travel_System_Centralized_Message") = msg
            End Set
        End Property

        ' Failure message
        Public Property FailureMessage() As String
            Get
                Return HttpContext.Current.Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal v As String)
                ' Same append-only pattern as Message, under its own Session key. EditRow and
                ' Page_Main may both add to it within one request.
                Dim msg As String = HttpContext.Current.Session("Travel_System_Centralized_Failure_Message")
                ew_AddMessage(msg, v)
                HttpContext.Current.Session("Travel_System_Centralized_Failure_Message") = msg
            End Set
        End Property

        ' Success message
        Public Property SuccessMessage() As String
            Get
                Return HttpContext.Current.Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal v As String)
                ' Same append-only pattern, used by Page_Main after a successful update just
                ' before redirecting, so the text appears on the page reached next.
                Dim msg As String = HttpContext.Current.Session("Travel_System_Centralized_Success_Message")
                ew_AddMessage(msg, v)
                HttpContext.Current.Session("Travel_System_Centralized_Success_Message") = msg
            End Set
        End Property

        ' Show message
        Public Sub ShowMessage()
            ' Each of the three messages goes through Message_Showing by reference first, so the
            ' hook may rewrite or blank it. A paragraph is written only when the result is
            ' non-empty, and the Session entry is then set to "" so the message appears once.
            Dim sMessage As String = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                HttpContext.Current.Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            Dim sSuccessMessage As String = SuccessMessage
            ' The second argument tells the hook which message it is getting: "" for the general
            ' one, "success" here, and "failure" for the error message below.
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                HttpContext.Current.Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            Dim sErrorMessage As String = FailureMessage
            Message_Showing(sErrorMessage, "failure")
            If ew_NotEmpty(sErrorMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                HttpContext.Current.Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

#End Region

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' The result always ends in "?" or "&", so callers can append "name=value"
                ' directly. For example, with UseTokenInUrl on, the result is the current page,
                ' then "?t=", the table variable and a trailing "&"; with it off, it is just the
                ' current page and "?".
                Dim sUrl As String = ew_CurrentPage() & "?"
                If CompanyApplicationServices.UseTokenInUrl Then sUrl = sUrl & "t=" & CompanyApplicationServices.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Show Page Header
        Public Sub ShowPageHeader()
            ' The header goes through Page_DataRendering by reference before output, so the hook
            ' can supply or change it. Nothing is written when it ends up empty.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>") ' Change to <div>, if necessary
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>") ' Change to <div>, if necessary
        End Sub

        ' Validate page request
        Public Function IsPageRequest() As Boolean
            If CompanyApplicationServices.UseTokenInUrl Then
                ' With tokens in use, a request counts only when its t value equals this table's
                ' TableVar. A non-empty query-string t is checked after the form value and
                ' overrides it. A request with neither value, or with no form object, stays
                ' invalid.
                Dim bValidRequest As Boolean = False
                If ObjForm IsNot Nothing Then
                    bValidRequest = (CompanyApplicationServices.TableVar = ObjForm.GetValue("t"))
                End If
                If ew_Get("t") <> "" Then
                    bValidRequest = (CompanyApplicationServices.TableVar = ew_Get("t"))
                End If
                Return bValidRequest
            Else
                ' Without tokens, every request is accepted.
                Return True
            End If
        End Function

        ' ASP.NET page object
        Public ReadOnly Property AspNetPage() As CompanyApplicationServicesedit
            Get
                ' m_ParentPage holds the ASP.NET page passed to the constructor. The cast gives
                ' typed access to this file's outer page class.
                Return CType(m_ParentPage, CompanyApplicationServicesedit)
            End Get
        End Property

        ' CompanyApplicationServices
        Public Property CompanyApplicationServices() As cCompanyApplicationServices
            Get
                ' The table object is read from and stored on the parent page, not on this object.
                ' Every page object built for the same ASP.NET page therefore shares one instance,
                ' and assigning it here replaces it for all of them.
                Return ParentPage.CompanyApplicationServices
            End Get
            Set(ByVal v As cCompanyApplicationServices)
                ParentPage.CompanyApplicationServices = v
            End Set
        End Property

        ' CompanyApplicationServices_Archive_grid
        Public Property CompanyApplicationServices_Archive_grid() As cCompanyApplicationServices_Archive_grid
            Get
                ' Same delegation as above. ValidateForm replaces this grid through the property
                ' and EditRow replaces it on ParentPage directly; both create a fresh grid each
                ' time they need one and dispose it afterwards.
                Return ParentPage.CompanyApplicationServices_Archive_grid
            End Get
            Set(ByVal v As cCompanyApplicationServices_Archive_grid)
                ParentPage.CompanyApplicationServices_Archive_grid = v
            End Set
        End Property

        ' CompanyApplicationServices_Archive
        Public Property CompanyApplicationServices_Archive() As cCompanyApplicationServices_Archive
            Get
                Return ParentPage.CompanyApplicationServices_Archive
            End Get
            Set(ByVal v As cCompanyApplicationServices_Archive)
                ParentPage.CompanyApplicationServices_Archive = v
            End Set
        End Property

        ' Users
        Public Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal v As cUsers)
                ParentPage.Users = v
            End Set
        End Property

#Region "Page Class Methods"

        '
        ' Page Class Constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' The constructor runs before Page_Init, so the language object, the four table
            ' objects and the connection exist before security and form handling start. Each is
            ' created only when not already present. The archive grid is built with ParentPage,
            ' while the other table objects receive this page object.
            m_ParentPage = APage
            m_Page = Me ' For compatibility with ASP
            m_PageID = "edit" ' Page ID
            m_PageObjName = "CompanyApplicationServices_edit"
            m_PageObjTypeName = "cCompanyApplicationServices_edit"

            ' Create language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Table object (CompanyApplicationServices)
            If CompanyApplicationServices Is Nothing Then CompanyApplicationServices = New cCompanyApplicationServices(Me)

            ' Table object (CompanyApplicationServices_Archive_grid)
            If CompanyApplicationServices_Archive_grid Is Nothing Then CompanyApplicationServices_Archive_grid = New cCompanyApplicationServices_Archive_grid(ParentPage)

            ' Table object (CompanyApplicationServices_Archive)
            If CompanyApplicationServices_Archive Is Nothing Then CompanyApplicationServices_Archive = New cCompanyApplicationServices_Archive(Me)

            ' Table object (Users)
            If Users Is Nothing Then Users = New cUsers(Me)

            ' Table name (for backward compatibility only)
            m_TableName = "CompanyApplicationServices"

            ' Initialize table object
            m_Table = CompanyApplicationServices

            ' Initialize urls
            CurrentTable = CompanyApplicationServices

            ' Open connection
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        ' 
        '  Initialize page object when first page request only
        ' 
        Public Sub Page_Init()
            ' Security runs before ObjForm is created. An unauthenticated or unauthorised request
            ' is therefore redirected before any posted value is read.
            Security = New cAdvancedSecurity(Me)

            ' Check security for current user
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            ' AutoLogin gets one chance to sign the user in. If the user is still not logged in,
            ' Page_Terminate redirects to the login page, and Response.Redirect with a single
            ' argument ends the request, so the statements below are not reached.
            If Not Security.IsLoggedIn() Then

                ' Save current URL as Return URL
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Load permissions for this table
            Security.TablePermission_Loading()
            ' The user level for this table is loaded between the two table-permission hooks. The
            ' login check is then repeated, because loading permissions can leave the user logged
            ' out.
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Check permission
            If Not Security.CanEdit Then
                ' A signed-in user without edit rights is sent back to the list page rather than
                ' to the login page. The URL is still saved first.
                Security.SaveLastUrl()
                Page_Terminate("CompanyApplicationServiceslist.aspx")
            End If

            ' Load user ID
            Security.UserID_Loading()
            ' The loading and loaded hooks run around the user ID load, which itself happens only
            ' for a logged-in user.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Create form object
            ObjForm = New cFormObj()

            ' Call page loading event
            ParentPage.Page_Loading()

            ' Page load event
            Page_Load()
        End Sub

        '
        ' Dispose
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose is the full teardown with no redirect. When the outer Page_Unload calls it,
            ' the hooks run and the connection and all four table objects are disposed, but the
            ' response is left alone.
            Page_Terminate("")
        End Sub

        '
        ' Page_Terminate
        '
        Public Sub Page_Terminate(ByVal url As String)

            ' Page unload event
            Page_Unload()

            ' Global page unloaded event (in userfn*.vb)
            ParentPage.Page_Unloaded()

            ' Page Redirecting event
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()

            ' Clean up table object
            CompanyApplicationServices.Dispose()

            ' Clean up table object
            CompanyApplicationServices_Archive_grid.Dispose()

            ' Clean up table object
            CompanyApplicationServices_Archive.Dispose()

            ' Clean up table object
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(url) Then
                ' Page_Redirecting received the URL by reference above, so it may have changed or
                ' blanked it before this test. The buffered output is cleared so nothing rendered
                ' so far reaches the browser. The redirect then ends the request, so the caller's
                ' remaining code does not run. With an empty URL, control returns to the caller
                ' with the connection and table objects already disposed.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        '
        '  Main Processing
        '
        Public Sub Page_Main()

            ' Load Key from QueryString
            If ew_Get("ComAppServ_ID") <> "" Then
                ' On the first visit the key comes only from the query string. On a post,
                ' LoadFormValues also reads x_ComAppServ_ID from the form.
                CompanyApplicationServices.ComAppServ_ID.QueryStringValue = ew_Get("ComAppServ_ID")
            End If

            ' Process Post Back Form
            If ObjForm.GetValue("a_edit") <> "" Then

                ' Get action
                CompanyApplicationServices.CurrentAction = ObjForm.GetValue("a_edit")

                ' Get the form values
                LoadFormValues()

                ' Set up master detail parameters
                SetUpDetailParms()

                ' Validate form
                If Not ValidateForm() Then
                    ' A validation failure blanks the action, so the Select Case below matches
                    ' neither "I" nor "U" and no load or save happens. The errors from gsFormError
                    ' go to FailureMessage, and RestoreFormValues puts the user's input back into
                    ' the fields.
                    CompanyApplicationServices.CurrentAction = "" ' Form error, reset action
                    FailureMessage = gsFormError
                    CompanyApplicationServices.EventCancelled = True
                    RestoreFormValues() ' Restore form values
                End If
            Else ' Not post back form
                ' Without a posted a_edit, the page only shows the stored record.
                CompanyApplicationServices.CurrentAction = "I" ' Display form
            End If

            ' Check if valid key
            If ew_Empty(CompanyApplicationServices.ComAppServ_ID.CurrentValue) Then

                ' Invalid key, return to list
                Page_Terminate("CompanyApplicationServiceslist.aspx")
            End If

            ' Set up detail parameters
            SetUpDetailParms()

            ' Perform action based on action code
            Dim sReturnUrl As String
            ' Example: a request to this page with ComAppServ_ID=5 gets action "I", and LoadRow
            ' reads row 5 for the form. Submitting the form posts a_edit "U". After validation,
            ' EditRow updates row 5, and Page_Terminate redirects to DetailUrl when a detail table
            ' is current, otherwise to ReturnUrl.
            Select Case CompanyApplicationServices.CurrentAction
                Case "I" ' Get a record to display
                    ' A key that matches no row sends the user back to the list with the NoRecord
                    ' phrase. A query error does the same, because LoadRow reports it as False as
                    ' well.
                    If Not LoadRow() Then ' Load record based on key
                        FailureMessage = Language.Phrase("NoRecord") ' No record
                        Page_Terminate("CompanyApplicationServiceslist.aspx") ' No matching record, return to list
                    End If
                Case "U" ' Update
                    ' The flag is raised before EditRow runs, so it is already set while the
                    ' update and its row events execute.
                    CompanyApplicationServices.SendEmail = True ' Send email on update success
                    If EditRow() Then ' Update record based on key
                        SuccessMessage = Language.Phrase("UpdateSuccess") ' Update success
                        ' After a successful save, the user goes to the detail view when a detail
                        ' table is current, otherwise to the table's return URL.
                        If ew_NotEmpty(CompanyApplicationServices.CurrentDetailTable) Then
                            sReturnUrl = CompanyApplicationServices.DetailUrl
                        Else
                            sReturnUrl = CompanyApplicationServices.ReturnUrl
                        End If
                        Page_Terminate(sReturnUrl) ' Return to caller
                    Else
                        ' On a failed update, EditRow has usually left a FailureMessage already.
                        ' The event is flagged as cancelled, and the posted values are restored so
                        ' the user can correct and resubmit.
                        CompanyApplicationServices.EventCancelled = True ' Event cancelled
                        RestoreFormValues() ' Restore form values if update failed
                    End If
            End Select

            ' Render row
            CompanyApplicationServices.RowType = EW_ROWTYPE_EDIT ' Render edit
            CompanyApplicationServices.ResetAttrs()
            ' Page_Main sets EW_ROWTYPE_EDIT just above, so RenderRow takes its edit branch
            ' whichever action ran, including after failed validation or a failed update.
            RenderRow()
        End Sub

        ' Get upload files
        Public Sub GetUploadFiles()

            ' Get upload data
            Dim confirmPage As Boolean
            ' The form cursor is saved, moved to row 0 to read a_confirm, and then restored. A
            ' caller that is stepping through form rows keeps its position.
            Dim index As Integer = ObjForm.Index
            ObjForm.Index = 0
            confirmPage = ew_NotEmpty(ObjForm.GetValue("a_confirm"))
            ObjForm.Index = index
        End Sub

        ' Load form values
        Public Sub LoadFormValues()

            ' Get the form data
            If Not CompanyApplicationServices.CompanyID.FldIsDetailKey Then
                ' Each field is taken from the posted form unless it is flagged as a detail key. A
                ' flagged field keeps the value set by the master/detail setup, and any posted
                ' value for it is ignored.
                CompanyApplicationServices.CompanyID.FormValue = ObjForm.GetValue("x_CompanyID")
            End If
            If Not CompanyApplicationServices.ApplicationID.FldIsDetailKey Then
                CompanyApplicationServices.ApplicationID.FormValue = ObjForm.GetValue("x_ApplicationID")
            End If
            If Not CompanyApplicationServices.ApplicationServiceID.FldIsDetailKey Then
                CompanyApplicationServices.ApplicationServiceID.FormValue = ObjForm.GetValue("x_ApplicationServiceID")
            End If
            If Not CompanyApplicationServices.FromDate.FldIsDetailKey Then
                CompanyApplicationServices.FromDate.FormValue = ObjForm.GetValue("x_FromDate")
                ' Date fields are converted back from their display form with ew_UnformatDateTime
                ' and code 7, the same code RenderRow formats them with. The conversion runs only
                ' when the form actually carries the field.
                If ObjForm.HasValue("x_FromDate") Then CompanyApplicationServices.FromDate.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.FromDate.CurrentValue, 7)
            End If
            If Not CompanyApplicationServices.ToDate.FldIsDetailKey Then
                CompanyApplicationServices.ToDate.FormValue = ObjForm.GetValue("x_ToDate")
                If ObjForm.HasValue("x_ToDate") Then CompanyApplicationServices.ToDate.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.ToDate.CurrentValue, 7)
            End If
            If Not CompanyApplicationServices.IsActive.FldIsDetailKey Then
                CompanyApplicationServices.IsActive.FormValue = ObjForm.GetValue("x_IsActive")
            End If
            If Not CompanyApplicationServices.Price.FldIsDetailKey Then
                CompanyApplicationServices.Price.FormValue = ObjForm.GetValue("x_Price")
            End If
            If Not CompanyApplicationServices.CurrencyID.FldIsDetailKey Then
                CompanyApplicationServices.CurrencyID.FormValue = ObjForm.GetValue("x_CurrencyID")
            End If
            If Not CompanyApplicationServices.IsPaid.FldIsDetailKey Then
                CompanyApplicationServices.IsPaid.FormValue = ObjForm.GetValue("x_IsPaid")
            End If
            If Not CompanyApplicationServices.PayDate.FldIsDetailKey Then
                CompanyApplicationServices.PayDate.FormValue = ObjForm.GetValue("x_PayDate")
                If ObjForm.HasValue("x_PayDate") Then CompanyApplicationServices.PayDate.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.PayDate.CurrentValue, 7)
            End If
            If Not CompanyApplicationServices.zEmail.FldIsDetailKey Then
                CompanyApplicationServices.zEmail.FormValue = ObjForm.GetValue("x_zEmail")
            End If
            If Not CompanyApplicationServices.Notes.FldIsDetailKey Then
                CompanyApplicationServices.Notes.FormValue = ObjForm.GetValue("x_Notes")
            End If
            If Not CompanyApplicationServices.UserID_Add.FldIsDetailKey Then
                CompanyApplicationServices.UserID_Add.FormValue = ObjForm.GetValue("x_UserID_Add")
            End If
            If Not CompanyApplicationServices.Date_Add.FldIsDetailKey Then
                CompanyApplicationServices.Date_Add.FormValue = ObjForm.GetValue("x_Date_Add")
                ' Date_Add and Date_Edit use code 11, matching how RenderRow formats those two
                ' fields for display.
                If ObjForm.HasValue("x_Date_Add") Then CompanyApplicationServices.Date_Add.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.Date_Add.CurrentValue, 11)
            End If
            If Not CompanyApplicationServices.UserID_Edit.FldIsDetailKey Then
                CompanyApplicationServices.UserID_Edit.FormValue = ObjForm.GetValue("x_UserID_Edit")
            End If
            If Not CompanyApplicationServices.Date_Edit.FldIsDetailKey Then
                CompanyApplicationServices.Date_Edit.FormValue = ObjForm.GetValue("x_Date_Edit")
                If ObjForm.HasValue("x_Date_Edit") Then CompanyApplicationServices.Date_Edit.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.Date_Edit.CurrentValue, 11)
            End If
            If Not CompanyApplicationServices.ComAppServ_ID.FldIsDetailKey Then
                CompanyApplicationServices.ComAppServ_ID.FormValue = ObjForm.GetValue("x_ComAppServ_ID")
            End If
        End Sub

        ' Restore form values
        Public Sub RestoreFormValues()
            ' LoadRow runs first, and each field's posted FormValue then overwrites the loaded
            ' CurrentValue. The re-shown form therefore carries the user's input; reversing the
            ' order would show the stored row instead and lose what was typed.
            LoadRow()
            CompanyApplicationServices.CompanyID.CurrentValue = CompanyApplicationServices.CompanyID.FormValue
            CompanyApplicationServices.ApplicationID.CurrentValue = CompanyApplicationServices.ApplicationID.FormValue
            CompanyApplicationServices.ApplicationServiceID.CurrentValue = CompanyApplicationServices.ApplicationServiceID.FormValue
            CompanyApplicationServices.FromDate.CurrentValue = CompanyApplicationServices.FromDate.FormValue
            ' Dates are unformatted with the same codes LoadFormValues uses: 7 for FromDate,
            ' ToDate and PayDate, and 11 for Date_Add and Date_Edit.
            CompanyApplicationServices.FromDate.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.FromDate.CurrentValue, 7)
            CompanyApplicationServices.ToDate.CurrentValue = CompanyApplicationServices.ToDate.FormValue
            CompanyApplicationServices.ToDate.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.ToDate.CurrentValue, 7)
            CompanyApplicationServices.IsActive.CurrentValue = CompanyApplicationServices.IsActive.FormValue
            CompanyApplicationServices.Price.CurrentValue = CompanyApplicationServices.Price.FormValue
            CompanyApplicationServices.CurrencyID.CurrentValue = CompanyApplicationServices.CurrencyID.FormValue
            CompanyApplicationServices.IsPaid.CurrentValue = CompanyApplicationServices.IsPaid.FormValue
            CompanyApplicationServices.PayDate.CurrentValue = CompanyApplicationServices.PayDate.FormValue
            CompanyApplicationServices.PayDate.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.PayDate.CurrentValue, 7)
            CompanyApplicationServices.zEmail.CurrentValue = CompanyApplicationServices.zEmail.FormValue
            CompanyApplicationServices.Notes.CurrentValue = CompanyApplicationServices.Notes.FormValue
            CompanyApplicationServices.UserID_Add.CurrentValue = CompanyApplicationServices.UserID_Add.FormValue
            CompanyApplicationServices.Date_Add.CurrentValue = CompanyApplicationServices.Date_Add.FormValue
            CompanyApplicationServices.Date_Add.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.Date_Add.CurrentValue, 11)
            CompanyApplicationServices.UserID_Edit.CurrentValue = CompanyApplicationServices.UserID_Edit.FormValue
            CompanyApplicationServices.Date_Edit.CurrentValue = CompanyApplicationServices.Date_Edit.FormValue
            CompanyApplicationServices.Date_Edit.CurrentValue = ew_UnformatDateTime(CompanyApplicationServices.Date_Edit.CurrentValue, 11)
            CompanyApplicationServices.ComAppServ_ID.CurrentValue = CompanyApplicationServices.ComAppServ_ID.FormValue
        End Sub

        '
        '  Load row based on key values
        '
        Public Function LoadRow() As Boolean
            ' Returns False both when no row matches the key and when the query throws. The Catch
            ' keeps no exception detail, so callers cannot tell the two cases apart.
            Dim rs As SqlClient.SqlDataReader = Nothing
            Dim sSql As String = CompanyApplicationServices.KeyFilter
            ' Row_Selecting receives the key filter before it becomes CurrentFilter.
            ' CompanyApplicationServices.SQL then builds the full select from that filter.
            CompanyApplicationServices.Row_Selecting(sSql)
            CompanyApplicationServices.CurrentFilter = sSql

            ' Load SQL based on filter
            Dim sql As String = CompanyApplicationServices.SQL
            Try
                ' Finally closes the temp reader on every exit path, including the Return
                ' statements inside Try and the Catch.
                rs = Conn.GetTempDataReader(sql)
                If rs.Read = False Then
                    Return False
                Else
                    LoadRowValues(rs) ' Load row values
                    Return True
                End If
            Catch
                Return False
            Finally

                ' Close recordset
                Conn.CloseTempDataReader()
            End Try
        End Function

        '
        '  Load row values from recordset
        '
        Public Sub LoadRowValues(ByRef dr As SqlClient.SqlDataReader)
            ' A Nothing reader leaves every field value as it was.
            If dr Is Nothing Then Exit Sub

            ' Call Row Selected event
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            ' Row_Selected gets the row dictionary before its values are copied into the fields.
            ' Changes a handler makes to that same dictionary therefore show up in the DbValues
            ' below.
            CompanyApplicationServices.Row_Selected(row)
            CompanyApplicationServices.ComAppServ_ID.DbValue = row("ComAppServ_ID")
            CompanyApplicationServices.CompanyID.DbValue = row("CompanyID")
            CompanyApplicationServices.ApplicationID.DbValue = row("ApplicationID")
            CompanyApplicationServices.ApplicationServiceID.DbValue = row("ApplicationServiceID")
            CompanyApplicationServices.FromDate.DbValue = row("FromDate")
            CompanyApplicationServices.ToDate.DbValue = row("ToDate")
            ' Flags are stored as the strings "1" and "0". These are the values the view branch of
            ' RenderRow compares against and the keys of the Yes/No options in the edit branch.
            CompanyApplicationServices.IsActive.DbValue = IIf(ew_ConvertToBool(row("IsActive")), "1", "0")
            CompanyApplicationServices.Price.DbValue = row("Price")
            CompanyApplicationServices.CurrencyID.DbValue = row("CurrencyID")
            CompanyApplicationServices.IsPaid.DbValue = IIf(ew_ConvertToBool(row("IsPaid")), "1", "0")
            CompanyApplicationServices.PayDate.DbValue = row("PayDate")
            ' The zEmail field is filled from the Email column.
            CompanyApplicationServices.zEmail.DbValue = row("Email")
            CompanyApplicationServices.Notes.DbValue = row("Notes")
            CompanyApplicationServices.UserID_Add.DbValue = row("UserID_Add")
            CompanyApplicationServices.Date_Add.DbValue = row("Date_Add")
            CompanyApplicationServices.UserID_Edit.DbValue = row("UserID_Edit")
            CompanyApplicationServices.Date_Edit.DbValue = row("Date_Edit")
        End Sub

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            CompanyApplicationServices.Row_Rendering()

            '
            '  Render view codes
            '
            If CompanyApplicationServices.RowType = EW_ROWTYPE_VIEW Then  ' View row

                ' CompanyID
                If ew_NotEmpty(CompanyApplicationServices.CompanyID.CurrentValue) Then
                    ' Lookup pattern shared by CompanyID, ApplicationID, ApplicationServiceID,
                    ' CurrencyID and the two user fields. The display column is selected for the
                    ' current ID and shown if a row is found; otherwise the raw ID is shown. An
                    ' empty ID shows DBNull. For example, a CompanyID with no row in Company
                    ' displays the ID itself.
                    sFilterWrk = "[CompanyID] = '" & ew_AdjustSql(CompanyApplicationServices.CompanyID.CurrentValue) & "'"
                    sSqlWrk = "SELECT [Name_Unused] FROM [dbo].[Company]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk += " AND "
                        ' With the single filter used here, the query becomes the base SELECT
                        ' followed by " WHERE ([CompanyID] = 'v') ORDER BY [Name_Unused] Asc",
                        ' where v is the current value after ew_AdjustSql.
                        sWhereWrk &= "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk &= " WHERE " & sWhereWrk
                    End If
                    sSqlWrk &= " ORDER BY [Name_Unused] Asc"
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    ' Only the first row read is used. The ORDER BY decides which display value
                    ' wins if several rows match.
                    If drWrk.Read Then
                        CompanyApplicationServices.CompanyID.ViewValue = drWrk("Name_Unused")
                    Else
                        CompanyApplicationServices.CompanyID.ViewValue = CompanyApplicationServices.CompanyID.CurrentValue
                    End If
                    ' The temp reader is closed before the next field opens another one through
                    ' the same connection call.
                    Conn.CloseTempDataReader()
                Else
                    CompanyApplicationServices.CompanyID.ViewValue = DBNull.Value
                End If
                CompanyApplicationServices.CompanyID.ViewCustomAttributes = ""

                ' ApplicationID
                If ew_NotEmpty(CompanyApplicationServices.ApplicationID.CurrentValue) Then
                    sFilterWrk = "[ApplicationID] = '" & ew_AdjustSql(CompanyApplicationServices.ApplicationID.CurrentValue) & "'"
                    sSqlWrk = "SELECT [ApplicationName] FROM [dbo].[Application]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk += " AND "
                        sWhereWrk &= "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk &= " WHERE " & sWhereWrk
                    End If
                    sSqlWrk &= " ORDER BY [ApplicationName] Asc"
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read Then
                        CompanyApplicationServices.ApplicationID.ViewValue = drWrk("ApplicationName")
                    Else
                        CompanyApplicationServices.ApplicationID.ViewValue = CompanyApplicationServices.ApplicationID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    CompanyApplicationServices.ApplicationID.ViewValue = DBNull.Value
                End If
                CompanyApplicationServices.ApplicationID.ViewCustomAttributes = ""

                ' ApplicationServiceID
                If ew_NotEmpty(CompanyApplicationServices.ApplicationServiceID.CurrentValue) Then
                    sFilterWrk = "[ApplicationServiceID] = '" & ew_AdjustSql(CompanyApplicationServices.ApplicationServiceID.CurrentValue) & "'"
                    sSqlWrk = "SELECT [ServiceName] FROM [dbo].[ApplicationServices]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk += " AND "
                        sWhereWrk &= "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk &= " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read Then
                        CompanyApplicationServices.ApplicationServiceID.ViewValue = drWrk("ServiceName")
                    Else
                        CompanyApplicationServices.ApplicationServiceID.ViewValue = CompanyApplicationServices.ApplicationServiceID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    CompanyApplicationServices.ApplicationServiceID.ViewValue = DBNull.Value
                End If
                CompanyApplicationServices.ApplicationServiceID.ViewCustomAttributes = ""

                ' FromDate
                CompanyApplicationServices.FromDate.ViewValue = CompanyApplicationServices.FromDate.CurrentValue
                ' The stored date is copied and then formatted for display with code 7. Date_Add
                ' and Date_Edit below use code 11.
                CompanyApplicationServices.FromDate.ViewValue = ew_FormatDateTime(CompanyApplicationServices.FromDate.ViewValue, 7)
                CompanyApplicationServices.FromDate.ViewCustomAttributes = ""

                ' ToDate
                CompanyApplicationServices.ToDate.ViewValue = CompanyApplicationServices.ToDate.CurrentValue
                CompanyApplicationServices.ToDate.ViewValue = ew_FormatDateTime(CompanyApplicationServices.ToDate.ViewValue, 7)
                CompanyApplicationServices.ToDate.ViewCustomAttributes = ""

                ' IsActive
                If Convert.ToString(CompanyApplicationServices.IsActive.CurrentValue) = "1" Then
                    ' Any value other than "1", including an empty one, shows the second caption.
                    ' Captions fall back to "Y" and "N" when the field has no tag caption.
                    CompanyApplicationServices.IsActive.ViewValue = IIf(CompanyApplicationServices.IsActive.FldTagCaption(1) <> "", CompanyApplicationServices.IsActive.FldTagCaption(1), "Y")
                Else
                    CompanyApplicationServices.IsActive.ViewValue = IIf(CompanyApplicationServices.IsActive.FldTagCaption(2) <> "", CompanyApplicationServices.IsActive.FldTagCaption(2), "N")
                End If
                CompanyApplicationServices.IsActive.ViewCustomAttributes = ""

                ' Price
                CompanyApplicationServices.Price.ViewValue = CompanyApplicationServices.Price.CurrentValue
                ' Price is shown as stored, with no number formatting applied here.
                CompanyApplicationServices.Price.ViewCustomAttributes = ""

                ' CurrencyID
                If ew_NotEmpty(CompanyApplicationServices.CurrencyID.CurrentValue) Then
                    sFilterWrk = "[CurrencyID] = '" & ew_AdjustSql(CompanyApplicationServices.CurrencyID.CurrentValue) & "'"
                    sSqlWrk = "SELECT [Name_Unused] FROM [dbo].[Currency]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk += " AND "
                        sWhereWrk &= "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk &= " WHERE " & sWhereWrk
                    End If
                    sSqlWrk &= " ORDER BY [Name_Unused] Asc"
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read Then
                        CompanyApplicationServices.CurrencyID.ViewValue = drWrk("Name_Unused")
                    Else
                        CompanyApplicationServices.CurrencyID.ViewValue = CompanyApplicationServices.CurrencyID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    CompanyApplicationServices.CurrencyID.ViewValue = DBNull.Value
                End If
                CompanyApplicationServices.CurrencyID.ViewCustomAttributes = ""

                ' IsPaid
                If Convert.ToString(CompanyApplicationServices.IsPaid.CurrentValue) = "1" Then
                    CompanyApplicationServices.IsPaid.ViewValue = IIf(CompanyApplicationServices.IsPaid.FldTagCaption(1) <> "", CompanyApplicationServices.IsPaid.FldTagCaption(1), "Y")
                Else
                    CompanyApplicationServices.IsPaid.ViewValue = IIf(CompanyApplicationServices.IsPaid.FldTagCaption(2) <> "", CompanyApplicationServices.IsPaid.FldTagCaption(2), "N")
                End If
                CompanyApplicationServices.IsPaid.ViewCustomAttributes = ""

                ' PayDate
                CompanyApplicationServices.PayDate.ViewValue = CompanyApplicationServices.PayDate.CurrentValue
                CompanyApplicationServices.PayDate.ViewValue = ew_FormatDateTime(CompanyApplicationServices.PayDate.ViewValue, 7)
                CompanyApplicationServices.PayDate.ViewCustomAttributes = ""

                ' zEmail
                CompanyApplicationServices.zEmail.ViewValue = CompanyApplicationServices.zEmail.CurrentValue
                CompanyApplicationServices.zEmail.ViewCustomAttributes = ""

                ' Notes
                CompanyApplicationServices.Notes.ViewValue = CompanyApplicationServices.Notes.CurrentValue
                CompanyApplicationServices.Notes.ViewCustomAttributes = ""

                ' UserID_Add
                If ew_NotEmpty(CompanyApplicationServices.UserID_Add.CurrentValue) Then
                    ' Both user fields look up FullName in Users by UserID, with no ORDER BY.
                    sFilterWrk = "[UserID] = '" & ew_AdjustSql(CompanyApplicationServices.UserID_Add.CurrentValue) & "'"
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk += " AND "
                        sWhereWrk &= "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk &= " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read Then
                        CompanyApplicationServices.UserID_Add.ViewValue = drWrk("FullName")
                    Else
                        CompanyApplicationServices.UserID_Add.ViewValue = CompanyApplicationServices.UserID_Add.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    CompanyApplicationServices.UserID_Add.ViewValue = DBNull.Value
                End If
                CompanyApplicationServices.UserID_Add.ViewCustomAttributes = ""

                ' Date_Add
                CompanyApplicationServices.Date_Add.ViewValue = CompanyApplicationServices.Date_Add.CurrentValue
                CompanyApplicationServices.Date_Add.ViewValue = ew_FormatDateTime(CompanyApplicationServices.Date_Add.ViewValue, 11)
                CompanyApplicationServices.Date_Add.ViewCustomAttributes = ""

                ' UserID_Edit
                If ew_NotEmpty(CompanyApplicationServices.UserID_Edit.CurrentValue) Then
                    sFilterWrk = "[UserID] = '" & ew_AdjustSql(CompanyApplicationServices.UserID_Edit.CurrentValue) & "'"
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk += " AND "
                        sWhereWrk &= "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk &= " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read Then
                        CompanyApplicationServices.UserID_Edit.ViewValue = drWrk("FullName")
                    Else
                        CompanyApplicationServices.UserID_Edit.ViewValue = CompanyApplicationServices.UserID_Edit.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    CompanyApplicationServices.UserID_Edit.ViewValue = DBNull.Value
                End If
                CompanyApplicationServices.UserID_Edit.ViewCustomAttributes = ""

                ' Date_Edit
                CompanyApplicationServices.Date_Edit.ViewValue = CompanyApplicationServices.Date_Edit.CurrentValue
                CompanyApplicationServices.Date_Edit.ViewValue = ew_FormatDateTime(CompanyApplicationServices.Date_Edit.ViewValue, 11)
                CompanyApplicationServices.Date_Edit.ViewCustomAttributes = ""

                '
                '  Render link codes
                '

                ' CompanyID
                CompanyApplicationServices.CompanyID.LinkCustomAttributes = ""
                ' The view branch clears the link, href and tooltip values of every field, so no
                ' field renders as a link or with a tooltip.
                CompanyApplicationServices.CompanyID.HrefValue = ""
                CompanyApplicationServices.CompanyID.TooltipValue = ""

                ' ApplicationID
                CompanyApplicationServices.ApplicationID.LinkCustomAttributes = ""
                CompanyApplicationServices.ApplicationID.HrefValue = ""
                CompanyApplicationServices.ApplicationID.TooltipValue = ""

                ' ApplicationServiceID
                CompanyApplicationServices.ApplicationServiceID.LinkCustomAttributes = ""
                CompanyApplicationServices.ApplicationServiceID.HrefValue = ""
                CompanyApplicationServices.ApplicationServiceID.TooltipValue = ""

                ' FromDate
                CompanyApplicationServices.FromDate.LinkCustomAttributes = ""
                CompanyApplicationServices.FromDate.HrefValue = ""
                CompanyApplicationServices.FromDate.TooltipValue = ""

                ' ToDate
                CompanyApplicationServices.ToDate.LinkCustomAttributes = ""
                CompanyApplicationServices.ToDate.HrefValue = ""
                CompanyApplicationServices.ToDate.TooltipValue = ""

                ' IsActive
                CompanyApplicationServices.IsActive.LinkCustomAttributes = ""
                CompanyApplicationServices.IsActive.HrefValue = ""
                CompanyApplicationServices.IsActive.TooltipValue = ""

                ' Price
                CompanyApplicationServices.Price.LinkCustomAttributes = ""
                CompanyApplicationServices.Price.HrefValue = ""
                CompanyApplicationServices.Price.TooltipValue = ""

                ' CurrencyID
                CompanyApplicationServices.CurrencyID.LinkCustomAttributes = ""
                CompanyApplicationServices.CurrencyID.HrefValue = ""
                CompanyApplicationServices.CurrencyID.TooltipValue = ""

                ' IsPaid
                CompanyApplicationServices.IsPaid.LinkCustomAttributes = ""
                CompanyApplicationServices.IsPaid.HrefValue = ""
                CompanyApplicationServices.IsPaid.TooltipValue = ""

                ' PayDate
                CompanyApplicationServices.PayDate.LinkCustomAttributes = ""
                CompanyApplicationServices.PayDate.HrefValue = ""
                CompanyApplicationServices.PayDate.TooltipValue = ""

                ' zEmail
                CompanyApplicationServices.zEmail.LinkCustomAttributes = ""
                CompanyApplicationServices.zEmail.HrefValue = ""
                CompanyApplicationServices.zEmail.TooltipValue = ""

                ' Notes
                CompanyApplicationServices.Notes.LinkCustomAttributes = ""
                CompanyApplicationServices.Notes.HrefValue = ""
                CompanyApplicationServices.Notes.TooltipValue = ""

                ' UserID_Add
                CompanyApplicationServices.UserID_Add.LinkCustomAttributes = ""
                CompanyApplicationServices.UserID_Add.HrefValue = ""
                CompanyApplicationServices.UserID_Add.TooltipValue = ""

                ' Date_Add
                CompanyApplicationServices.Date_Add.LinkCustomAttributes = ""
                CompanyApplicationServices.Date_Add.HrefValue = ""
                CompanyApplicationServices.Date_Add.TooltipValue = ""

                ' UserID_Edit
                CompanyApplicationServices.UserID_Edit.LinkCustomAttributes = ""
                CompanyApplicationServices.UserID_Edit.HrefValue = ""
                CompanyApplicationServices.UserID_Edit.TooltipValue = ""

                ' Date_Edit
                CompanyApplicationServices.Date_Edit.LinkCustomAttributes = ""
                CompanyApplicationServices.Date_Edit.HrefValue = ""
                CompanyApplicationServices.Date_Edit.TooltipValue = ""

                '
                '  Render edit codes
                '
            ElseIf CompanyApplicationServices.RowType = EW_ROWTYPE_EDIT Then  ' Edit row

                ' CompanyID
                CompanyApplicationServices.CompanyID.EditCustomAttributes = ""
                ' CompanyID gets the full Company list. The empty filter leaves out the WHERE
                ' clause, so every row is returned, sorted by Name_Unused.
                sFilterWrk = ""
                ' Each option query returns the same six columns: the ID, DispFld as the caption,
                ' three empty extra display columns, and SelectFilterFld.
                sSqlWrk = "SELECT [CompanyID], [Name_Unused] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Company]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk &= " AND "
                    sWhereWrk &= "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk &= " WHERE " & sWhereWrk
                End If
                sSqlWrk &= " ORDER BY [Name_Unused] Asc"
                alwrk = Conn.GetRows(sSqlWrk)
                ' A placeholder is inserted at index 0 with an empty value and the PleaseSelect
                ' caption. The first entry of the list therefore stands for no selection, and
                ' ValidateForm rejects it as an empty required field.
                alwrk.Insert(0, New OrderedDictionary)
                CType(alwrk(0), OrderedDictionary).Add("0", "")
                CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                CompanyApplicationServices.CompanyID.EditValue = alwrk

                ' ApplicationID
                CompanyApplicationServices.ApplicationID.EditCustomAttributes = ""
                ' ApplicationID lists only the application currently chosen. With no current
                ' value, the filter "0=1" matches nothing and the list holds only the placeholder.
                If Convert.ToString(CompanyApplicationServices.ApplicationID.CurrentValue) = "" Then
                    sFilterWrk = "0=1"
                Else
                    sFilterWrk = "[ApplicationID] = '" & ew_AdjustSql(CompanyApplicationServices.ApplicationID.CurrentValue) & "'"
                End If
                sSqlWrk = "SELECT [ApplicationID], [ApplicationName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Application]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk &= " AND "
                    sWhereWrk &= "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk &= " WHERE " & sWhereWrk
                End If
                sSqlWrk &= " ORDER BY [ApplicationName] Asc"
                alwrk = Conn.GetRows(sSqlWrk)
                alwrk.Insert(0, New OrderedDictionary)
                CType(alwrk(0), OrderedDictionary).Add("0", "")
                CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                CompanyApplicationServices.ApplicationID.EditValue = alwrk

                ' ApplicationServiceID
                CompanyApplicationServices.ApplicationServiceID.EditCustomAttributes = ""
                If Convert.ToString(CompanyApplicationServices.ApplicationServiceID.CurrentValue) = "" Then
                    sFilterWrk = "0=1"
                Else
                    sFilterWrk = "[ApplicationServiceID] = '" & ew_AdjustSql(CompanyApplicationServices.ApplicationServiceID.CurrentValue) & "'"
                End If
                ' Service options also return their ApplicationID as SelectFilterFld, pairing each
                ' service with its application. Like ApplicationID, the list is limited to the
                ' current value.
                sSqlWrk = "SELECT [ApplicationServiceID], [ServiceName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], [ApplicationID] AS [SelectFilterFld] FROM [dbo].[ApplicationServices]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk &= " AND "
                    sWhereWrk &= "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk &= " WHERE " & sWhereWrk
                End If
                alwrk = Conn.GetRows(sSqlWrk)
                alwrk.Insert(0, New OrderedDictionary)
                CType(alwrk(0), OrderedDictionary).Add("0", "")
                CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                ' This placeholder gets a third entry "2" left empty, one more than the CompanyID,
                ' ApplicationID and CurrencyID placeholders.
                CType(alwrk(0), OrderedDictionary).Add("2", "")
                CompanyApplicationServices.ApplicationServiceID.EditValue = alwrk

                ' FromDate
                CompanyApplicationServices.FromDate.EditCustomAttributes = ""
                ' Date edit values are formatted with code 7, the same code LoadFormValues and
                ' EditRow pass to ew_UnformatDateTime when reading the posted value back.
                CompanyApplicationServices.FromDate.EditValue = ew_FormatDateTime(CompanyApplicationServices.FromDate.CurrentValue, 7)

                ' ToDate
                CompanyApplicationServices.ToDate.EditCustomAttributes = ""
                CompanyApplicationServices.ToDate.EditValue = ew_FormatDateTime(CompanyApplicationServices.ToDate.CurrentValue, 7)

                ' IsActive
                CompanyApplicationServices.IsActive.EditCustomAttributes = ""
                alwrk = New ArrayList
                odwrk = New OrderedDictionary
                ' Yes/No options are built by hand: value "1" first, then "0", matching the
                ' strings LoadRowValues stores. Captions fall back to "Yes" and "No" here, unlike
                ' the "Y"/"N" fallback in the view branch.
                odwrk.Add("0", "1")
                odwrk.Add("1", IIf(ew_NotEmpty(CompanyApplicationServices.IsActive.FldTagCaption(1)), CompanyApplicationServices.IsActive.FldTagCaption(1), "Yes"))
                alwrk.Add(odwrk)
                odwrk = New OrderedDictionary
                odwrk.Add("0", "0")
                odwrk.Add("1", IIf(ew_NotEmpty(CompanyApplicationServices.IsActive.FldTagCaption(2)), CompanyApplicationServices.IsActive.FldTagCaption(2), "No"))
                alwrk.Add(odwrk)
                CompanyApplicationServices.IsActive.EditValue = alwrk

                ' Price
                CompanyApplicationServices.Price.EditCustomAttributes = ""
                ' Price, zEmail and Notes pass through ew_HtmlEncode before becoming edit values;
                ' the date edit values above do not.
                CompanyApplicationServices.Price.EditValue = ew_HtmlEncode(CompanyApplicationServices.Price.CurrentValue)

                ' CurrencyID
                CompanyApplicationServices.CurrencyID.EditCustomAttributes = ""
                sFilterWrk = ""
                sSqlWrk = "SELECT [CurrencyID], [Name_Unused] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Currency]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk &= " AND "
                    sWhereWrk &= "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk &= " WHERE " & sWhereWrk
                End If
                sSqlWrk &= " ORDER BY [Name_Unused] Asc"
                alwrk = Conn.GetRows(sSqlWrk)
                alwrk.Insert(0, New OrderedDictionary)
                CType(alwrk(0), OrderedDictionary).Add("0", "")
                CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                CompanyApplicationServices.CurrencyID.EditValue = alwrk

                ' IsPaid
                CompanyApplicationServices.IsPaid.EditCustomAttributes = ""
                alwrk = New ArrayList
                odwrk = New OrderedDictionary
                odwrk.Add("0", "1")
                odwrk.Add("1", IIf(ew_NotEmpty(CompanyApplicationServices.IsPaid.FldTagCaption(1)), CompanyApplicationServices.IsPaid.FldTagCaption(1), "Yes"))
                alwrk.Add(odwrk)
                odwrk = New OrderedDictionary
                odwrk.Add("0", "0")
                odwrk.Add("1", IIf(ew_NotEmpty(CompanyApplicationServices.IsPaid.FldTagCaption(2)), CompanyApplicationServices.IsPaid.FldTagCaption(2), "No"))
                alwrk.Add(odwrk)
                CompanyApplicationServices.IsPaid.EditValue = alwrk

                ' PayDate
                CompanyApplicationServices.PayDate.EditCustomAttributes = ""
                CompanyApplicationServices.PayDate.EditValue = ew_FormatDateTime(CompanyApplicationServices.PayDate.CurrentValue, 7)

                ' zEmail
                CompanyApplicationServices.zEmail.EditCustomAttributes = ""
                CompanyApplicationServices.zEmail.EditValue = ew_HtmlEncode(CompanyApplicationServices.zEmail.CurrentValue)

                ' Notes
                CompanyApplicationServices.Notes.EditCustomAttributes = ""
                ' Notes is the last field given an EditValue. UserID_Add, Date_Add, UserID_Edit
                ' and Date_Edit get none, and EditRow sets UserID_Edit and Date_Edit itself on
                ' save.
                CompanyApplicationServices.Notes.EditValue = ew_HtmlEncode(CompanyApplicationServices.Notes.CurrentValue)

                ' Edit refer script
                ' CompanyID

                CompanyApplicationServices.CompanyID.HrefValue = ""

                ' ApplicationID
                CompanyApplicationServices.ApplicationID.HrefValue = ""

                ' ApplicationServiceID
                CompanyApplicationServices.ApplicationServiceID.HrefValue = ""

                ' FromDate
                CompanyApplicationServices.FromDate.HrefValue = ""

                ' ToDate
                CompanyApplicationServices.ToDate.HrefValue = ""

                ' IsActive
                CompanyApplicationServices.IsActive.HrefValue = ""

                ' Price
                CompanyApplicationServices.Price.HrefValue = ""

                ' CurrencyID
                CompanyApplicationServices.CurrencyID.HrefValue = ""

                ' IsPaid
                CompanyApplicationServices.IsPaid.HrefValue = ""

                ' PayDate
                CompanyApplicationServices.PayDate.HrefValue = ""

                ' zEmail
                CompanyApplicationServices.zEmail.HrefValue = ""

                ' Notes
                CompanyApplicationServices.Notes.HrefValue = ""

                ' UserID_Add
                CompanyApplicationServices.UserID_Add.HrefValue = ""

                ' Date_Add
                CompanyApplicationServices.Date_Add.HrefValue = ""

                ' UserID_Edit
                CompanyApplicationServices.UserID_Edit.HrefValue = ""

                ' Date_Edit
                CompanyApplicationServices.Date_Edit.HrefValue = ""
            End If
            ' Field titles are prepared only for add, edit and search rows. Page_Main sets
            ' EW_ROWTYPE_EDIT before calling RenderRow, so they are set up on this page's normal
            ' path.
            If CompanyApplicationServices.RowType = EW_ROWTYPE_ADD OrElse CompanyApplicationServices.RowType = EW_ROWTYPE_EDIT OrElse CompanyApplicationServices.RowType = EW_ROWTYPE_SEARCH Then  ' Add / Edit / Search row
                CompanyApplicationServices.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            If CompanyApplicationServices.RowType <> EW_ROWTYPE_AGGREGATEINIT Then CompanyApplicationServices.Row_Rendered()
        End Sub

        ' Validate form
        Public Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""

            ' Check field required
            If ew_Empty(CompanyApplicationServices.CompanyID.FormValue) Then
                ' Each failed check appends to gsFormError through ew_AddMessage instead of
                ' stopping, so the user sees every problem at once. For example, an empty
                ' CompanyID and an empty Price give two entries, each made of the
                ' EnterRequiredField phrase, " - " and the field caption.
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.CompanyID.FldCaption)
            End If
            If ew_Empty(CompanyApplicationServices.ApplicationID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.ApplicationID.FldCaption)
            End If
            If ew_Empty(CompanyApplicationServices.ApplicationServiceID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.ApplicationServiceID.FldCaption)
            End If
            If ew_Empty(CompanyApplicationServices.FromDate.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.FromDate.FldCaption)
            End If
            ' The format check runs independently of the required check above. A non-empty date
            ' that fails ew_CheckEuroDate adds the field's own FldErrMsg.
            If Not ew_CheckEuroDate(CompanyApplicationServices.FromDate.FormValue) Then
                ew_AddMessage(gsFormError, CompanyApplicationServices.FromDate.FldErrMsg())
            End If
            If ew_Empty(CompanyApplicationServices.ToDate.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.ToDate.FldCaption)
            End If
            If Not ew_CheckEuroDate(CompanyApplicationServices.ToDate.FormValue) Then
                ew_AddMessage(gsFormError, CompanyApplicationServices.ToDate.FldErrMsg())
            End If
            If ew_Empty(CompanyApplicationServices.Price.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.Price.FldCaption)
            End If
            ' Price must also pass ew_CheckNumber, not just be present.
            If Not ew_CheckNumber(CompanyApplicationServices.Price.FormValue) Then
                ew_AddMessage(gsFormError, CompanyApplicationServices.Price.FldErrMsg())
            End If
            If ew_Empty(CompanyApplicationServices.CurrencyID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.CurrencyID.FldCaption)
            End If
            If ew_Empty(CompanyApplicationServices.PayDate.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.PayDate.FldCaption)
            End If
            If Not ew_CheckEuroDate(CompanyApplicationServices.PayDate.FormValue) Then
                ew_AddMessage(gsFormError, CompanyApplicationServices.PayDate.FldErrMsg())
            End If
            ' zEmail is the last required field. IsActive, IsPaid, Notes and the audit fields are
            ' not checked here.
            If ew_Empty(CompanyApplicationServices.zEmail.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & CompanyApplicationServices.zEmail.FldCaption)
            End If

            ' Validate detail grid
            If CompanyApplicationServices.CurrentDetailTable = "CompanyApplicationServices_Archive" AndAlso CompanyApplicationServices_Archive.DetailEdit Then
                ' The detail grid is validated only when the archive table is the current detail
                ' table and allows detail editing. A fresh grid object is created and disposed
                ' straight after the check.
                CompanyApplicationServices_Archive_grid = New cCompanyApplicationServices_Archive_grid(ParentPage)
                CompanyApplicationServices_Archive_grid.ValidateGridForm()
                CompanyApplicationServices_Archive_grid.Dispose()
            End If

            ' Return validate result
            ValidateForm = ew_Empty(gsFormError)

            ' Call Form_CustomValidate event
            Dim sFormCustomError As String = ""
            ' AndAlso skips Form_CustomValidate when the built-in checks have already failed, so
            ' sFormCustomError stays empty and the hook sees only forms that passed. Any message
            ' the hook returns is appended to gsFormError, which Page_Main copies into
            ' FailureMessage.
            ValidateForm = ValidateForm AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return ValidateForm
        End Function

        ' Perform update based on key values
        Public Function EditRow() As Boolean
            ' Returns True only when the main row update succeeds and, for an editable archive
            ' detail, the grid update succeeds too. A key with no matching row returns False
            ' without setting a message here.
            Dim bUpdateRow As Boolean = False
            Dim rs As SqlClient.SqlDataReader = Nothing
            Dim rsnew As New OrderedDictionary
            Dim rsold As OrderedDictionary = Nothing

            ' Load SQL based on filter
            Dim sFilter As String = CompanyApplicationServices.KeyFilter
            CompanyApplicationServices.CurrentFilter = sFilter
            Dim sSql As String = CompanyApplicationServices.SQL
            Try
                ' Unlike LoadRow, this uses a regular data reader, which each path below closes
                ' explicitly.
                rs = Conn.GetDataReader(sSql)
            Catch ex As Exception
                FailureMessage = ex.Message
                If rs IsNot Nothing Then rs.Close()
                Return False
            End Try
            ' A key that no longer matches a row returns False before any transaction is opened.
            If rs.Read = False Then
                rs.Close()
                Return False
            Else

                ' Begin transaction
                If ew_NotEmpty(CompanyApplicationServices.CurrentDetailTable) Then
                    ' A transaction is opened only when a detail table is current, so the master
                    ' update and the grid update commit or roll back together. Every Commit and
                    ' Rollback below tests the same condition, so without a detail table none is
                    ' called.
                    Conn.BeginTrans()
                End If
                ' rsold keeps the row as read so Row_Updating and Row_Updated can compare it with
                ' rsnew. Each SetDbValue call receives the field's current value, a fallback
                ' argument (0 for the three IDs, False for IsActive, DBNull for the rest) and the
                ' field's ReadOnly flag. IsActive and IsPaid are first converted to Boolean.
                Try

                    ' Save old values
                    rsold = Conn.GetRow(rs)

                    ' Field CompanyID
                    CompanyApplicationServices.CompanyID.SetDbValue(rsnew, CompanyApplicationServices.CompanyID.CurrentValue, 0, CompanyApplicationServices.CompanyID.ReadOnly)

                    ' Field ApplicationID
                    CompanyApplicationServices.ApplicationID.SetDbValue(rsnew, CompanyApplicationServices.ApplicationID.CurrentValue, 0, CompanyApplicationServices.ApplicationID.ReadOnly)

                    ' Field ApplicationServiceID
                    CompanyApplicationServices.ApplicationServiceID.SetDbValue(rsnew, CompanyApplicationServices.ApplicationServiceID.CurrentValue, 0, CompanyApplicationServices.ApplicationServiceID.ReadOnly)

                    ' Field FromDate
                    CompanyApplicationServices.FromDate.SetDbValue(rsnew, ew_UnformatDateTime(CompanyApplicationServices.FromDate.CurrentValue, 7), System.DBNull.Value, CompanyApplicationServices.FromDate.ReadOnly)

                    ' Field ToDate
                    CompanyApplicationServices.ToDate.SetDbValue(rsnew, ew_UnformatDateTime(CompanyApplicationServices.ToDate.CurrentValue, 7), System.DBNull.Value, CompanyApplicationServices.ToDate.ReadOnly)

                    ' Field IsActive
                    CompanyApplicationServices.IsActive.SetDbValue(rsnew, If(ew_ConvertToBool(CompanyApplicationServices.IsActive.CurrentValue), True, False), False, CompanyApplicationServices.IsActive.ReadOnly)

                    ' Field Price
                    CompanyApplicationServices.Price.SetDbValue(rsnew, CompanyApplicationServices.Price.CurrentValue, System.DBNull.Value, CompanyApplicationServices.Price.ReadOnly)

                    ' Field CurrencyID
                    CompanyApplicationServices.CurrencyID.SetDbValue(rsnew, CompanyApplicationServices.CurrencyID.CurrentValue, System.DBNull.Value, CompanyApplicationServices.CurrencyID.ReadOnly)

                    ' Field IsPaid
                    CompanyApplicationServices.IsPaid.SetDbValue(rsnew, If(ew_ConvertToBool(CompanyApplicationServices.IsPaid.CurrentValue), True, False), System.DBNull.Value, CompanyApplicationServices.IsPaid.ReadOnly)

                    ' Field PayDate
                    CompanyApplicationServices.PayDate.SetDbValue(rsnew, ew_UnformatDateTime(CompanyApplicationServices.PayDate.CurrentValue, 7), System.DBNull.Value, CompanyApplicationServices.PayDate.ReadOnly)

                    ' Field zEmail
                    CompanyApplicationServices.zEmail.SetDbValue(rsnew, CompanyApplicationServices.zEmail.CurrentValue, System.DBNull.Value, CompanyApplicationServices.zEmail.ReadOnly)

                    ' Field Notes
                    CompanyApplicationServices.Notes.SetDbValue(rsnew, CompanyApplicationServices.Notes.CurrentValue, System.DBNull.Value, CompanyApplicationServices.Notes.ReadOnly)

                    ' Field UserID_Edit
                    CompanyApplicationServices.UserID_Edit.DbValue = CurrentUserID()
                    ' UserID_Edit and Date_Edit bypass SetDbValue and are written straight into
                    ' rsnew, so every save stamps the current user ID and time whatever was
                    ' posted. UserID_Add, Date_Add and the key never enter rsnew, so this page
                    ' never changes them.
                    rsnew("UserID_Edit") = CompanyApplicationServices.UserID_Edit.DbValue

                    ' Field Date_Edit
                    CompanyApplicationServices.Date_Edit.DbValue = ew_CurrentDateTime()
                    rsnew("Date_Edit") = CompanyApplicationServices.Date_Edit.DbValue
                Catch ex As Exception
                    ' A failure while building rsnew closes the reader, rolls back the transaction
                    ' if one was opened, and reports the exception text.
                    FailureMessage = ex.Message
                    rs.Close()
                    If ew_NotEmpty(CompanyApplicationServices.CurrentDetailTable) Then Conn.RollbackTrans()
                    Return False
                End Try
                ' The reader is closed before Row_Updating and the update run.
                rs.Close()

                ' Call Row Updating event
                If CompanyApplicationServices.Row_Updating(rsold, rsnew) Then
                    Try
                        ' Row_Updating can veto the update by returning False. Because UserID_Edit
                        ' and Date_Edit are always put into rsnew, an empty rsnew here means the
                        ' handler removed entries; that case counts as success and no query is
                        ' sent.
                        If rsnew.Count > 0 Then
                            ' Update's result is compared with 0, so an update that touches no
                            ' rows counts as a failure.
                            bUpdateRow = CompanyApplicationServices.Update(rsnew) > 0
                        Else
                            bUpdateRow = True ' No field to update
                        End If

                        ' Update detail records
                        If bUpdateRow Then
                            ' The grid is saved only after the master update succeeded. A False
                            ' from GridUpdate turns the whole result False, which rolls back the
                            ' master update too.
                            If CompanyApplicationServices.CurrentDetailTable = "CompanyApplicationServices_Archive" AndAlso CompanyApplicationServices_Archive.DetailEdit Then
                                ParentPage.CompanyApplicationServices_Archive_grid = New cCompanyApplicationServices_Archive_grid(ParentPage)
                                bUpdateRow = ParentPage.CompanyApplicationServices_Archive_grid.GridUpdate()
                                ParentPage.CompanyApplicationServices_Archive_grid.Dispose()
                            End If
                        End If
                        If ew_NotEmpty(CompanyApplicationServices.CurrentDetailTable) Then
                            If bUpdateRow Then
                                ' Commit and rollback both hinge on the final bUpdateRow, which
                                ' covers the master row and the grid.
                                Conn.CommitTrans() ' Commit transaction
                            Else
                                Conn.RollbackTrans() ' Rollback transaction
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception during the update or the grid save rolls back when a
                        ' transaction is open and reports its message.
                        FailureMessage = ex.Message
                        If ew_NotEmpty(CompanyApplicationServices.CurrentDetailTable) Then Conn.RollbackTrans()
                        Return False
                    End Try
                Else
                    ' After a veto, the handler's CancelMessage is shown if it set one, and it is
                    ' cleared so it does not reappear; otherwise the UpdateCancelled phrase is
                    ' shown.
                    If CompanyApplicationServices.CancelMessage <> "" Then
                        FailureMessage = CompanyApplicationServices.CancelMessage
                        CompanyApplicationServices.CancelMessage = ""
                    Else
                        FailureMessage = Language.Phrase("UpdateCancelled")
                    End If
                    If ew_NotEmpty(CompanyApplicationServices.CurrentDetailTable) Then Conn.RollbackTrans()
                    bUpdateRow = False
                End If
            End If

            ' Call Row_Updated event
            If bUpdateRow Then CompanyApplicationServices.Row_Updated(rsold, rsnew)
            ' Row_Updated runs only when the save succeeded, and it receives the same old and new
            ' dictionaries that Row_Updating saw.
            Return bUpdateRow
        End Function

        ' Set up detail parms based on QueryString
        Public Sub SetUpDetailParms()

            ' Get the keys for master table
            Dim sDetailTblVar As String = ""
            ' A showdetail query parameter, even an empty one, replaces the stored
            ' CurrentDetailTable; for example, showdetail= with no value clears it. Without the
            ' parameter, the table's existing CurrentDetailTable is used.
            If HttpContext.Current.Request.QueryString("showdetail") IsNot Nothing Then
                sDetailTblVar = ew_Get("showdetail")
                CompanyApplicationServices.CurrentDetailTable = sDetailTblVar
            Else
                sDetailTblVar = CompanyApplicationServices.CurrentDetailTable
            End If
            If ew_NotEmpty(sDetailTblVar) Then

                ' Process position only for detail settings
                Select Case sDetailTblVar
                    Case "CompanyApplicationServices_Archive"
                        ' Only the archive table is recognised as a detail. Any other name is
                        ' stored but configures nothing.
                        If CompanyApplicationServices_Archive Is Nothing Then CompanyApplicationServices_Archive = New cCompanyApplicationServices_Archive(Me)
                        If CompanyApplicationServices_Archive.DetailEdit Then
                            ' The detail grid is put into edit mode with the gridedit action,
                            ' starting at record 1, and records this table as its master.
                            CompanyApplicationServices_Archive.CurrentMode = "edit"
                            CompanyApplicationServices_Archive.CurrentAction = "gridedit"

                            ' Save current master table to detail table
                            CompanyApplicationServices_Archive.CurrentMasterTable = CompanyApplicationServices.TableVar
                            CompanyApplicationServices_Archive.StartRecordNumber = 1
                            ' Marking ComAppServ_ID as a detail key fixes it to the master's key,
                            ' both as current value and as session value. The grid rows then
                            ' belong to the record being edited, and the grid's own form loading
                            ' leaves that field alone.
                            CompanyApplicationServices_Archive.ComAppServ_ID.FldIsDetailKey = True
                            CompanyApplicationServices_Archive.ComAppServ_ID.CurrentValue = CompanyApplicationServices.ComAppServ_ID.CurrentValue
                            CompanyApplicationServices_Archive.ComAppServ_ID.SessionValue = CompanyApplicationServices_Archive.ComAppServ_ID.CurrentValue
                        End If
                End Select
            End If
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

        ' Message Showing event
        ' type = ""|"success"|"failure"
        Public Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

        ' Page Data Rendering event
        Public Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)
        End Sub

        '
        ' Form Custom Validate event
        '
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function

#End Region

    End Class

#End Region

End Class
