''' <summary>
''' Table object of [dbo].[CompanyApplicationServices_Archive].
''' </summary>
Public Class cCompanyApplicationServices_Archive
    Inherits cTable

    Public ArchiveID As cField

    Public ComAppServ_ID As cField

    Public FromDate As cField

    Public ToDate As cField

    Public Price As cField

    Public IsPaid As cField

    Public PayDate As cField

    Public Sub New(ByVal page As Object)
        MyBase.New("CompanyApplicationServices_Archive")
        ArchiveID = AddField("ArchiveID")
        ComAppServ_ID = AddField("ComAppServ_ID")
        FromDate = AddField("FromDate")
        ToDate = AddField("ToDate")
        Price = AddField("Price")
        IsPaid = AddField("IsPaid")
        PayDate = AddField("PayDate")
        KeyField = ArchiveID
    End Sub

    Private m_DetailEdit As Object

    ' Edit right of the logged-in user on this table (a security object of its own, so the
    ' page's Security keeps the rights it loaded for its own table)
    Public ReadOnly Property DetailEdit() As Boolean
        Get
            If m_DetailEdit Is Nothing Then
                Dim sec As New cAdvancedSecurity(Nothing)
                sec.LoadCurrentUserLevel(TableVar)
                m_DetailEdit = sec.CanEdit
            End If
            Return m_DetailEdit
        End Get
    End Property

    ' Query string for the grid page; the caller appends the master key
    Public ReadOnly Property DetailParms() As String
        Get
            Return "showmaster=" & ew_UrlEncode(CurrentMasterTable)
        End Get
    End Property

    ' Grid settings, kept in Session so the grid page run by Server.Execute sees them
    Public Property CurrentMode() As String
        Get
            Return Convert.ToString(SessionItem("Mode"))
        End Get
        Set(ByVal v As String)
            SessionItem("Mode") = v
        End Set
    End Property

    Public Shadows Property CurrentAction() As String
        Get
            Return Convert.ToString(SessionItem("Action"))
        End Get
        Set(ByVal v As String)
            SessionItem("Action") = v
        End Set
    End Property

    Public Property CurrentMasterTable() As String
        Get
            Return Convert.ToString(SessionItem("MasterTable"))
        End Get
        Set(ByVal v As String)
            SessionItem("MasterTable") = v
        End Set
    End Property

    Public Property StartRecordNumber() As Integer
        Get
            Return Math.Max(1, ew_ConvertToInt(SessionItem("Start")))
        End Get
        Set(ByVal v As Integer)
            SessionItem("Start") = v
        End Set
    End Property
End Class
