''' <summary>
''' Database connection of one request. The temporary reader and each GetDataReader reader get a
''' connection of their own, so statements (and the transaction) of the main connection can run
''' while they are open. Everything is opened on first use and closed by Dispose.
''' </summary>
Public Class cConnection
    Implements IDisposable

    ''' <summary>
    ''' Opened on the first read of Connection and closed by Dispose.
    ''' </summary>
    Private m_Conn As SqlConnection

    ''' <summary>
    ''' Set by BeginTrans and cleared by CommitTrans or RollbackTrans; while set, GetCommand puts
    ''' every Execute, ExecuteScalar and GetRows command inside it.
    ''' </summary>
    Private m_Trans As SqlTransaction

    ''' <summary>
    ''' Only one temporary reader is kept, so that GetTempDataReader and Dispose can close it.
    ''' </summary>
    Private m_TempReader As SqlDataReader

    Public Shared Function NewConnection() As SqlConnection
        ' Each call opens a new connection from the named connection string, and the caller owns
        ' it.
        Dim c As New SqlConnection(ConfigurationManager.ConnectionStrings("Travel_System_Centralized").ConnectionString)
        c.Open()
        Return c
    End Function

    ' Main connection
    Public ReadOnly Property Connection() As SqlConnection
        Get
            If m_Conn Is Nothing Then m_Conn = NewConnection()
            Return m_Conn
        End Get
    End Property

    ' Command on the main connection (in the open transaction), values as parameters
    Public Function GetCommand(ByVal sql As String, Optional ByVal params As OrderedDictionary = Nothing) As SqlCommand
        ' SqlClient rejects a command on a connection with a pending transaction unless the
        ' command carries that transaction; m_Trans is Nothing when none is open.
        Dim cmd As New SqlCommand(sql, Connection, m_Trans)
        If params IsNot Nothing Then
            For Each p As DictionaryEntry In params
                ' A parameter whose value is Nothing is not sent by SqlClient, so Nothing becomes
                ' DBNull.Value and is sent as SQL NULL; the keys must match the @names in sql.
                cmd.Parameters.AddWithValue(p.Key, If(p.Value Is Nothing, DBNull.Value, p.Value))
            Next
        End If
        Return cmd
    End Function

    Public Function Execute(ByVal sql As String, Optional ByVal params As OrderedDictionary = Nothing) As Integer
        Return GetCommand(sql, params).ExecuteNonQuery()
    End Function

    Public Function ExecuteScalar(ByVal sql As String, Optional ByVal params As OrderedDictionary = Nothing) As Object
        Return GetCommand(sql, params).ExecuteScalar()
    End Function

    ' The one temporary reader; the previous one is closed first
    Public Function GetTempDataReader(ByVal sql As String) As SqlDataReader
        ' Closing the previous reader also closes its own connection, so at most one temporary
        ' connection stays open.
        CloseTempDataReader()
        m_TempReader = GetDataReader(sql)
        Return m_TempReader
    End Function

    Public Sub CloseTempDataReader()
        If m_TempReader IsNot Nothing Then m_TempReader.Close()
        m_TempReader = Nothing
    End Sub

    ' A reader the caller closes
    Public Function GetDataReader(ByVal sql As String) As SqlDataReader
        ' CloseConnection ties the new connection to the reader, so closing the reader closes it;
        ' the command runs outside m_Trans.
        Return New SqlCommand(sql, NewConnection()).ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    ' Current row by column name, Nothing without one
    Public Function GetRow(ByRef dr As SqlDataReader) As OrderedDictionary
        ' The caller must already have called Read so that a current row exists.
        If dr Is Nothing OrElse dr.IsClosed Then Return Nothing
        Dim row As New OrderedDictionary
        Try
            For i As Integer = 0 To dr.FieldCount - 1
                ' Columns with the same name keep only the last value.
                row(dr.GetName(i)) = dr.GetValue(i)
            Next
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
        Return row
    End Function

    ' All rows, each in column order
    Public Function GetRows(ByVal sql As String, Optional ByVal params As OrderedDictionary = Nothing) As ArrayList
        Dim rows As New ArrayList
        ' The reader runs on the main connection within any open transaction; Using closes it
        ' before returning, so the connection is free for the next command.
        Using dr As SqlDataReader = GetCommand(sql, params).ExecuteReader()
            While dr.Read()
                Dim row As New OrderedDictionary
                For i As Integer = 0 To dr.FieldCount - 1
                    ' A repeated column name is stored under its ordinal instead: for SELECT a.ID,
                    ' b.ID the keys are "ID" and "1".
                    row(If(row.Contains(dr.GetName(i)), i.ToString(), dr.GetName(i))) = dr.GetValue(i)
                Next
                rows.Add(row)
            End While
        End Using
        Return rows
    End Function

    Public Function GetLastInsertId() As Object
        ' SCOPE_IDENTITY gives the last identity created in the current session and scope, so this
        ' must run on the main connection right after the insert; it returns DBNull when there was
        ' none.
        Return ExecuteScalar("SELECT SCOPE_IDENTITY()")
    End Function

    Public Sub BeginTrans()
        ' SqlConnection allows one transaction at a time, so calling this again before a commit or
        ' rollback throws.
        m_Trans = Connection.BeginTransaction()
    End Sub

    Public Sub CommitTrans()
        ' Without an open transaction this does nothing; clearing the field lets later commands
        ' run outside the transaction.
        If m_Trans IsNot Nothing Then m_Trans.Commit()
        m_Trans = Nothing
    End Sub

    Public Sub RollbackTrans()
        If m_Trans IsNot Nothing Then m_Trans.Rollback()
        m_Trans = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The temporary reader is closed, then the uncommitted transaction is rolled back, then
        ' the main connection is closed; readers from GetDataReader are still the caller's to
        ' close.
        CloseTempDataReader()
        If m_Trans IsNot Nothing Then RollbackTrans()
        If m_Conn IsNot Nothing Then m_Conn.Close()
        m_Conn = Nothing
    End Sub
End Class

''' <summary>
''' Phrases and captions from the language file (App_Data/english.txt, "id=text" lines; table
''' captions as "Table.TblCaption", field phrases as "Table.Field.FldCaption").
''' </summary>
Public Class cLanguage

    ''' <summary>
    ''' Shared by every instance, so the file is read once per application domain and changes to it
    ''' are not seen until a restart.
    ''' </summary>
    Private Shared m_Phrases As Dictionary(Of String, String)

    Public Sub New(ByVal page As Object)
        If m_Phrases IsNot Nothing Then Exit Sub
        Dim phrases As New Dictionary(Of String, String)
        For Each line As String In IO.File.ReadAllLines(HttpContext.Current.Server.MapPath("~/App_Data/english.txt"))
            ' The line is split at the first "=" and the text may itself contain "=": "a=b=c"
            ' gives id "a" and text "b=c"; a later line with the same id replaces the earlier one.
            If line.Contains("=") Then phrases(line.Substring(0, line.IndexOf("="))) = line.Substring(line.IndexOf("=") + 1)
        Next
        ' Assigned only after the whole file is read, so a failed read leaves it Nothing and the
        ' next constructor tries again.
        m_Phrases = phrases
    End Sub

    Public Function Phrase(ByVal id As String) As String
        Dim s As String = Nothing
        ' An unknown id gives ""; a cLanguage must have been constructed first, or m_Phrases is
        ' Nothing.
        If m_Phrases.TryGetValue(id, s) Then Return s
        Return ""
    End Function

    Public Function TablePhrase(ByVal tbl As String, ByVal id As String) As String
        ' TablePhrase("MailingList", "TblCaption") looks up "MailingList.TblCaption".
        Return Phrase(tbl & "." & id)
    End Function

    Public Function FieldPhrase(ByVal tbl As String, ByVal fld As String, ByVal id As String) As String
        Return Phrase(tbl & "." & fld & "." & id)
    End Function

    ' The page-wide phrases as a JavaScript object for ewLanguage
    Public Function JsPhrases() As String
        Dim sb As New Text.StringBuilder("{")
        For Each p As KeyValuePair(Of String, String) In m_Phrases
            ' Only ids without a dot are included, which leaves out the table and field phrases.
            If Not p.Key.Contains(".") Then sb.Append("""" & ew_JsEncode2(p.Key) & """:""" & ew_JsEncode2(p.Value) & """,")
        Next
        ' The trailing comma is dropped; with no phrases the result is "{}".
        Return sb.ToString().TrimEnd(","c) & "}"
    End Function
End Class

''' <summary>
''' Log-in against [dbo].[Users], the user level's rights per table from
''' [dbo].[UserLevelPermissions] (1 add, 2 delete, 4 edit, 8 list) and the remember-me cookie.
''' </summary>
Public Class cAdvancedSecurity

    ''' <summary>
    ''' Permission bits of the table from the last LoadCurrentUserLevel; 0 means no rights.
    ''' </summary>
    Private m_Permission As Integer

    Private m_UserID As Object

    Public Sub New(ByVal page As Object)
    End Sub

    Private Shared Property SessionItem(ByVal name As String) As Object
        Get
            Return ew_Session(EW_PROJECT_NAME & "_" & name)
        End Get
        Set(ByVal v As Object)
            ew_Session(EW_PROJECT_NAME & "_" & name) = v
        End Set
    End Property

    Public Function IsLoggedIn() As Boolean
        ' A missing Session value converts to "", so the user counts as logged out.
        Return Convert.ToString(SessionItem("Status")) = "login"
    End Function

    ' Signs in when user name and password match; autologin keeps them in the remember-me cookie
    Public Function ValidateUser(ByVal usr As String, ByVal pwd As String, ByVal autologin As Boolean) As Boolean
        Dim params As New OrderedDictionary
        params("@UserName") = usr
        params("@Password") = pwd
        ' Uses the shared Conn, which the page must create before calling this; both values are
        ' sent as parameters.
        Dim rows As ArrayList = Conn.GetRows("SELECT [UserID], [UserLevelID] FROM [dbo].[Users] WHERE [UserName] = @UserName AND [Password] = @Password", params)
        ' An empty user name is refused even when a row matches; if there are several matches, the
        ' first row's ids are used.
        If rows.Count = 0 OrElse ew_Empty(usr) Then Return False
        SessionItem("Status") = "login"
        SessionItem("UserName") = usr
        SessionItem("UserID") = CType(rows(0), OrderedDictionary)("UserID")
        SessionItem("UserLevel") = CType(rows(0), OrderedDictionary)("UserLevelID")
        If autologin Then
            Dim cookie As New HttpCookie(EW_PROJECT_NAME)
            cookie("username") = usr
            ' The password is kept encrypted with cTEA under EW_TEA_KEY so that AutoLogin can
            ' decrypt it; the cookie lasts 365 days from today.
            cookie("password") = cTEA.Encrypt(pwd, EW_TEA_KEY)
            cookie.Expires = DateTime.Today.AddDays(365)
            HttpContext.Current.Response.Cookies.Add(cookie)
        End If
        Return True
    End Function

    ' Sign in from the remember-me cookie
    Public Sub AutoLogin()
        Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies(EW_PROJECT_NAME)
        If cookie Is Nothing OrElse ew_Empty(cookie("username")) Then Exit Sub
        ' ValidateUser needs Conn, so one is created if the page has none.
        If Conn Is Nothing Then Conn = New cConnection()
        ' False keeps this sign-in from rewriting the cookie; a failed match leaves the user
        ' logged out with no error.
        ValidateUser(cookie("username"), cTEA.Decrypt(cookie("password"), EW_TEA_KEY), False)
    End Sub

    Public Sub SaveLastUrl()
        ' RawUrl includes the query string, so the login page returns to the same page with its
        ' parameters.
        SessionItem("LastUrl") = HttpContext.Current.Request.RawUrl
    End Sub

    Public ReadOnly Property LastUrl() As String
        Get
            Return Convert.ToString(SessionItem("LastUrl"))
        End Get
    End Property

    Public Sub LoadCurrentUserLevel(ByVal table As String)
        ' Reset first so that a logged-out user has no rights.
        m_Permission = 0
        If Not IsLoggedIn() Then Exit Sub
        Dim params As New OrderedDictionary
        params("@UserLevelID") = SessionItem("UserLevel")
        params("@TableName") = table
        m_Permission = ew_ConvertToInt(Conn.ExecuteScalar("SELECT [Permission] FROM [dbo].[UserLevelPermissions] WHERE [UserLevelID] = @UserLevelID AND [TableName] = @TableName", params))
    End Sub

    ''' <summary>
    ''' Example: Permission 12 (8 + 4) makes CanList and CanEdit true and CanAdd and CanDelete
    ''' false.
    ''' </summary>
    Public ReadOnly Property CanAdd() As Boolean
        Get
            Return (m_Permission And 1) <> 0
        End Get
    End Property

    Public ReadOnly Property CanDelete() As Boolean
        Get
            Return (m_Permission And 2) <> 0
        End Get
    End Property

    Public ReadOnly Property CanEdit() As Boolean
        Get
            Return (m_Permission And 4) <> 0
        End Get
    End Property

    Public ReadOnly Property CanList() As Boolean
        Get
            Return (m_Permission And 8) <> 0
        End Get
    End Property

    Public Sub LoadUserID()
        m_UserID = SessionItem("UserID")
    End Sub

    Public Sub TablePermission_Loading()
    End Sub

    Public Sub TablePermission_Loaded()
    End Sub

    Public Sub UserID_Loading()
    End Sub

    Public Sub UserID_Loaded()
    End Sub
