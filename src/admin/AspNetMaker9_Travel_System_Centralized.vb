''' <summary>
''' Base class of every page of the site: the per-request state (language, security, connection,
''' form), the table objects and markup work variables of the page, and the shared ew_* helpers.
''' </summary>
Public Class AspNetMaker9_Travel_System_Centralized
    Inherits System.Web.UI.Page

    ' Table objects
    Public CompanyApplicationServices As cCompanyApplicationServices

    ''' <summary>
    ''' Like the other table objects, this field starts as Nothing and stays so until a page object
    ''' creates it.
    ''' </summary>
    Public CompanyApplicationServices_Archive As cCompanyApplicationServices_Archive

    Public CompanyApplicationServices_Archive_grid As cCompanyApplicationServices_Archive_grid

    Public Users As cUsers

    Public MailingList As cMailingList

    ''' <summary>
    ''' The list page's Client property reads and sets this field. Its constructor creates the
    ''' object only while the field is Nothing, and Page_Terminate disposes it.
    ''' </summary>
    Public Client As cClient

    Public Company_AboutDictionary As cCompany_AboutDictionary

    Public Main_Slider As cMain_Slider

    ' Work variables used by the markup
    Public emptywrk As Boolean

    Public selwrk As String

    Public alwrk As ArrayList

    Public odwrk As OrderedDictionary

    Public sSqlWrk As String

    Public sWhereWrk As String

    ' Row types
    Public Const EW_ROWTYPE_VIEW As Integer = 1

    ''' <summary>
    ''' RenderRow in the list page fills view values only when the table's RowType equals
    ''' EW_ROWTYPE_VIEW; other row types leave them unset.
    ''' </summary>
    Public Const EW_ROWTYPE_ADD As Integer = 2

    Public Const EW_ROWTYPE_EDIT As Integer = 3

    Public Const EW_ROWTYPE_SEARCH As Integer = 4

    Public Const EW_ROWTYPE_AGGREGATEINIT As Integer = 6

    Public Const EW_CLIENT_VALIDATE As Boolean = True

    Public Const EW_TEA_KEY As String = "YOUR_RANDOM_KEY"

    ''' <summary>
    ''' Prefix of the Session keys built with it, such as ..._UserID here and ..._Client_RecPerPage
    ''' in the list page, so the keys of this project stay apart.
    ''' </summary>
    Public Const EW_PROJECT_NAME As String = "Travel_System_Centralized"

#Region "Per-request state"

    ' Values kept for the current request only (a page run by Server.Execute shares them)
    Private Shared Property RequestItem(ByVal name As String) As Object
        Get
            ' The "EW_" prefix keeps these keys apart from other entries in HttpContext.Items.
            ' Being per request, a Shared property here is not seen by concurrent requests, unlike
            ' a Shared field.
            Return HttpContext.Current.Items("EW_" & name)
        End Get
        Set(ByVal v As Object)
            HttpContext.Current.Items("EW_" & name) = v
        End Set
    End Property

    ''' <summary>
    ''' Page objects create a cLanguage only while this is Nothing, so pages run in the same request
    ''' share one.
    ''' </summary>
    Public Shared Property Language() As cLanguage
        Get
            Return RequestItem("Language")
        End Get
        Set(ByVal v As cLanguage)
            RequestItem("Language") = v
        End Set
    End Property

    ''' <summary>
    ''' The list page's Page_Init assigns a new cAdvancedSecurity on every call, replacing any
    ''' earlier one in the request.
    ''' </summary>
    Public Shared Property Security() As cAdvancedSecurity
        Get
            Return RequestItem("Security")
        End Get
        Set(ByVal v As cAdvancedSecurity)
            RequestItem("Security") = v
        End Set
    End Property

    ''' <summary>
    ''' Created by the first page object that finds it Nothing. Page_Terminate disposes it, so it is
    ''' not reused after that.
    ''' </summary>
    Public Shared Property Conn() As cConnection
        Get
            Return RequestItem("Conn")
        End Get
        Set(ByVal v As cConnection)
            RequestItem("Conn") = v
        End Set
    End Property

    Public Shared Property ObjForm() As cFormObj
        Get
            Return RequestItem("ObjForm")
        End Get
        Set(ByVal v As cFormObj)
            RequestItem("ObjForm") = v
        End Set
    End Property

    Public Shared Property CurrentPage() As Object
        Get
            Return RequestItem("CurrentPage")
        End Get
        Set(ByVal v As Object)
            RequestItem("CurrentPage") = v
        End Set
    End Property

    Public Shared Property CurrentTable() As Object
        Get
            Return RequestItem("CurrentTable")
        End Get
        Set(ByVal v As Object)
            RequestItem("CurrentTable") = v
        End Set
    End Property

    Public Shared Property gsFormError() As String
        Get
            ' Convert.ToString turns a missing entry into "", so callers can test the error text
            ' without checking for Nothing.
            Return Convert.ToString(RequestItem("FormError"))
        End Get
        Set(ByVal v As String)
            RequestItem("FormError") = v
        End Set
    End Property

    ' Current user ID
    Public Shared Function CurrentUserID() As Object
        ' Read from Session, so unlike the values above it lasts across requests; it is Nothing
        ' until set.
        Return ew_Session(EW_PROJECT_NAME & "_UserID")
    End Function

    ' Global page events
    Public Sub Page_Loading()
    End Sub

    Public Sub Page_Unloaded()
    End Sub

#End Region

#Region "Page object base"

    Public Class AspNetMakerPage

        ''' <summary>
        ''' Table properties of a page object, such as Client, read and write the table-object
        ''' fields of this page.
        ''' </summary>
        Public m_ParentPage As AspNetMaker9_Travel_System_Centralized

        Public m_Page As Object

        Public m_PageID As String

        Public m_PageObjName As String

        Public m_PageObjTypeName As String

        Public m_TableName As String

        Public m_Table As Object

        Public ReadOnly Property ParentPage() As AspNetMaker9_Travel_System_Centralized
            Get
                Return m_ParentPage
            End Get
        End Property

        Public ReadOnly Property PageObjName() As String
            Get
                Return m_PageObjName
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property
    End Class

#End Region

#Region "Helpers"

    ' Session of the current request
    Public Shared Property ew_Session(ByVal name As String) As Object
        Get
            ' HttpContext.Current.Session is Nothing unless the handler takes part in session
            ' state, and then this line throws.
            Return HttpContext.Current.Session(name)
        End Get
        Set(ByVal v As Object)
            HttpContext.Current.Session(name) = v
        End Set
    End Property

    ' Query string value, "" when absent
    Public Shared Function ew_Get(ByVal name As String) As String
        ' QueryString gives Nothing for an absent key, and Convert.ToString makes that "", so
        ' callers compare with "".
        Return Convert.ToString(HttpContext.Current.Request.QueryString(name))
    End Function

    Public Shared Sub ew_Write(ByVal s As String)
        HttpContext.Current.Response.Write(s)
    End Sub

    ' No caching of pages
    Public Shared Sub ew_Header(ByVal cache As Boolean)
        If Not cache Then
            ' Both headers are sent so the page is fetched anew on each visit; passing True sends
            ' neither.
            HttpContext.Current.Response.Cache.SetCacheability(HttpCacheability.NoCache)
            HttpContext.Current.Response.Cache.SetNoStore()
        End If
    End Sub

    Public Shared Function ew_Empty(ByVal v As Object) As Boolean
        ' Nothing, DBNull and "" count as empty. Spaces alone do not, because the text is not
        ' trimmed.
        Return v Is Nothing OrElse IsDBNull(v) OrElse Convert.ToString(v) = ""
    End Function

    Public Shared Function ew_NotEmpty(ByVal v As Object) As Boolean
        Return Not ew_Empty(v)
    End Function

    ' Append a message, one per line
    Public Shared Sub ew_AddMessage(ByRef msg As String, ByVal s As String)
        If ew_Empty(s) Then Exit Sub
        ' The "<br>" goes only between messages: "a" then "b" gives "a<br>b", and an empty first
        ' message leaves no leading break.
        If ew_NotEmpty(msg) Then msg &= "<br>"
        msg &= s
    End Sub

    ' Text for a T-SQL string literal
    Public Shared Function ew_AdjustSql(ByVal v As Object) As String
        ' The value is trimmed and each ' is doubled, so it's becomes it''s; the caller supplies
        ' the enclosing quotes.
        Return Convert.ToString(v).Trim().Replace("'", "''")
    End Function

    Public Shared Function ew_HtmlEncode(ByVal v As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(v))
    End Function

    Public Shared Function ew_UrlEncode(ByVal v As Object) As String
        Return HttpUtility.UrlEncode(Convert.ToString(v))
    End Function

    ' Text for a double-quoted JavaScript string
    Public Shared Function ew_JsEncode2(ByVal s As Object) As String
        ' Backslashes are escaped first; if this step came later, the backslashes added for quotes
        ' and line breaks would be doubled again. For example, a"b becomes a\"b.
        Return Convert.ToString(s).Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Public Shared Function ew_BtnCaption(ByVal s As String) As String
        Return ew_HtmlEncode(s)
    End Function

    Public Shared Function ew_IsArrayList(ByVal v As Object) As Boolean
        Return TypeOf v Is ArrayList
    End Function

    Public Shared Function ew_SameStr(ByVal a As Object, ByVal b As Object) As Boolean
        ' Both sides go through Convert.ToString and Trim, so Nothing equals "" and "5 " equals 5.
        Return Convert.ToString(a).Trim() = Convert.ToString(b).Trim()
    End Function

    Public Shared Sub ew_SetAttr(ByVal attrs As Object, ByVal pairs As String(,))
        For i As Integer = 0 To pairs.GetUpperBound(0)
            ' Row i holds a name in column 0 and its value in column 1. GetUpperBound(0) is the
            ' last row index, so three rows loop 0 to 2, and a later duplicate name overwrites an
            ' earlier one.
            attrs(pairs(i, 0)) = pairs(i, 1)
        Next
    End Sub

    Public Shared Function ew_ConvertToBool(ByVal v As Object) As Boolean
        If ew_Empty(v) Then Return False
        Dim s As String = Convert.ToString(v)
        ' Only "1", "true" and "y" (any case) give True; "yes", "on" or "0" give False.
        Return s = "1" OrElse s.ToLower() = "true" OrElse s.ToLower() = "y"
    End Function

    Public Shared Function ew_ConvertToInt(ByVal v As Object) As Integer
        Dim i As Integer
        ' Text that is not a whole number within Integer range, such as "2.5" or "abc", gives 0.
        ' The list page treats 0 as "no value" for RecPerPage.
        If Integer.TryParse(Convert.ToString(v), i) Then Return i
        Return 0
    End Function

    ' File name of the current page
    Public Shared Function ew_CurrentPage() As String
        ' Request.Path carries no query string, so /admin/Clientlist.aspx yields Clientlist.aspx.
        Return ew_GetPageName(HttpContext.Current.Request.Path)
    End Function

    Public Shared Function ew_GetPageName(ByVal url As String) As String
        url = Convert.ToString(url)
        ' The query is cut first so a "/" inside it is not taken as the last separator. Without
        ' any "/", LastIndexOf gives -1 and the whole text is kept.
        If url.Contains("?") Then url = url.Substring(0, url.IndexOf("?"))
        Return url.Substring(url.LastIndexOf("/") + 1)
    End Function

    Public Shared Function ew_ConvertFullUrl(ByVal url As String) As String
        If ew_Empty(url) OrElse url.Contains("://") Then Return url
        ' A relative url is resolved against the request URL, so "login.aspx" requested from a
        ' page in /admin/ becomes /admin/login.aspx with the request's scheme and host.
        Return New Uri(HttpContext.Current.Request.Url, url).ToString()
    End Function

    Public Shared Function ew_CurrentDateTime() As Object
        Return DateTime.Now
    End Function

    ' Date formats: 7 = dd/mm/yyyy, 11 = dd/mm/yyyy hh:mm:ss
    Private Shared Function ew_DateFormat(ByVal fmt As Integer) As String
        ' Any code other than 11 gives the date-only pattern, so 7 and unknown codes alike yield
        ' dd/MM/yyyy.
        Return If(fmt = 11, "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy")
    End Function

    Public Shared Function ew_FormatDateTime(ByVal v As Object, ByVal fmt As Integer) As Object
        If ew_Empty(v) Then Return v
        Dim d As DateTime
        If TypeOf v Is DateTime Then
            d = v
        ElseIf Not DateTime.TryParse(Convert.ToString(v), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
            ' Text that cannot be read as a date is returned as it came, not as an error.
            Return v
        End If
        ' Invariant culture keeps "/" and ":" literal, whatever the server's culture.
        Return d.ToString(ew_DateFormat(fmt), Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Display text back to a date; text that is not a date is returned unchanged
    Public Shared Function ew_UnformatDateTime(ByVal v As Object, ByVal fmt As Integer) As Object
        If ew_Empty(v) OrElse TypeOf v Is DateTime Then Return v
        Dim d As DateTime
        ' Day comes first in every pattern. Single-digit days, months and time parts pass with or
        ' without a leading zero.
        If DateTime.TryParseExact(Convert.ToString(v).Trim(), New String() {ew_DateFormat(fmt), "d/M/yyyy", "d/M/yyyy H:m:s"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
        Return v
    End Function

    Public Shared Function ew_CheckEuroDate(ByVal v As Object) As Boolean
        ' Empty input comes back unchanged rather than as a DateTime, so it fails this check.
        Return TypeOf ew_UnformatDateTime(v, 7) Is DateTime
    End Function

    Public Shared Function ew_CheckNumber(ByVal v As Object) As Boolean
        Dim d As Double
        ' Empty counts as valid. With Float style and invariant culture, a sign, a "." and an
        ' exponent are accepted, but thousands separators and a "," decimal mark are not.
        Return ew_Empty(v) OrElse Double.TryParse(Convert.ToString(v), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
    End Function

    Public Shared Function ew_CheckEmail(ByVal v As Object) As Boolean
        Return ew_Empty(v) OrElse Text.RegularExpressions.Regex.IsMatch(Convert.ToString(v), "^[\w.+-]+@[\w-]+(\.[\w-]+)+$")
    End Function

#End Region

End Class
