''' <summary>
''' List page of the Client rows, rendered by the compiled page ASP.Clientlist. The nested page class
''' loads the rows in the clicked column's order, pages them by 20, 50 or 100 and gives the
''' printer-friendly view (export=print).
''' </summary>
Public Class Clientlist
    Inherits AspNetMaker9_Travel_System_Centralized
    Implements SessionState.IRequiresSessionState ' The page is served through its handler mapping, which gives Session only to these

    ' Page object
    Public Client_list As cClient_list

#Region "Page Events"

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Create page object
        Client_list = New cClient_list(Me)
        CurrentPage = Client_list

        ' Page init
        Client_list.Page_Init()
        Response.Buffer = True
        ew_Header(False)

        ' Page main
        Client_list.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)

        ' Dispose page object
        If Client_list IsNot Nothing Then Client_list.Dispose()
    End Sub

#End Region

#Region "Page Class"

    '
    ' Page class for table/view Client
    '
    Public Class cClient_list
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

        ' Page header / footer
        Public PageHeader As String = ""

        Public PageFooter As String = ""

        ' The rows of the list and the position in them (record numbers from 1)
        Public Recordset As SqlClient.SqlDataReader

        Public TotalRecs As Integer

        Public StartRec As Integer

        Public StopRec As Integer

        Public DisplayRecs As Integer = 20 ' Records per page

        Public RecCnt As Integer

        Public RowCnt As Integer

        Public KeyCount As Integer

        Public RowIndex As Object = 0

        Public Pager As cPrevNextPager

        ' Search filter ("0=101": criteria required but none given); this list has no search
        Public SearchWhere As String = ""

        ' Options of each row and the export links
        Public ListOptions As New cListOptions

        Public ExportOptions As New cListOptions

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

        ' Show message, each kind once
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

        ' Page URL, ending in "?" or "&"
        Public ReadOnly Property PageUrl() As String
            Get
                Dim sUrl As String = ew_CurrentPage() & "?"
                If Client.UseTokenInUrl Then sUrl = sUrl & "t=" & Client.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Add URL
        Public ReadOnly Property AddUrl() As String
            Get
                Return "Clientadd.aspx"
            End Get
        End Property

        ' Show Page Header
        Public Sub ShowPageHeader()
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

        ' Client
        Public Property Client() As cClient
            Get
                Return ParentPage.Client
            End Get
            Set(ByVal v As cClient)
                ParentPage.Client = v
            End Set
        End Property

#Region "Page Class Methods"

        '
        ' Page Class Constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me ' For compatibility with ASP
            m_PageID = "list" ' Page ID
            m_PageObjName = "Client_list"
            m_PageObjTypeName = "cClient_list"

            ' Create language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Table object (Client)
            If Client Is Nothing Then Client = New cClient(Me)

            ' Table name (for backward compatibility only)
            m_TableName = "Client"

            ' Initialize table object
            m_Table = Client

            ' Initialize urls
            CurrentTable = Client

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

            ' Load permissions for this table (without the list right LoadRecordset finds no rows)
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()

            ' Load user ID
            Security.UserID_Loading()
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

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
            Client.Dispose()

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

            ' Printer-friendly view
            If ew_Get("export") = "print" Then Client.Export = "print"

            ' Records per page: from RecPerPage, kept in Session for the table
            If ew_ConvertToInt(ew_Get("RecPerPage")) > 0 Then ew_Session(EW_PROJECT_NAME & "_Client_RecPerPage") = ew_ConvertToInt(ew_Get("RecPerPage"))
            If ew_NotEmpty(ew_Session(EW_PROJECT_NAME & "_Client_RecPerPage")) Then DisplayRecs = ew_Session(EW_PROJECT_NAME & "_Client_RecPerPage")

            ' Sort from a clicked column header
            If ew_Get("order") <> "" Then Client.UpdateSort(ew_Get("order"), ew_Get("ordertype"))

            ' Export options: the printer-friendly view
            Dim item As cListOption = ExportOptions.Add()
            item.Body = "<a href=""" & PageUrl & "export=print"">" & Language.Phrase("PrinterFriendly") & "</a>"
            item.Visible = ew_Empty(Client.Export)
        End Sub

        '
        ' Set up the first record shown from start= or pageno=, within the records
        '
        Public Sub SetUpStartRec()
            If ew_Get("start") <> "" Then
                StartRec = ew_ConvertToInt(ew_Get("start"))
            ElseIf ew_Get("pageno") <> "" Then
                StartRec = (ew_ConvertToInt(ew_Get("pageno")) - 1) * DisplayRecs + 1
            End If
            If StartRec > TotalRecs Then StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1 ' Last page
            If StartRec < 1 Then StartRec = 1
        End Sub

        '
        ' Load the rows in the sort order and count them; none without the list right
        '
        Public Function LoadRecordset() As SqlClient.SqlDataReader
            Dim sFilter As String = ""
            If Not Security.CanList Then sFilter = "(0=1)" ' Filter all records
            Client.CurrentFilter = sFilter
            TotalRecs = ew_ConvertToInt(Conn.ExecuteScalar("SELECT COUNT(*) FROM (" & Client.SQL & ") AS [Rows]"))

            ' A reader with a connection of its own, open while RenderRow looks up each row's texts
            Return Conn.GetDataReader(Client.SQL & Client.OrderBy)
        End Function

        ' Set up the options of the row (this list has none)
        Public Sub RenderListOptions()
        End Sub

        '
        '  Load row values from recordset
        '
        Public Sub LoadRowValues(ByRef dr As SqlClient.SqlDataReader)
            If dr Is Nothing Then Exit Sub

            ' Call Row Selected event
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            Client.Row_Selected(row)
            Client.ClientID.DbValue = row("ClientID")
            Client.CompanyID.DbValue = row("CompanyID")
            Client.RegisteredFromApplicationID.DbValue = row("RegisteredFromApplicationID")
            Client.ClientName.DbValue = row("ClientName")
            Client.ClientCityID.DbValue = row("ClientCityID")
            Client.ClientMail.DbValue = row("ClientMail")
            Client.RegisterDate.DbValue = row("RegisterDate")
            Client.UserID.DbValue = row("UserID")
        End Sub

        ' Text of a lookup: what sql finds for @value, the value itself when no row matches
        Private Function LookupText(ByVal sql As String, ByVal value As Object) As Object
            If ew_Empty(value) Then Return DBNull.Value
            Dim params As New OrderedDictionary
            params("@value") = value
            Dim text As Object = Conn.ExecuteScalar(sql, params)
            Return If(text Is Nothing, value, text)
        End Function

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            Client.Row_Rendering()

            '
            '  Render view codes
            '
            If Client.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' CompanyID
                Client.CompanyID.ViewValue = LookupText("SELECT [Name_Unused] FROM [dbo].[Company] WHERE [CompanyID] = @value", Client.CompanyID.CurrentValue)
                Client.CompanyID.ViewCustomAttributes = ""

                ' RegisteredFromApplicationID
                Client.RegisteredFromApplicationID.ViewValue = LookupText("SELECT [ApplicationName] FROM [dbo].[Application] WHERE [ApplicationID] = @value", Client.RegisteredFromApplicationID.CurrentValue)
                Client.RegisteredFromApplicationID.ViewCustomAttributes = ""

                ' ClientName
                Client.ClientName.ViewValue = Client.ClientName.CurrentValue
                Client.ClientName.ViewCustomAttributes = ""

                ' ClientCityID
                Client.ClientCityID.ViewValue = LookupText("SELECT [CityName] FROM [dbo].[City] WHERE [CityID] = @value", Client.ClientCityID.CurrentValue)
                Client.ClientCityID.ViewCustomAttributes = ""

                ' ClientMail
                Client.ClientMail.ViewValue = Client.ClientMail.CurrentValue
                Client.ClientMail.ViewCustomAttributes = ""

                ' RegisterDate
                Client.RegisterDate.ViewValue = ew_FormatDateTime(Client.RegisterDate.CurrentValue, 7)
                Client.RegisterDate.ViewCustomAttributes = ""

                ' UserID
                Client.UserID.ViewValue = LookupText("SELECT [FullName] FROM [dbo].[Users] WHERE [UserID] = @value", Client.UserID.CurrentValue)
                Client.UserID.ViewCustomAttributes = ""

                '
                '  Render link codes
                '

                ' ClientMail
                Client.ClientMail.LinkCustomAttributes = ""
                Client.ClientMail.HrefValue = If(ew_NotEmpty(Client.ClientMail.CurrentValue), "mailto:" & Convert.ToString(Client.ClientMail.CurrentValue), "")
                Client.ClientMail.TooltipValue = ""
            End If

            ' Call Row Rendered event
            Client.Row_Rendered()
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

#End Region

    End Class

#End Region

End Class