End Class

''' <summary>
''' The posted form. With Index n above 0, a name like x_Field reads the grid row's x{n}_Field.
''' </summary>
Public Class cFormObj

    ''' <summary>
    ''' 0 reads plain form names; n above 0 reads grid row n.
    ''' </summary>
    Public Index As Integer = 0

    Private Function FormName(ByVal name As String) As String
        ' Only names with "_" as their second character are changed: with Index 3, "x_Name"
        ' becomes "x3_Name", but "xy_Name" stays as it is.
        If Index > 0 AndAlso name.IndexOf("_") = 1 Then Return name.Substring(0, 1) & Index & name.Substring(1)
        Return name
    End Function

    Public Function GetValue(ByVal name As String) As String
        ' A missing field converts to ""; use HasValue to tell a missing field from an empty one.
        Return Convert.ToString(HttpContext.Current.Request.Form(FormName(name)))
    End Function

    Public Function HasValue(ByVal name As String) As Boolean
        Return HttpContext.Current.Request.Form(FormName(name)) IsNot Nothing
    End Function
End Class

''' <summary>
''' TEA block cipher (32 rounds, zero padding), hex output so the text is safe in attributes and URLs.
''' </summary>
Public Class cTEA

    ''' <summary>
    ''' Added to sum once per round; Decrypt starts from 32 times this value and subtracts it.
    ''' </summary>
    Private Const Delta As UInteger = &H9E3779B9UI

    Private Shared Function KeyWords(ByVal key As String) As UInteger()
        ' The UTF-8 key is padded with zero bytes or cut to 16 bytes, so keys that share their
        ' first 16 bytes act the same.
        Dim b(15) As Byte
        Dim kb As Byte() = Text.Encoding.UTF8.GetBytes(key)
        Array.Copy(kb, b, Math.Min(16, kb.Length))
        ' Four 32-bit words read in the machine's byte order.
        Return New UInteger() {BitConverter.ToUInt32(b, 0), BitConverter.ToUInt32(b, 4), BitConverter.ToUInt32(b, 8), BitConverter.ToUInt32(b, 12)}
    End Function

    Public Shared Function Encrypt(ByVal data As String, ByVal key As String) As String
        Dim k As UInteger() = KeyWords(key)
        Dim b As Byte() = Text.Encoding.UTF8.GetBytes(Convert.ToString(data))
        ' Zero-pads to a multiple of 8 bytes, at least 8: 0 bytes become 8, 5 become 8 and 9
        ' become 16.
        ReDim Preserve b(Math.Max(8, ((b.Length + 7) \ 8) * 8) - 1)
        Dim sb As New Text.StringBuilder
        For i As Integer = 0 To b.Length - 1 Step 8
            Dim v0 As UInteger = BitConverter.ToUInt32(b, i), v1 As UInteger = BitConverter.ToUInt32(b, i + 4), sum As UInteger = 0
            For r As Integer = 1 To 32
                sum = Add(sum, Delta)
                ' Add wraps modulo 2^32, because plain UInteger addition in VB throws on overflow;
                ' shifts drop their high bits without error.
                v0 = Add(v0, Add(v1 << 4, k(0)) Xor Add(v1, sum) Xor Add(v1 >> 5, k(1)))
                v1 = Add(v1, Add(v0 << 4, k(2)) Xor Add(v0, sum) Xor Add(v0 >> 5, k(3)))
            Next
            ' Each 8-byte block becomes 16 uppercase hex digits, so the output has twice the
            ' padded byte length.
            sb.Append(v0.ToString("X8")).Append(v1.ToString("X8"))
        Next
        Return sb.ToString()
    End Function

    Public Shared Function Decrypt(ByVal data As String, ByVal key As String) As String
        Dim k As UInteger() = KeyWords(key)
        data = Convert.ToString(data)
        ' Only whole 16-digit blocks are decrypted: 20 digits give a 10-byte buffer, bytes 0–7
        ' come from the one block, and bytes 8–9 stay zero and are trimmed.
        Dim b(data.Length \ 2 - 1) As Byte
        For i As Integer = 0 To (data.Length \ 16) * 16 - 1 Step 16
            Dim v0 As UInteger = UInteger.Parse(data.Substring(i, 8), Globalization.NumberStyles.HexNumber)
            Dim v1 As UInteger = UInteger.Parse(data.Substring(i + 8, 8), Globalization.NumberStyles.HexNumber)
            ' Computed in ULong and masked, this is the value of sum after Encrypt's 32 rounds.
            Dim sum As UInteger = CUInt((CULng(Delta) * 32UL) And &HFFFFFFFFUL)
            For r As Integer = 1 To 32
                ' The rounds are undone in reverse order of Encrypt: v1 first, then v0, then sum
                ' is stepped back.
                v1 = Subtract(v1, Add(v0 << 4, k(2)) Xor Add(v0, sum) Xor Add(v0 >> 5, k(3)))
                v0 = Subtract(v0, Add(v1 << 4, k(0)) Xor Add(v1, sum) Xor Add(v1 >> 5, k(1)))
                sum = Subtract(sum, Delta)
            Next
            ' The block at hex offset i fills bytes i/2 to i/2+7.
            BitConverter.GetBytes(v0).CopyTo(b, i \ 2)
            BitConverter.GetBytes(v1).CopyTo(b, i \ 2 + 4)
        Next
        ' Removes the zero padding, along with any NUL characters that ended the original text.
        Return Text.Encoding.UTF8.GetString(b).TrimEnd(ChrW(0))
    End Function

    Private Shared Function Add(ByVal a As UInteger, ByVal b As UInteger) As UInteger
        ' Widened to ULong and masked to 32 bits, so the sum wraps instead of throwing.
        Return CUInt((CULng(a) + b) And &HFFFFFFFFUL)
    End Function

    Private Shared Function Subtract(ByVal a As UInteger, ByVal b As UInteger) As UInteger
        ' Adding 2^32 first keeps the ULong from going below zero: a = 1 and b = 2 give
        ' &HFFFFFFFF.
        Return CUInt((CULng(a) + &H100000000UL - b) And &HFFFFFFFFUL)
    End Function
End Class
