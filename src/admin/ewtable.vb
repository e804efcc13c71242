''' <summary>
''' One field of a table object: its values on the page, its attributes and its captions.
''' </summary>
Public Class cField

    Public TblVar As String

    Public FldVar As String

    ''' <summary>
    ''' FldName is the column name in SQL and row dictionaries, while TblVar and FldVar build phrase
    ''' ids and Session keys.
    ''' </summary>
    Public FldName As String

    ''' <summary>
    ''' The value the page works with; the FormValue, QueryStringValue and DbValue setters write it,
    ''' and KeyFilter and Update read it.
    ''' </summary>
    Public CurrentValue As Object

    Public OldValue As Object

    Public ViewValue As Object

    Public EditValue As Object

    ''' <summary>
    ''' An empty value means no link, and LinkAttributes then returns "".
    ''' </summary>
    Public HrefValue As Object = ""

    Public ViewCustomAttributes As String = ""

    Public EditCustomAttributes As String = ""

    Public LinkCustomAttributes As String = ""

    Public TooltipValue As String = ""

    Public CustomMsg As String = ""

    Public FldIsDetailKey As Boolean

    Public [ReadOnly] As Boolean

    Public Visible As Boolean = True

    ''' <summary>
    ''' Rendered through AttributesText and emptied by ResetAttrs.
    ''' </summary>
    Public CellAttrs As New Dictionary(Of String, String)

    Public ViewAttrs As New Dictionary(Of String, String)

    Public EditAttrs As New Dictionary(Of String, String)

    Public LinkAttrs As New Dictionary(Of String, String)

    Private m_FormValue As Object

    Private m_DbValue As Object

    Public Sub New(ByVal tblVar As String, ByVal fldVar As String, ByVal fldName As String)
        Me.TblVar = tblVar
        Me.FldVar = fldVar
        Me.FldName = fldName
    End Sub

    ''' <summary>
    ''' The getter keeps returning the posted value even after CurrentValue is changed later.
    ''' </summary>
    Public Property FormValue() As Object
        Get
            Return m_FormValue
        End Get
        Set(ByVal v As Object)
            m_FormValue = v
            CurrentValue = v
        End Set
    End Property

    Public WriteOnly Property QueryStringValue() As Object
        Set(ByVal v As Object)
            CurrentValue = v
        End Set
    End Property

    ''' <summary>
    ''' Like FormValue, the setter keeps its own copy and also sets CurrentValue.
    ''' </summary>
    Public Property DbValue() As Object
        Get
            Return m_DbValue
        End Get
        Set(ByVal v As Object)
            m_DbValue = v
            CurrentValue = v
        End Set
    End Property

    ' Master key value, kept in Session
    Public Property SessionValue() As Object
        Get
            ' For table MailingList and field zName the key ends in
            ' "_MailingList_zName_SessionValue", so each field of each table has its own entry.
            Return ew_Session(EW_PROJECT_NAME & "_" & TblVar & "_" & FldVar & "_SessionValue")
        End Get
        Set(ByVal v As Object)
            ew_Session(EW_PROJECT_NAME & "_" & TblVar & "_" & FldVar & "_SessionValue") = v
        End Set
    End Property

    ' Sort direction, kept in Session
    Public Property Sort() As String
        Get
            ' A missing value converts to "".
            Return Convert.ToString(ew_Session(EW_PROJECT_NAME & "_" & TblVar & "_" & FldVar & "_Sort"))
        End Get
        Set(ByVal v As String)
            ew_Session(EW_PROJECT_NAME & "_" & TblVar & "_" & FldVar & "_Sort") = v
        End Set
    End Property

    Public ReadOnly Property FldCaption() As String
        Get
            ' Looks up "Table.Field.FldCaption", such as "MailingList.zName.FldCaption"; it gives
            ' "" when the file has no such line and needs the shared Language to be set.
            Return Language.FieldPhrase(TblVar, FldVar, "FldCaption")
        End Get
    End Property

    Public ReadOnly Property FldErrMsg() As String
        Get
            Return Language.FieldPhrase(TblVar, FldVar, "FldErrMsg")
        End Get
    End Property

    Public Function FldTagCaption(ByVal i As Integer) As String
        ' FldTagCaption(2) looks up the id ending in "FldTagCaption2".
        Return Language.FieldPhrase(TblVar, FldVar, "FldTagCaption" & i)
    End Function

    Public ReadOnly Property ListViewValue() As String
        Get
            If ew_Empty(ViewValue) Then Return "&nbsp;"
            Return Convert.ToString(ViewValue)
        End Get
    End Property

    ' Attribute text, each entry led by a space
    Public Shared Function AttributesText(ByVal attrs As Dictionary(Of String, String), ByVal custom As String) As String
        Dim s As String = ""
        For Each a As KeyValuePair(Of String, String) In attrs
            ' Entries with empty values are skipped and values are HTML-encoded, while custom is
            ' appended as written: {class: "x", id: ""} with custom "data-a=1" gives ` class="x"
            ' data-a=1`.
            If ew_NotEmpty(a.Value) Then s &= " " & a.Key & "=""" & ew_HtmlEncode(a.Value) & """"
        Next
        If ew_NotEmpty(custom) Then s &= " " & custom
        Return s
    End Function

    Public ReadOnly Property CellAttributes() As String
        Get
            Return AttributesText(CellAttrs, "")
        End Get
    End Property

    Public ReadOnly Property ViewAttributes() As String
        Get
            Return AttributesText(ViewAttrs, ViewCustomAttributes)
        End Get
    End Property

    Public ReadOnly Property EditAttributes() As String
        Get
            Return AttributesText(EditAttrs, EditCustomAttributes)
        End Get
    End Property

    ' "" when there is no link
    Public ReadOnly Property LinkAttributes() As String
        Get
            If ew_Empty(HrefValue) Then Return ""
            ' The copy keeps href and title out of LinkAttrs itself.
            Dim attrs As New Dictionary(Of String, String)(LinkAttrs)
            ' Replaces any href already in LinkAttrs.
            attrs("href") = Convert.ToString(HrefValue)
            If ew_NotEmpty(TooltipValue) Then attrs("title") = TooltipValue
            Return AttributesText(attrs, LinkCustomAttributes)
        End Get
    End Property

    Public Sub ResetAttrs()
        CellAttrs.Clear()
        ViewAttrs.Clear()
        EditAttrs.Clear()
        LinkAttrs.Clear()
    End Sub

    ' Puts the value (the default when empty) into rs under the column name, unless skip
    Public Sub SetDbValue(ByVal rs As OrderedDictionary, ByVal value As Object, ByVal [default] As Object, ByVal skip As Boolean)
        If skip Then Exit Sub
        ' With value "" and default 0 the column gets 0; skip leaves the column out of rs, so
        ' Insert and Update leave it untouched.
        rs(FldName) = If(ew_Empty(value), [default], value)
    End Sub
End Class

''' <summary>
''' What every table object has: its fields, the row state of the page, the Session-kept settings
''' and the parameterized Insert, Update and Delete of a table with one key.
''' </summary>
Public Class cTable
    Implements IDisposable

    Public TableVar As String

    ''' <summary>
    ''' The same as TableVar here; SQL, Insert, Update and Delete use TableName, while Session keys
    ''' and captions use TableVar.
    ''' </summary>
    Public TableName As String

    ''' <summary>
    ''' Keyed by FldVar in AddField order; ResetAttrs walks through it.
    ''' </summary>
    Public Fields As New OrderedDictionary

    ''' <summary>
    ''' Nothing until a subclass sets it; KeyFilter, Update and Delete all need it.
    ''' </summary>
    Public KeyField As cField

    ''' <summary>
    ''' Put after WHERE by SQL exactly as written.
    ''' </summary>
    Public CurrentFilter As String = ""

    Public CurrentAction As String = ""

    Public EventCancelled As Boolean

    Public RowType As Integer

    Public CancelMessage As String = ""

    Public SendEmail As Boolean

    Public UseTokenInUrl As Boolean

    Public Export As String = ""

    Public ExportAll As Boolean

    Public AllowAddDeleteRow As Boolean

    Public GridAddRowCount As Integer

    Public TableCustomInnerHtml As String = ""

    Public CssClass As String = ""

    Public RowAttrs As New Dictionary(Of String, String)

    Public Sub New(ByVal tableVar As String)
        Me.TableVar = tableVar
        Me.TableName = tableVar
    End Sub

    ' Adds a field; its column name is the field name unless given
    Protected Function AddField(ByVal fldVar As String, Optional ByVal fldName As String = Nothing) As cField
        Dim fld As New cField(TableVar, fldVar, If(fldName, fldVar))
        ' Adding the same fldVar twice replaces the earlier entry.
        Fields(fldVar) = fld
        Return fld
    End Function

    ' Value kept in Session for this table
    Protected Property SessionItem(ByVal name As String) As Object
        Get
            Return ew_Session(EW_PROJECT_NAME & "_" & TableVar & "_" & name)
        End Get
        Set(ByVal v As Object)
            ew_Session(EW_PROJECT_NAME & "_" & TableVar & "_" & name) = v
        End Set
    End Property

    Public ReadOnly Property TableCaption() As String
        Get
            Return Language.TablePhrase(TableVar, "TblCaption")
        End Get
    End Property

    ' The stored return address, else the list page
    Public Property ReturnUrl() As String
        Get
            If ew_NotEmpty(SessionItem("ReturnUrl")) Then Return SessionItem("ReturnUrl")
            ' The list page of this table, for example "MailingListlist.aspx".
            Return TableVar & "list.aspx"
        End Get
        Set(ByVal v As String)
            SessionItem("ReturnUrl") = v
        End Set
    End Property

    Public Property CurrentDetailTable() As String
        Get
            Return Convert.ToString(SessionItem("DetailTable"))
        End Get
        Set(ByVal v As String)
            SessionItem("DetailTable") = v
        End Set
    End Property

    Public Sub SetKey(ByVal name As String, ByVal value As Object)
        SessionItem("Key_" & name) = value
    End Sub

    Public Function GetKey(ByVal name As String) As Object
        Return SessionItem("Key_" & name)
    End Function

    ' Key filter, the key value adjusted as in the pages' own filters
    Public ReadOnly Property KeyFilter() As String
        Get
            ' The key value goes through ew_AdjustSql and is quoted as text.
            Return "[" & KeyField.FldName & "] = '" & ew_AdjustSql(KeyField.CurrentValue) & "'"
        End Get
    End Property

    Public Overridable ReadOnly Property SQL() As String
        Get
            ' With CurrentFilter "[Active] = 1" on MailingList this gives SELECT * FROM
            ' [dbo].[MailingList] WHERE [Active] = 1.
            Return "SELECT * FROM [dbo].[" & TableName & "]" & If(ew_NotEmpty(CurrentFilter), " WHERE " & CurrentFilter, "")
        End Get
    End Property

    Public ReadOnly Property RowAttributes() As String
        Get
            Dim attrs As New Dictionary(Of String, String)(RowAttrs)
            ' CssClass replaces any class in RowAttrs, and the copy leaves RowAttrs unchanged.
            If ew_NotEmpty(CssClass) Then attrs("class") = CssClass
            Return cField.AttributesText(attrs, "")
        End Get
    End Property

    Public Sub ResetAttrs()
        CssClass = ""
        RowAttrs.Clear()
        For Each fld As cField In Fields.Values
            fld.ResetAttrs()
        Next
    End Sub

    Public Function Insert(ByVal rs As OrderedDictionary) As Integer
        Dim cols As New List(Of String), params As New OrderedDictionary
        For Each f As DictionaryEntry In rs
            cols.Add("[" & f.Key & "]")
            ' Parameters are named @p0, @p1 and so on in rs order, so columns and values line up
            ' by position: {Name: "A", Email: Nothing} gives ([Name], [Email]) VALUES (@p0, @p1),
            ' with Email sent as NULL.
            params("@p" & params.Count) = f.Value
        Next
        ' An empty rs gives an empty column list, which SQL Server rejects.
        Dim names(params.Count - 1) As String
        params.Keys.CopyTo(names, 0)
        ' Returns the rows affected; the new identity comes from Conn.GetLastInsertId on the same
        ' connection.
        Return Conn.Execute("INSERT INTO [dbo].[" & TableName & "] (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", names) & ")", params)
    End Function

    ' Updates the row of the key field's current value; returns the rows affected
    Public Function Update(ByVal rs As OrderedDictionary) As Integer
        Dim sets As New List(Of String), params As New OrderedDictionary
        For Each f As DictionaryEntry In rs
            ' Numbered alongside the parameters, so the N in @pN matches; @key is added last and
            ' cannot clash with them.
            sets.Add("[" & f.Key & "] = @p" & params.Count)
            params("@p" & params.Count) = f.Value
        Next
        ' The row is chosen by KeyField.CurrentValue, not by rs, so the caller must set it first;
        ' a key column inside rs is updated too.
        params("@key") = KeyField.CurrentValue
        Return Conn.Execute("UPDATE [dbo].[" & TableName & "] SET " & String.Join(", ", sets) & " WHERE [" & KeyField.FldName & "] = @key", params)
    End Function

    Public Function Delete(ByVal rs As OrderedDictionary) As Integer
        Dim params As New OrderedDictionary
        ' Read from rs under the column name; a missing entry is sent as NULL, and "= NULL"
        ' matches no rows.
        params("@key") = rs(KeyField.FldName)
        Return Conn.Execute("DELETE FROM [dbo].[" & TableName & "] WHERE [" & KeyField.FldName & "] = @key", params)
    End Function

    ' Row events
    Public Sub Row_Selecting(ByRef filter As String)
    End Sub

    Public Sub Row_Selected(ByVal row As OrderedDictionary)
    End Sub

    Public Sub Row_Rendering()
    End Sub

    Public Sub Row_Rendered()
    End Sub

    Public Sub SetupFieldTitles()
    End Sub

    Public Function Row_Inserting(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary) As Boolean
        Return True
    End Function

    Public Sub Row_Inserted(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary)
    End Sub

    Public Function Row_Updating(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary) As Boolean
        Return True
    End Function

    Public Sub Row_Updated(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary)
    End Sub

    Public Function Row_Deleting(ByVal rs As OrderedDictionary) As Boolean
        Return True
    End Function

    Public Sub Row_Deleted(ByVal rs As OrderedDictionary)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
