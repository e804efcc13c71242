''' <summary>
''' Edit page for one Company_AboutDictionary row: a company's about text in one language. The
''' precompiled page ASP.Company_AboutDictionaryedit renders it; the nested page class loads the row
''' by DictionaryID, validates the post and updates the row.
''' </summary>
Public Class Company_AboutDictionaryedit
    Inherits AspNetMaker9_Travel_System_Centralized
    Implements SessionState.IRequiresSessionState ' served by its handler mapping, not compiled from markup

    ' Page object
    Public Company_AboutDictionary_edit As cCompany_AboutDictionary_edit

#Region "Page Events"

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Create page object
        Company_AboutDictionary_edit = New cCompany_AboutDictionary_edit(Me)
        CurrentPage = Company_AboutDictionary_edit

        ' Page init
        Company_AboutDictionary_edit.Page_Init()
        Response.Buffer = True
        ew_Header(False)

        ' Page main
        Company_AboutDictionary_edit.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)

        ' Dispose page object
        If Company_AboutDictionary_edit IsNot Nothing Then Company_AboutDictionary_edit.Dispose()
    End Sub

#End Region

#Region "Page Class"

    '
    ' Page class for table/view Company_AboutDictionary
    '
    Public Class cCompany_AboutDictionary_edit
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

        ' Page header / footer
        Public PageHeader As String = ""

        Public PageFooter As String = ""

#Region "Form Message"

        ' Message (for non page specific message)
        Public Property Message() As String
            Get
                Return HttpContext.Current.Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                Dim msg As String = HttpContext.Current.Session("Travel_System_Centralized_Message")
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
                Dim msg As String = HttpContext.Current.Session("Travel_System_Centralized_Success_Message")
                ew_AddMessage(msg, v)
                HttpContext.Current.Session("Travel_System_Centralized_Success_Message") = msg
            End Set
        End Property

        ' Show message: plain, success and failure, each once
        Public Sub ShowMessage()
            Dim sMessage As String = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                HttpContext.Current.Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            Dim sSuccessMessage As String = SuccessMessage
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

        ' Show Page Header
        Public Sub ShowPageHeader()
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
        End Sub

        ' Company_AboutDictionary
        Public Property Company_AboutDictionary() As cCompany_AboutDictionary
            Get
                Return ParentPage.Company_AboutDictionary
            End Get
            Set(ByVal v As cCompany_AboutDictionary)
                ParentPage.Company_AboutDictionary = v
            End Set
        End Property

#Region "Page Class Methods"

        '
        ' Page Class Constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me ' For compatibility with ASP
            m_PageID = "edit" ' Page ID
            m_PageObjName = "Company_AboutDictionary_edit"
            m_PageObjTypeName = "cCompany_AboutDictionary_edit"

            ' Create language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Table object (Company_AboutDictionary)
            If Company_AboutDictionary Is Nothing Then Company_AboutDictionary = New cCompany_AboutDictionary(Me)

            ' Table name (for backward compatibility only)
            m_TableName = "Company_AboutDictionary"

            ' Initialize table object
            m_Table = Company_AboutDictionary

            ' Initialize urls
            CurrentTable = Company_AboutDictionary

            ' Open connection
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        '
        '  Initialize page object when first page request only
        '
        Public Sub Page_Init()
            Security = New cAdvancedSecurity(Me)

            ' Check security for current user
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then

                ' Save current URL as Return URL
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Load permissions for this table
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()

            ' Check permission: users without edit rights go to the list page
            If Not Security.CanEdit Then
                Security.SaveLastUrl()
                Page_Terminate("Company_AboutDictionarylist.aspx")
            End If

            ' Load user ID
            Security.UserID_Loading()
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
            Page_Terminate("")
        End Sub

        '
        ' Page_Terminate: events and clean-up, then the redirect when a URL is given
        '
        Public Sub Page_Terminate(ByVal url As String)

            ' Page unload event
            Page_Unload()

            ' Global page unloaded event
            ParentPage.Page_Unloaded()

            ' Page Redirecting event
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()

            ' Clean up table object
            Company_AboutDictionary.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(url) Then
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        '
        '  Main Processing
        '
        Public Sub Page_Main()

            ' Load Key from QueryString (on post back LoadFormValues takes it from x_DictionaryID)
            If ew_Get("DictionaryID") <> "" Then
                Company_AboutDictionary.DictionaryID.QueryStringValue = ew_Get("DictionaryID")
            End If

            ' Set up master detail parameters
            SetUpMasterParms()

            ' Process Post Back Form
            If ObjForm.GetValue("a_edit") <> "" Then

                ' Get action
                Company_AboutDictionary.CurrentAction = ObjForm.GetValue("a_edit")

                ' Get the form values
                LoadFormValues()

                ' Validate form
                If Not ValidateForm() Then
                    Company_AboutDictionary.CurrentAction = "" ' Form error, reset action
                    FailureMessage = gsFormError
                    Company_AboutDictionary.EventCancelled = True
                    RestoreFormValues() ' Restore form values
                End If
            Else ' Not post back form
                Company_AboutDictionary.CurrentAction = "I" ' Display form
            End If

            ' Check if valid key
            If ew_Empty(Company_AboutDictionary.DictionaryID.CurrentValue) Then
                FailureMessage = Language.Phrase("NoRecord") ' Invalid key, return to list
                Page_Terminate("Company_AboutDictionarylist.aspx")
            End If

            ' Perform action based on action code
            Select Case Company_AboutDictionary.CurrentAction
                Case "I" ' Get a record to display
                    If Not LoadRow() Then ' Load record based on key
                        FailureMessage = Language.Phrase("NoRecord") ' No record
                        Page_Terminate("Company_AboutDictionarylist.aspx") ' No matching record, return to list
                    End If
                Case "U" ' Update
                    Company_AboutDictionary.SendEmail = True ' Send email on update success
                    If EditRow() Then ' Update record based on key
                        SuccessMessage = Language.Phrase("UpdateSuccess") ' Update success
                        Page_Terminate(Company_AboutDictionary.ReturnUrl) ' Return to caller
                    Else
                        Company_AboutDictionary.EventCancelled = True ' Event cancelled
                        RestoreFormValues() ' Restore form values if update failed
                    End If
            End Select

            ' Render row
            Company_AboutDictionary.RowType = EW_ROWTYPE_EDIT ' Render edit
            Company_AboutDictionary.ResetAttrs()
            RenderRow()
        End Sub

        ' Load form values
        Public Sub LoadFormValues()
            If Not Company_AboutDictionary.AboutID.FldIsDetailKey Then
                ' An AboutID fixed by its about entry keeps that value
                Company_AboutDictionary.AboutID.FormValue = ObjForm.GetValue("x_AboutID")
            End If
            Company_AboutDictionary.LanguageID.FormValue = ObjForm.GetValue("x_LanguageID")
            Company_AboutDictionary.Title.FormValue = ObjForm.GetValue("x_Title")
            Company_AboutDictionary.Description.FormValue = ObjForm.GetValue("x_Description")
            Company_AboutDictionary.DictionaryID.FormValue = ObjForm.GetValue("x_DictionaryID")
        End Sub

        ' Restore form values: the stored row first, then the posted values over it
        Public Sub RestoreFormValues()
            LoadRow()
            If Not Company_AboutDictionary.AboutID.FldIsDetailKey Then
                Company_AboutDictionary.AboutID.CurrentValue = Company_AboutDictionary.AboutID.FormValue
            End If
            Company_AboutDictionary.LanguageID.CurrentValue = Company_AboutDictionary.LanguageID.FormValue
            Company_AboutDictionary.Title.CurrentValue = Company_AboutDictionary.Title.FormValue
            Company_AboutDictionary.Description.CurrentValue = Company_AboutDictionary.Description.FormValue
            Company_AboutDictionary.DictionaryID.CurrentValue = Company_AboutDictionary.DictionaryID.FormValue
        End Sub

        '
        '  Load row based on key values
        '
        Public Function LoadRow() As Boolean
            Dim rs As SqlClient.SqlDataReader = Nothing
            Dim sSql As String = Company_AboutDictionary.KeyFilter
            Company_AboutDictionary.Row_Selecting(sSql)
            Company_AboutDictionary.CurrentFilter = sSql

            ' Load SQL based on filter
            Dim sql As String = Company_AboutDictionary.SQL
            Try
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
            If dr Is Nothing Then Exit Sub

            ' Call Row Selected event
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            Company_AboutDictionary.Row_Selected(row)
            Company_AboutDictionary.DictionaryID.DbValue = row("DictionaryID")
            Company_AboutDictionary.AboutID.DbValue = row("AboutID")
            Company_AboutDictionary.LanguageID.DbValue = row("LanguageID")
            Company_AboutDictionary.Title.DbValue = row("Title")
            Company_AboutDictionary.Description.DbValue = row("Description")
        End Sub

        ' Render row values based on field settings
        Public Sub RenderRow()
            Dim alwrk As ArrayList
            Dim params As New OrderedDictionary

            ' Call Row Rendering event
            Company_AboutDictionary.Row_Rendering()
            If Company_AboutDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit row

                ' AboutID: fixed to its about entry (shown by name), else chosen from the list
                Company_AboutDictionary.AboutID.EditCustomAttributes = ""
                If ew_NotEmpty(Company_AboutDictionary.AboutID.SessionValue) Then
                    Company_AboutDictionary.AboutID.CurrentValue = Company_AboutDictionary.AboutID.SessionValue
                    params("@AboutID") = Company_AboutDictionary.AboutID.CurrentValue
                    Company_AboutDictionary.AboutID.ViewValue = Conn.ExecuteScalar("SELECT [AboutName] FROM [dbo].[Company_About] WHERE [AboutID] = @AboutID", params)
                    If ew_Empty(Company_AboutDictionary.AboutID.ViewValue) Then Company_AboutDictionary.AboutID.ViewValue = Company_AboutDictionary.AboutID.CurrentValue
                    Company_AboutDictionary.AboutID.ViewCustomAttributes = ""
                Else
                    alwrk = Conn.GetRows("SELECT [AboutID], [AboutName] AS [DispFld] FROM [dbo].[Company_About] ORDER BY [AboutName] Asc")
                    alwrk.Insert(0, New OrderedDictionary)
                    CType(alwrk(0), OrderedDictionary).Add("0", "")
                    CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                    Company_AboutDictionary.AboutID.EditValue = alwrk
                End If

                ' LanguageID
                Company_AboutDictionary.LanguageID.EditCustomAttributes = ""
                alwrk = Conn.GetRows("SELECT [LanguageID], [LanguageName] AS [DispFld] FROM [dbo].[Language] ORDER BY [LanguageName] Asc")
                alwrk.Insert(0, New OrderedDictionary)
                CType(alwrk(0), OrderedDictionary).Add("0", "")
                CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                Company_AboutDictionary.LanguageID.EditValue = alwrk

                ' Title and Description, HTML-encoded for the input and the text area
                Company_AboutDictionary.Title.EditCustomAttributes = ""
                Company_AboutDictionary.Title.EditValue = ew_HtmlEncode(Company_AboutDictionary.Title.CurrentValue)
                Company_AboutDictionary.Description.EditCustomAttributes = ""
                Company_AboutDictionary.Description.EditValue = ew_HtmlEncode(Company_AboutDictionary.Description.CurrentValue)
                Company_AboutDictionary.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            Company_AboutDictionary.Row_Rendered()
        End Sub

        ' Validate form: LanguageID and Title are required
        Public Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""

            ' Check field required
            If ew_Empty(Company_AboutDictionary.LanguageID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & Company_AboutDictionary.LanguageID.FldCaption)
            End If
            If ew_Empty(Company_AboutDictionary.Title.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & Company_AboutDictionary.Title.FldCaption)
            End If

            ' Return validate result
            ValidateForm = ew_Empty(gsFormError)

            ' Call Form_CustomValidate event
            Dim sFormCustomError As String = ""
            ValidateForm = ValidateForm AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return ValidateForm
        End Function

        ' Perform update based on key values
        Public Function EditRow() As Boolean
            Dim bUpdateRow As Boolean = False
            Dim rsnew As New OrderedDictionary
            Dim rsold As OrderedDictionary

            ' Load the stored row by key
            Company_AboutDictionary.CurrentFilter = Company_AboutDictionary.KeyFilter
            Dim rs As SqlClient.SqlDataReader = Nothing
            Try
                rs = Conn.GetDataReader(Company_AboutDictionary.SQL)
                If Not rs.Read() Then
                    rs.Close()
                    Return False
                End If

                ' Save old values, then the new ones
                rsold = Conn.GetRow(rs)
                rs.Close()
                Company_AboutDictionary.AboutID.SetDbValue(rsnew, Company_AboutDictionary.AboutID.CurrentValue, System.DBNull.Value, Company_AboutDictionary.AboutID.ReadOnly)
                Company_AboutDictionary.LanguageID.SetDbValue(rsnew, Company_AboutDictionary.LanguageID.CurrentValue, 0, Company_AboutDictionary.LanguageID.ReadOnly)
                Company_AboutDictionary.Title.SetDbValue(rsnew, Company_AboutDictionary.Title.CurrentValue, System.DBNull.Value, Company_AboutDictionary.Title.ReadOnly)
                Company_AboutDictionary.Description.SetDbValue(rsnew, Company_AboutDictionary.Description.CurrentValue, System.DBNull.Value, Company_AboutDictionary.Description.ReadOnly)
            Catch ex As Exception
                FailureMessage = ex.Message
                If rs IsNot Nothing Then rs.Close()
                Return False
            End Try

            ' Call Row Updating event
            If Company_AboutDictionary.Row_Updating(rsold, rsnew) Then
                Try
                    bUpdateRow = Company_AboutDictionary.Update(rsnew) > 0
                Catch ex As Exception
                    FailureMessage = ex.Message
                    Return False
                End Try
            Else
                If Company_AboutDictionary.CancelMessage <> "" Then
                    FailureMessage = Company_AboutDictionary.CancelMessage
                    Company_AboutDictionary.CancelMessage = ""
                Else
                    FailureMessage = Language.Phrase("UpdateCancelled")
                End If
            End If

            ' Call Row_Updated event
            If bUpdateRow Then Company_AboutDictionary.Row_Updated(rsold, rsnew)
            Return bUpdateRow
        End Function

        ' Set up master parms: opened under its about entry (showmaster=Company_About&AboutID=n),
        ' AboutID is fixed to it, kept in Session until the page is opened with another showmaster
        Public Sub SetUpMasterParms()
            If HttpContext.Current.Request.QueryString("showmaster") IsNot Nothing Then
                If ew_Get("showmaster") = "Company_About" AndAlso ew_Get("AboutID") <> "" Then
                    Company_AboutDictionary.AboutID.SessionValue = ew_Get("AboutID")
                Else
                    Company_AboutDictionary.AboutID.SessionValue = ""
                End If
            End If
            If ew_NotEmpty(Company_AboutDictionary.AboutID.SessionValue) Then
                Company_AboutDictionary.AboutID.FldIsDetailKey = True
                Company_AboutDictionary.AboutID.CurrentValue = Company_AboutDictionary.AboutID.SessionValue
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

        ' Form Custom Validate event
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function

#End Region

    End Class

#End Region

End Class
