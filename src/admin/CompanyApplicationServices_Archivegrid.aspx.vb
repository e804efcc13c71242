''' <summary>
''' Grid page of the archive rows of one CompanyApplicationServices row. The edit page runs it by
''' Server.Execute inside its form: in grid-edit mode each archive row is a set of x{n}_ inputs, and
''' key_count holds their number. The page object also validates and saves the posted rows for the
''' edit page's ValidateForm and EditRow.
''' </summary>
Public Class CompanyApplicationServices_Archivegrid
    Inherits AspNetMaker9_Travel_System_Centralized

#Region "Page Events"

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Create page object
        CompanyApplicationServices_Archive_grid = New cCompanyApplicationServices_Archive_grid(Me)

        ' Page init
        CompanyApplicationServices_Archive_grid.Page_Init()

        ' Page main
        CompanyApplicationServices_Archive_grid.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)

        ' Dispose page object
        If CompanyApplicationServices_Archive_grid IsNot Nothing Then CompanyApplicationServices_Archive_grid.Dispose()
    End Sub

#End Region

End Class

'
' Page class for the grid of table CompanyApplicationServices_Archive
'
Public Class cCompanyApplicationServices_Archive_grid
    Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
    Implements IDisposable

    ' Archive rows of the master row, each by column name
    Public Rows As New ArrayList

    ' True when this object opened the connection (grid page requested on its own)
    Private m_OwnConn As Boolean

    ' CompanyApplicationServices_Archive (the table object of the page, shared with the edit page)
    Public ReadOnly Property CompanyApplicationServices_Archive() As cCompanyApplicationServices_Archive
        Get
            Return ParentPage.CompanyApplicationServices_Archive
        End Get
    End Property

    ' Failure message, shown by the edit page
    Public WriteOnly Property FailureMessage() As String
        Set(ByVal v As String)
            Dim msg As String = HttpContext.Current.Session("Travel_System_Centralized_Failure_Message")
            ew_AddMessage(msg, v)
            HttpContext.Current.Session("Travel_System_Centralized_Failure_Message") = msg
        End Set
    End Property

    ' Number of posted grid rows
    Public ReadOnly Property KeyCount() As Integer
        Get
            Dim index As Integer = ObjForm.Index
            ObjForm.Index = 0
            KeyCount = ew_ConvertToInt(ObjForm.GetValue("key_count"))
            ObjForm.Index = index
        End Get
    End Property

