''' <summary>
''' Delete page for home-page slider entries. The keys come from the query string (?SliderID=1&SliderID=2)
''' or from the posted key_m values; the confirm page lists those rows, and a post with a_delete=D
''' deletes them.
''' </summary>
Public Class Main_Sliderdelete
    Inherits AspNetMaker9_Travel_System_Centralized

    ' Page object
    Public Main_Slider_delete As cMain_Slider_delete

#Region "Page Events"

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Create page object
        Main_Slider_delete = New cMain_Slider_delete(Me)
        CurrentPage = Main_Slider_delete

        ' Page init
        Main_Slider_delete.Page_Init()

        ' Response buffer on, so Page_Terminate can clear the output before it redirects
        Response.Buffer = True
        ew_Header(False)

        ' Page main
        Main_Slider_delete.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)

        ' Dispose page object
        If Main_Slider_delete IsNot Nothing Then Main_Slider_delete.Dispose()
    End Sub

#End Region

#Region "Page Class"

    '
    ' Page class for table Main_Slider
    '
    Public Class cMain_Slider_delete
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

        ' Page header / footer
        Public PageHeader As String = ""

        Public PageFooter As String = ""

        ' Rows to delete and their count
        Public Recordset As SqlDataReader

        Public TotalRecs As Integer

        Public RecCnt As Integer

        ' Keys of the rows to delete
        Public RecKeys As New ArrayList

        ' Key values of the key filter, as parameters
        Public KeyParams As New OrderedDictionary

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

        ' Show message: plain, success and failure, each removed from Session once written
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

        ' Main_Slider
        Public Property Main_Slider() As cMain_Slider
            Get
                Return ParentPage.Main_Slider
            End Get
            Set(ByVal v As cMain_Slider)
                ParentPage.Main_Slider = v
            End Set
        End Property

#Region "Page Class Methods"

        '
        ' Page Class Constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me ' For compatibility with ASP
            m_PageID = "delete" ' Page ID
            m_PageObjName = "Main_Slider_delete"
            m_PageObjTypeName = "cMain_Slider_delete"

            ' Create language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Table object (Main_Slider)
            If Main_Slider Is Nothing Then Main_Slider = New cMain_Slider(Me)

            ' Table name (for backward compatibility only)
            m_TableName = "Main_Slider"

            ' Initialize table object
            m_Table = Main_Slider
            CurrentTable = Main_Slider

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
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Load permissions for this table
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Check permission: users without delete rights go to the list page
            If Not Security.CanDelete Then
                Security.SaveLastUrl()
                Page_Terminate("Main_Sliderlist.aspx")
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
        ' Page_Terminate: the markup calls it while rendering, so a redirect ends the request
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
            Main_Slider.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(url) Then
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        '
        ' Main Processing
        '
        Public Sub Page_Main()

            ' Load keys: the posted key_m values, else the SliderID values of the query string
            Dim arKeys() As String = HttpContext.Current.Request.Form.GetValues("key_m")
            If arKeys Is Nothing Then arKeys = HttpContext.Current.Request.QueryString.GetValues("SliderID")
            If arKeys IsNot Nothing Then
                For Each sKey As String In arKeys
                    If ew_NotEmpty(sKey) Then RecKeys.Add(sKey)
                Next
            End If

            ' No key specified, return to list
            If RecKeys.Count = 0 Then Page_Terminate("Main_Sliderlist.aspx")

            ' Set up filter of the keys
            Dim sFilter As String = GetKeyFilter()
            Main_Slider.Row_Selecting(sFilter)
            Main_Slider.CurrentFilter = sFilter

            ' Get action
            If ObjForm.GetValue("a_delete") <> "" Then
                Main_Slider.CurrentAction = ObjForm.GetValue("a_delete")
            Else
                Main_Slider.CurrentAction = "I" ' Display record
            End If
            Select Case Main_Slider.CurrentAction
                Case "D" ' Delete
                    Main_Slider.SendEmail = True ' Send email on delete success
                    If DeleteRows() Then ' Delete rows
                        SuccessMessage = Language.Phrase("DeleteSuccess") ' Set up success message
                        Page_Terminate(Main_Slider.ReturnUrl) ' Return to caller
                    End If
            End Select
        End Sub

        ' Filter of the keys in RecKeys, their values in KeyParams
        Function GetKeyFilter() As String
            Dim names As New List(Of String)
            KeyParams.Clear()
            For Each sKey As String In RecKeys
                names.Add("@key" & names.Count)
                KeyParams(names(names.Count - 1)) = sKey
            Next
            Return "[" & Main_Slider.SliderID.FldName & "] IN (" & String.Join(", ", names) & ")"
        End Function

        ' Load the rows of RecKeys; the reader runs on the connection until the markup closes it
        Public Function LoadRecordset() As SqlDataReader
            TotalRecs = ew_ConvertToInt(Conn.ExecuteScalar("SELECT COUNT(*) FROM (" & Main_Slider.SQL & ") AS [rs]", KeyParams))
            Return Conn.GetCommand(Main_Slider.SQL, KeyParams).ExecuteReader()
        End Function

        ' Load row values from recordset
        Public Sub LoadRowValues(ByRef dr As SqlDataReader)
            If dr Is Nothing Then Exit Sub

            ' Call Row Selected event
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            Main_Slider.Row_Selected(row)
            Main_Slider.SliderID.DbValue = row("SliderID")
            Main_Slider.TitleAR.DbValue = row("TitleAR")
            Main_Slider.TitleEN.DbValue = row("TitleEN")
            Main_Slider.EndDate.DbValue = row("EndDate")
            Main_Slider.SortAR.DbValue = row("SortAR")
            Main_Slider.SortEN.DbValue = row("SortEN")

            ' The flags as "1" and "0", the values the markup compares against
            Main_Slider.ShowEN.DbValue = IIf(ew_ConvertToBool(row("ShowEN")), "1", "0")
            Main_Slider.ShowAR.DbValue = IIf(ew_ConvertToBool(row("ShowAR")), "1", "0")
        End Sub

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            Main_Slider.Row_Rendering()
            If Main_Slider.RowType = EW_ROWTYPE_VIEW Then ' View row
                Main_Slider.TitleAR.ViewValue = Main_Slider.TitleAR.CurrentValue
                Main_Slider.TitleEN.ViewValue = Main_Slider.TitleEN.CurrentValue
                Main_Slider.EndDate.ViewValue = ew_FormatDateTime(Main_Slider.EndDate.CurrentValue, 7)
                Main_Slider.SortAR.ViewValue = Main_Slider.SortAR.CurrentValue
                Main_Slider.SortEN.ViewValue = Main_Slider.SortEN.CurrentValue
                For Each fld As cField In New cField() {Main_Slider.ShowEN, Main_Slider.ShowAR}
                    If Convert.ToString(fld.CurrentValue) = "1" Then
                        fld.ViewValue = IIf(fld.FldTagCaption(1) <> "", fld.FldTagCaption(1), "Y")
                    Else
                        fld.ViewValue = IIf(fld.FldTagCaption(2) <> "", fld.FldTagCaption(2), "N")
                    End If
                Next

                ' No links
                For Each fld As cField In Main_Slider.Fields.Values
                    fld.ViewCustomAttributes = ""
                    fld.LinkCustomAttributes = ""
                    fld.HrefValue = ""
                    fld.TooltipValue = ""
                Next
            End If

            ' Call Row Rendered event
            Main_Slider.Row_Rendered()
        End Sub

        ' Delete the rows of the key filter in one transaction
        Function DeleteRows() As Boolean
            Dim rows As ArrayList = Conn.GetRows(Main_Slider.SQL, KeyParams)
            If rows.Count = 0 Then
                FailureMessage = Language.Phrase("NoRecord") ' No record found
                Return False
            End If

            ' Call Row Deleting event for each row
            Dim bDelete As Boolean = True
            For Each row As OrderedDictionary In rows
                bDelete = Main_Slider.Row_Deleting(row)
                If Not bDelete Then Exit For
            Next
            If Not bDelete Then
                If Main_Slider.CancelMessage <> "" Then
                    FailureMessage = Main_Slider.CancelMessage
                    Main_Slider.CancelMessage = ""
                Else
                    FailureMessage = Language.Phrase("DeleteCancelled")
                End If
                Return False
            End If
            Conn.BeginTrans()
            Try
                For Each row As OrderedDictionary In rows
                    Main_Slider.Delete(row)
                Next
                Conn.CommitTrans()
            Catch e As Exception
                FailureMessage = e.Message
                Conn.RollbackTrans()
                Return False
            End Try

            ' Call Row Deleted event for each row
            For Each row As OrderedDictionary In rows
                Main_Slider.Row_Deleted(row)
            Next
            Return True
        End Function

        ' Message Showing event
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

#End Region

    End Class

#End Region

End Class