#Region "Page Class Methods"

    '
    ' Page Class Constructor
    '
    Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
        m_ParentPage = APage
        m_Page = Me
        m_PageID = "grid"
        m_PageObjName = "CompanyApplicationServices_Archive_grid"
        m_PageObjTypeName = "cCompanyApplicationServices_Archive_grid"

        ' Create language object
        If Language Is Nothing Then Language = New cLanguage(Me)

        ' Table object (CompanyApplicationServices_Archive), the page's own when it has one
        If ParentPage.CompanyApplicationServices_Archive Is Nothing Then ParentPage.CompanyApplicationServices_Archive = New cCompanyApplicationServices_Archive(Me)
        m_TableName = "CompanyApplicationServices_Archive"
        m_Table = CompanyApplicationServices_Archive
    End Sub

    '
    ' Page init: the edit page's connection, security and form when run by Server.Execute
    '
    Public Sub Page_Init()
        If Conn Is Nothing Then
            Conn = New cConnection()
            m_OwnConn = True
        End If
        If Security Is Nothing Then Security = New cAdvancedSecurity(Me)
        If ObjForm Is Nothing Then ObjForm = New cFormObj()
    End Sub

    '
    ' Dispose: the shared connection stays open unless this object opened it; may run twice
    '
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_OwnConn Then Conn.Dispose()
        m_OwnConn = False
    End Sub

    '
    ' Main Processing: the rows of the master key in grid-edit mode
    '
    Public Sub Page_Main()
        Dim tbl As cCompanyApplicationServices_Archive = CompanyApplicationServices_Archive

        ' Master key from the query string when the master is given, else the one kept in Session
        If ew_Get("showmaster") = "CompanyApplicationServices" AndAlso ew_NotEmpty(ew_Get("ComAppServ_ID")) Then
            tbl.ComAppServ_ID.QueryStringValue = ew_Get("ComAppServ_ID")
            tbl.ComAppServ_ID.SessionValue = tbl.ComAppServ_ID.CurrentValue
        Else
            tbl.ComAppServ_ID.CurrentValue = tbl.ComAppServ_ID.SessionValue
        End If
        If tbl.CurrentAction <> "gridedit" OrElse Not Security.IsLoggedIn() OrElse Not tbl.DetailEdit Then Exit Sub
        Dim params As New OrderedDictionary
        params("@ComAppServ_ID") = tbl.ComAppServ_ID.CurrentValue
        Rows = Conn.GetRows("SELECT * FROM [dbo].[CompanyApplicationServices_Archive] WHERE [ComAppServ_ID] = @ComAppServ_ID ORDER BY [ArchiveID]", params)
        For i As Integer = 1 To tbl.StartRecordNumber - 1
            If Rows.Count > 0 Then Rows.RemoveAt(0)
        Next
    End Sub

    '
    ' Load grid row n (1-based) for rendering: the stored values, or the posted ones after a
    ' cancelled save of the master
    '
    Public Sub LoadRow(ByVal n As Integer)
        Dim tbl As cCompanyApplicationServices_Archive = CompanyApplicationServices_Archive
        Dim row As OrderedDictionary = Rows(n - 1)
        tbl.ArchiveID.DbValue = row("ArchiveID")
        tbl.FromDate.DbValue = row("FromDate")
        tbl.ToDate.DbValue = row("ToDate")
        tbl.Price.DbValue = row("Price")
        tbl.IsPaid.DbValue = IIf(ew_ConvertToBool(row("IsPaid")), "1", "0")
        tbl.PayDate.DbValue = row("PayDate")
        If ew_Get("mastereventcancelled") = "1" Then
            ObjForm.Index = n
            If ew_SameStr(ObjForm.GetValue("x_ArchiveID"), row("ArchiveID")) Then LoadFormValues()
            ObjForm.Index = 0
        End If

        ' Render edit values
        tbl.RowType = EW_ROWTYPE_EDIT
        tbl.ResetAttrs()
        tbl.FromDate.EditValue = ew_FormatDateTime(tbl.FromDate.CurrentValue, 7)
        tbl.ToDate.EditValue = ew_FormatDateTime(tbl.ToDate.CurrentValue, 7)
        tbl.Price.EditValue = ew_HtmlEncode(tbl.Price.CurrentValue)
        tbl.PayDate.EditValue = ew_FormatDateTime(tbl.PayDate.CurrentValue, 7)
    End Sub

    ' Load the values of the grid row ObjForm.Index points at
    Public Sub LoadFormValues()
        Dim tbl As cCompanyApplicationServices_Archive = CompanyApplicationServices_Archive
        tbl.ArchiveID.FormValue = ObjForm.GetValue("x_ArchiveID")
        tbl.FromDate.FormValue = ObjForm.GetValue("x_FromDate")
        tbl.FromDate.CurrentValue = ew_UnformatDateTime(tbl.FromDate.CurrentValue, 7)
        tbl.ToDate.FormValue = ObjForm.GetValue("x_ToDate")
        tbl.ToDate.CurrentValue = ew_UnformatDateTime(tbl.ToDate.CurrentValue, 7)
        tbl.Price.FormValue = ObjForm.GetValue("x_Price")
        tbl.IsPaid.FormValue = ObjForm.GetValue("x_IsPaid")
        tbl.PayDate.FormValue = ObjForm.GetValue("x_PayDate")
        tbl.PayDate.CurrentValue = ew_UnformatDateTime(tbl.PayDate.CurrentValue, 7)
    End Sub

    '
    ' Validate the posted grid rows; the failures are added to gsFormError
    '
    Public Function ValidateGridForm() As Boolean
        Dim tbl As cCompanyApplicationServices_Archive = CompanyApplicationServices_Archive
        Dim sFormError As String = gsFormError
        For n As Integer = 1 To KeyCount
            ObjForm.Index = n
            LoadFormValues()
            If ew_Empty(tbl.FromDate.FormValue) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & tbl.FromDate.FldCaption)
            If Not ew_CheckEuroDate(tbl.FromDate.FormValue) Then ew_AddMessage(gsFormError, tbl.FromDate.FldErrMsg)
            If ew_Empty(tbl.ToDate.FormValue) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & tbl.ToDate.FldCaption)
            If Not ew_CheckEuroDate(tbl.ToDate.FormValue) Then ew_AddMessage(gsFormError, tbl.ToDate.FldErrMsg)
            If Not ew_CheckNumber(tbl.Price.FormValue) Then ew_AddMessage(gsFormError, tbl.Price.FldErrMsg)
            If ew_NotEmpty(tbl.PayDate.FormValue) AndAlso Not ew_CheckEuroDate(tbl.PayDate.FormValue) Then ew_AddMessage(gsFormError, tbl.PayDate.FldErrMsg)
        Next
        ObjForm.Index = 0
        Return gsFormError = sFormError
    End Function

    '
    ' Update the changed grid rows of the master key inside the open transaction; False on a failure
    '
    Public Function GridUpdate() As Boolean
        Dim tbl As cCompanyApplicationServices_Archive = CompanyApplicationServices_Archive
        Try
            For n As Integer = 1 To KeyCount
                ObjForm.Index = n
                LoadFormValues()

                ' The stored row of this key, only under this master
                Dim params As New OrderedDictionary
                params("@ArchiveID") = tbl.ArchiveID.CurrentValue
                params("@ComAppServ_ID") = tbl.ComAppServ_ID.CurrentValue
                Dim rows As ArrayList = Conn.GetRows("SELECT * FROM [dbo].[CompanyApplicationServices_Archive] WHERE [ArchiveID] = @ArchiveID AND [ComAppServ_ID] = @ComAppServ_ID", params)
                If rows.Count = 0 Then
                    FailureMessage = Language.Phrase("NoRecord")
                    Return False
                End If
                Dim rsold As OrderedDictionary = rows(0)
                Dim rsnew As New OrderedDictionary
                tbl.FromDate.SetDbValue(rsnew, tbl.FromDate.CurrentValue, System.DBNull.Value, tbl.FromDate.ReadOnly)
                tbl.ToDate.SetDbValue(rsnew, tbl.ToDate.CurrentValue, System.DBNull.Value, tbl.ToDate.ReadOnly)
                tbl.Price.SetDbValue(rsnew, tbl.Price.CurrentValue, System.DBNull.Value, tbl.Price.ReadOnly)
                tbl.IsPaid.SetDbValue(rsnew, ew_ConvertToBool(tbl.IsPaid.CurrentValue), False, tbl.IsPaid.ReadOnly)
                tbl.PayDate.SetDbValue(rsnew, tbl.PayDate.CurrentValue, System.DBNull.Value, tbl.PayDate.ReadOnly)

                ' Only a changed row is written
                Dim changed As Boolean = False
                For Each f As DictionaryEntry In rsnew
                    If Not ew_SameStr(rsold(f.Key), f.Value) Then changed = True
                Next
                If changed Then
                    If Not tbl.Row_Updating(rsold, rsnew) OrElse tbl.Update(rsnew) <= 0 Then
                        FailureMessage = Language.Phrase("UpdateCancelled")
                        Return False
                    End If
                    tbl.Row_Updated(rsold, rsnew)
                End If
            Next
        Catch ex As Exception
            FailureMessage = ex.Message
            Return False
        Finally
            ObjForm.Index = 0
        End Try
        Return True
    End Function

#End Region

End Class
