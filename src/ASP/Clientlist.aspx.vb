Option Explicit On

Namespace ASP

''' <summary>
''' Extends the Clientlist class in the global namespace and adds the page's one-time setup, control
''' tree and hand-written rendering for ~/admin/Clientlist.aspx. The render code reaches Client,
''' Client_list, Security and Language through members it does not declare here.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()> _
Public Class Clientlist
    Inherits Global.Clientlist

    ''' <summary>
    ''' Shared by every instance in the application domain. It is set True only after the string
    ''' resource and the file dependencies are stored, so the later constructors skip that work.
    ''' </summary>
    Private Shared __initialized As Boolean

    ''' <summary>
    ''' Holds the value from ReadStringResource, read once and reused. FrameworkInitialize passes it
    ''' to SetStringResourcePointer for every instance.
    ''' </summary>
    Private Shared __stringResource As Object

    ''' <summary>
    ''' Holds the wrapped form of the six dependency paths, built once in the constructor.
    ''' FrameworkInitialize hands the same object to each new page instance.
    ''' </summary>
    Private Shared __fileDependencies As Object

    ''' <summary>
    ''' Runs on every request because each request gets a new page instance. Only the block inside
    ''' the __initialized check is limited to the first construction.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        ' Sets the page's own virtual path. It matches the first entry of the dependency list
        ' below.
        Me.AppRelativeVirtualPath = "~/admin/Clientlist.aspx"
        ' With the shared flag still False, all three shared fields are filled in order, and the
        ' flag is set last.
        If Not __initialized Then
            ' Reads the page's string resource from its assembly. The build step in
            ' build/StringResource.vb writes a resource of type 0xEBB, id 101 for the precompiled
            ' pages to read.
            __stringResource = Me.ReadStringResource()
            ' The array is declared with upper bound 5, so it holds exactly six paths, indexes 0
            ' to 5. Adding a dependency means raising that bound.
            Dim dependencies(5) As String
            dependencies(0) = "~/admin/Clientlist.aspx"
            dependencies(1) = "~/admin/ewmenu.ascx"
            dependencies(2) = "~/admin/ewmenu.ascx.vb"
            dependencies(3) = "~/admin/masterpage.master"
            dependencies(4) = "~/admin/masterpage.master.vb"
            dependencies(5) = "~/admin/Clientlist.aspx.vb"
            ' The path array is wrapped once here and kept in the shared field.
            ' AddWrappedFileDependencies registers it on each instance later.
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' Assigned on every construction, not only the first. The value is in seconds and applies
        ' to the current request's server object.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Called when the content template registered in __BuildControlTree is instantiated. It
    ''' receives the container control that the master page places in its content area.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlContent(ByVal __ctrl As System.Web.UI.Control)
        ' The container then renders by calling __RenderContent instead of rendering child
        ' controls. All of the page's visible markup therefore comes from that one method writing
        ' to __w.
        __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf Me.__RenderContent))
    End Sub

    ''' <summary>
    ''' Writes the whole list page in one pass. The order is: the client scripts, the title,
    ''' messages, the upper pager panel, the data grid inside a post form, the lower pager panel and
    ''' the footer script. Record loading and paging state are set up at the top, before any pager
    ''' is built from them.
    ''' </summary>
    Private Sub __RenderContent(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
        ' Written unconditionally, before the export check, so export output also begins with a
        ' line break.
        __w.Write(vbCrLf)
        ' An empty Export value means normal browser viewing. Only then are the script includes
        ' and the client-side page object emitted.
        If ew_Empty(Client.Export) Then
            __w.Write(vbCrLf & "<script src=""jquery/jquery-1.8.3.js"" type=""text/javascript""></script>" & vbCrLf & _
                "<script src=""phpjs/ew.js"" type=""text/javascript""></script>" & vbCrLf & _
                "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & _
                "<!--" & vbCrLf & _
                "// Write your client startup script here" & vbCrLf & _
                "// document.write(""page loaded"")" & vbCrLf & _
                "//-->" & vbCrLf & _
                "</script>" & vbCrLf & _
                "<script src=""ewmobile.js"" type=""text/javascript""></script>" & vbCrLf & _
                "<script src=""ewlookup.js"" type=""text/javascript""></script>" & vbCrLf & _
                "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & _
                "//<!--")
            ' Declares a client-side page object with the same name as the server object, and
            ' turns on its JavaScript validation flag.
            __w.Write(vbCrLf & "var Client_list = new ew_Page(""Client_list"");" & vbCrLf & "Client_list.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            ' Closes the inline script block opened at the end of the previous write.
            __w.Write("// -->" & vbCrLf & "</script>" & vbCrLf)
        End If

        ' Eg: Show all records
        If (Not ew_Empty(Client.Export)) AndAlso Client.Export = "print" Then
        End If
        ' Loads the records before anything uses TotalRecs, DisplayRecs or StartRec. Every later
        ' count and pager calculation depends on this running first.
        Client_list.Recordset = Client_list.LoadRecordset()
        ' Starts at record 1. SetUpStartRec may then move the start to another page.
        Client_list.StartRec = 1
        ' A display count of zero or less means no paging. For example, DisplayRecs 0 with
        ' TotalRecs 137 becomes 137, so everything shows on one page.
        If Client_list.DisplayRecs <= 0 Then ' Display all records
            Client_list.DisplayRecs = Client_list.TotalRecs
        End If
        ' When all records are being exported, SetUpStartRec is skipped and StartRec stays 1, so
        ' the export begins at the first record.
        If Not (Client.ExportAll AndAlso ew_NotEmpty(Client.Export)) Then
            ' Must run before a pager is created, because cPrevNextPager is given StartRec,
            ' DisplayRecs and TotalRecs at construction.
            Client_list.SetUpStartRec() ' Set up start record position
        End If
        ' Title line: the table-type phrase followed directly by the table caption, with no space
        ' written between them.
        __w.Write(vbCrLf & "<p class=""aspnetmaker ewTitle"" style=""white-space: nowrap;"">")
        __w.Write(Language.Phrase("TblTypeTABLE"))
        __w.Write(Client.TableCaption)
        __w.Write(vbCrLf & "&nbsp;&nbsp;")
        ' Export options are rendered between the caption and the closing paragraph tag, through
        ' their own Render call rather than a __w.Write.
        Client_list.ExportOptions.Render("body")
        __w.Write(vbCrLf & "</p>" & vbCrLf)
        ' Page header and message output come before the grid's outer table is opened.
        Client_list.ShowPageHeader()
        Client_list.ShowMessage()
        ' Opens the outer grid table. It is closed only after the lower panel, so the upper panel,
        ' the data form and the lower panel all sit in one cell.
        __w.Write(vbCrLf & "<br />" & vbCrLf & "<table cellspacing=""0"" class=""ewGrid""><tr><td class=""ewGridContent"">" & vbCrLf)
        ' The whole upper panel, with the pager and the add link, is left out when exporting.
        If ew_Empty(Client.Export) Then ' Export records only, do not show pager and export options
            __w.Write(vbCrLf & "<div class=""ewGridUpperPanel"">" & vbCrLf)
            ' In grid add or grid edit mode the pager form is left out, but the add-link div below
            ' is still written.
            If Client.CurrentAction <> "gridadd" AndAlso Client.CurrentAction <> "gridedit" Then ' Not Grid Add/Edit mode
                ' The pager form has no method attribute, so a browser submits it with GET. Its
                ' page number and records-per-page fields travel in the query string.
                __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                ' Created only if no pager exists yet, using the start and count values settled
                ' above. The lower panel reuses this same object.
                If Client_list.Pager Is Nothing Then Client_list.Pager = New cPrevNextPager(Client_list.StartRec, Client_list.DisplayRecs, Client_list.TotalRecs)
                ' With at least one record, full navigation is written. Otherwise a single message
                ' explains the empty result.
                If Client_list.Pager.RecordCount > 0 Then
                    __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                    __w.Write(Language.Phrase("Page"))
                    __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                    ' Each navigation button is either a link to its start record or a greyed
                    ' image with no link. The pager object decides this through Enabled.
                    If Client_list.Pager.FirstButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        ' The text start= is appended directly to PageUrl; no separator is added
                        ' here.
                        __w.Write(Client_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(Client_list.Pager.FirstButton.Start)
                        __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerFirst"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerFirst"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                    If Client_list.Pager.PrevButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(Client_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(Client_list.Pager.PrevButton.Start)
                        __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerPrevious"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerPrevious"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    ' The current page number goes into an editable text box named and identified
                    ' as pageno.
                    __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                    __w.Write("pageno")
                    __w.Write(""" id=""")
                    __w.Write("pageno")
                    __w.Write(""" value=""")
                    __w.Write(Client_list.Pager.CurrentPage)
                    __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                    If Client_list.Pager.NextButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(Client_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(Client_list.Pager.NextButton.Start)
                        __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerNext"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerNext"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                    If Client_list.Pager.LastButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(Client_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(Client_list.Pager.LastButton.Start)
                        __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerLast"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerLast"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    ' Closes the buttons with the phrase for "of" and the page count, then shows
                    ' the first and last record numbers of the page against the total.
                    __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                    __w.Write(Language.Phrase("Of"))
                    __w.Write("&nbsp;")
                    __w.Write(Client_list.Pager.PageCount)
                    __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                    __w.Write(Language.Phrase("Record"))
                    __w.Write("&nbsp;")
                    __w.Write(Client_list.Pager.FromIndex)
                    __w.Write("&nbsp;")
                    __w.Write(Language.Phrase("To"))
                    __w.Write("&nbsp;")
                    __w.Write(Client_list.Pager.ToIndex)
                    __w.Write("&nbsp;")
                    __w.Write(Language.Phrase("Of"))
                    __w.Write("&nbsp;")
                    __w.Write(Client_list.Pager.RecordCount)
                    __w.Write("</span>" & vbCrLf)
                Else
                    ' An empty result is reported differently depending on access. Without list
                    ' permission, the no-permission phrase is shown whatever the search state.
                    If Security.CanList Then
                        ' When SearchWhere holds exactly this literal, the user is asked to enter
                        ' search criteria. Any other value gets the no-record phrase.
                        If Client_list.SearchWhere = "0=101" Then
                            __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("EnterSearchCriteria"))
                            __w.Write("</span>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("NoRecord"))
                            __w.Write("</span>" & vbCrLf & vbTab)
                        End If
                    Else
                        __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("NoPermission"))
                        __w.Write("</span>" & vbCrLf & vbTab)
                    End If
                End If
                __w.Write(vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                ' The records-per-page selector appears only when there are records. The message
                ' branch above can still show with TotalRecs at 0.
                If Client_list.TotalRecs > 0 Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                    __w.Write(Language.Phrase("RecordsPerPage"))
                    ' The hidden field t carries the table name with the selector's form
                    ' submission.
                    __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""Client"" />" & vbCrLf & "<select name=""")
                    __w.Write("RecPerPage")
                    __w.Write(""" id=""")
                    __w.Write("RecPerPage")
                    ' Changing the selection submits the pager form at once, sending RecPerPage
                    ' with the chosen value.
                    __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                    ' Only 20, 50 and 100 can be marked selected. A DisplayRecs of 25, or one
                    ' raised to TotalRecs above, marks none, so the browser shows the first
                    ' option.
                    If Client_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                    __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                    If Client_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                    __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                    If Client_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                    __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                End If
                __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
            End If
            __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
            ' The add link is written only when the security object allows adding.
            If Security.CanAdd Then
                __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                __w.Write(Client_list.AddUrl)
                __w.Write(""">")
                __w.Write(Language.Phrase("AddLink"))
                __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
            End If
            __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
        End If
        ' The data form posts back to the page and carries the table name in a hidden t field. It
        ' is written even when there are no records, leaving an empty middle panel.
        __w.Write(vbCrLf & "<form name=""fClientlist"" id=""fClientlist"" class=""ewForm"" method=""post"">" & vbCrLf & "<input type=""hidden"" name=""t"" id=""t"" value=""Client"" />" & vbCrLf & "<div id=""gmp_Client"" class=""ewGridMiddlePanel"">" & vbCrLf)
        ' The grid table, with its header, body and row loop, is written only when there is at
        ' least one record.
        If Client_list.TotalRecs > 0 Then
            ' The data attributes give the CSS class names for highlighted, selected and edited
            ' rows.
            __w.Write(vbCrLf & "<table cellspacing=""0"" data-rowhighlightclass=""ewTableHighlightRow"" data-rowselectclass=""ewTableSelectRow"" data-roweditclass=""ewTableEditRow"" class=""ewTable ewTableSeparate"">" & vbCrLf)
            ' Custom inner HTML sits right after the table's opening tag, before the header
            ' section.
            __w.Write(Client.TableCustomInnerHtml)
            __w.Write(vbCrLf & "<thead><!-- Table header -->" & vbCrLf & vbTab & "<tr class=""ewTableHeader"">" & vbCrLf)
            ' Prepares the list options before the header's left and right option cells are
            ' rendered. The same call is repeated for each row further down.
            Client_list.RenderListOptions()
            ' Option cells frame the field columns, left before the first field and right after
            ' the last. The body rows use the same order, so header and cells line up.
            Client_list.ListOptions.Render("header", "left")
            ' Each field column checks Visible here and again in the row loop. Both checks and the
            ' field order must stay the same, or the header and data cells will misalign.
            If Client.CompanyID.Visible Then ' CompanyID
                ' An empty sort URL gives a plain caption cell. Otherwise the caption becomes a
                ' clickable block that calls ew_Sort with the URL and 1.
                If Client.SortUrl(Client.CompanyID) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.CompanyID.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.CompanyID))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.CompanyID.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    ' Only the exact values ASC and DESC get an arrow image. Any other Sort value
                    ' leaves the 10-pixel cell empty.
                    If Client.CompanyID.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.CompanyID.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same header pattern as CompanyID: plain caption without a sort URL, clickable
            ' caption with an arrow when sorted.
            If Client.RegisteredFromApplicationID.Visible Then ' RegisteredFromApplicationID
                If Client.SortUrl(Client.RegisteredFromApplicationID) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.RegisteredFromApplicationID.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.RegisteredFromApplicationID))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.RegisteredFromApplicationID.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If Client.RegisteredFromApplicationID.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.RegisteredFromApplicationID.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same plain-or-sortable header pattern, for ClientName.
            If Client.ClientName.Visible Then ' ClientName
                If Client.SortUrl(Client.ClientName) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.ClientName.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.ClientName))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.ClientName.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If Client.ClientName.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.ClientName.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same header pattern, for ClientCityID.
            If Client.ClientCityID.Visible Then ' ClientCityID
                If Client.SortUrl(Client.ClientCityID) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.ClientCityID.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.ClientCityID))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.ClientCityID.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If Client.ClientCityID.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.ClientCityID.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same header pattern, for ClientMail.
            If Client.ClientMail.Visible Then ' ClientMail
                If Client.SortUrl(Client.ClientMail) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.ClientMail.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.ClientMail))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.ClientMail.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If Client.ClientMail.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.ClientMail.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same header pattern, for RegisterDate.
            If Client.RegisterDate.Visible Then ' RegisterDate
                If Client.SortUrl(Client.RegisterDate) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.RegisterDate.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.RegisterDate))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.RegisterDate.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If Client.RegisterDate.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.RegisterDate.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same header pattern, for UserID.
            If Client.UserID.Visible Then ' UserID
                If Client.SortUrl(Client.UserID) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(Client.UserID.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(Client.SortUrl(Client.UserID))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(Client.UserID.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If Client.UserID.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf Client.UserID.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Right-side option header cells close the header row, matching the right-side body
            ' cells in every row.
            Client_list.ListOptions.Render("header", "right")
            __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</thead>" & vbCrLf & "<tbody><!-- Table body -->" & vbCrLf)
            ' Exporting all records sets the stop point to TotalRecs, ignoring the page size.
            If Client.ExportAll AndAlso ew_NotEmpty(Client.Export) Then
                Client_list.StopRec = Client_list.TotalRecs
            Else 'export/print All
                ' The page ends at its last slot or at the final record, whichever comes first.
                ' StartRec 21 and DisplayRecs 20 give 40 when TotalRecs is 45, and 30 when
                ' TotalRecs is 30.
                If Client_list.TotalRecs > (Client_list.StartRec + Client_list.DisplayRecs - 1) Then
                    Client_list.StopRec = Client_list.StartRec + Client_list.DisplayRecs - 1
                Else
                    Client_list.StopRec = Client_list.TotalRecs
                End If
            End If
            ' Once Read returns False this flag becomes True, and the loop below stops reading
            ' from the reader.
            Dim bFirstRowOnPage As Boolean
            Dim rowcnt As Integer
            ' Moves the reader past the records before the page start. RecCnt grows only for reads
            ' that succeed; with StartRec 41 it reaches 40 when 40 rows exist.
            If (Not Client_list.Recordset Is Nothing) AndAlso (Client_list.Recordset.HasRows) Then
                For rowcnt = 1 To Client_list.StartRec - 1
                    If Client_list.Recordset.Read() Then
                        Client_list.RecCnt += 1
                    End If
                Next
            Else 'End of rs has rows
                ' With no rows, and when add/delete rows are not allowed and StopRec is 0, the
                ' loop below runs for GridAddRowCount rows instead.
                If Not Client.AllowAddDeleteRow AndAlso Client_list.StopRec = 0 Then
                    Client_list.StopRec = Client.GridAddRowCount
                End If
            End If 'End of else rs has rows

            ' Initialize aggregate
            Client.RowType = EW_ROWTYPE_AGGREGATEINIT
            ' Attributes are reset before the aggregate-init render, so nothing left over from an
            ' earlier render carries into it.
            Client.ResetAttrs()
            ' Renders once with the aggregate-init row type before any data row, then RowCnt is
            ' cleared for counting the rows on this page.
            Client_list.RenderRow()
            Client_list.RowCnt = 0
            bFirstRowOnPage = False
            ' Each pass counts one record. With StartRec 41 and StopRec 60, the passes render
            ' records 41 to 60 as rows 1 to 20.
            While Client_list.RecCnt < Client_list.StopRec
                ' In grid add mode nothing is read. Otherwise the reader moves forward on each
                ' pass until a read fails.
                If (Client.CurrentAction <> "gridadd") AndAlso Not bFirstRowOnPage Then
                    bFirstRowOnPage = Not Client_list.Recordset.Read()
                End If
                Client_list.RecCnt += 1
                ' Rows are written only from StartRec onward. RowCnt numbers them from 1 within
                ' this page.
                If Client_list.RecCnt >= Client_list.StartRec Then
                    Client_list.RowCnt += 1

                    ' Set up key count
                    Client_list.KeyCount = ew_ConvertToInt(Client_list.RowIndex)

                    ' Init row class and style
                    Client.ResetAttrs()
                    ' After ResetAttrs, the CSS class is cleared so each row starts without the
                    ' previous row's styling.
                    Client.CssClass = ""
                    ' Grid add rows load no values. All other rows copy the current reader row
                    ' into the field objects before rendering.
                    If Client.CurrentAction = "gridadd" Then
                    Else
                        ' The values must be loaded before RenderRow, because RenderRow works from
                        ' what is loaded here.
                        Client_list.LoadRowValues(Client_list.Recordset)
                    End If

                    ' Render row
                    Client.RowType = EW_ROWTYPE_VIEW ' Render view
                    ' Adds three attribute name/value pairs (mouse over, mouse out and click
                    ' handlers) to the row attributes before the row is rendered.
                    ew_SetAttr(Client.RowAttrs, New String(2, 1) {{"onmouseover", "ew_MouseOver(event, this);"}, {"onmouseout", "ew_MouseOut(event, this);"}, {"onclick", "ew_Click(event, this);"}})
                    ' Runs in view mode after the values and attributes are set. The cell, view
                    ' and link attribute strings written below come from this render.
                    Client_list.RenderRow()

                    ' Render list options
                    Client_list.RenderListOptions()
                    ' The row tag carries the attributes collected for this row, including the
                    ' three mouse handlers.
                    __w.Write(vbCrLf & vbTab & "<tr")
                    __w.Write(Client.RowAttributes)
                    __w.Write(">" & vbCrLf)
                    ' Left option cells come first, matching the left option headers.
                    Client_list.ListOptions.Render("body", "left")

                    ' CompanyID
                    If Client.CompanyID.Visible Then
                        ' Each cell writes its cell attributes on the td and its view attributes
                        ' on an inner div, around the list view value.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.CompanyID.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.CompanyID.ViewAttributes)
                        __w.Write(">")
                        __w.Write(Client.CompanyID.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "<a name=""")
                        ' The CompanyID cell also holds an anchor named from PageObjName and the
                        ' row number, for example a name ending in _row_3 for the third row on the
                        ' page.
                        __w.Write(Client_list.PageObjName & "_row_" & Client_list.RowCnt)
                        __w.Write(""" id=""")
                        __w.Write(Client_list.PageObjName & "_row_" & Client_list.RowCnt)
                        __w.Write("""></a></td>" & vbCrLf & vbTab)
                    End If

                    ' RegisteredFromApplicationID
                    If Client.RegisteredFromApplicationID.Visible Then
                        ' Same cell pattern as CompanyID, without the row anchor.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.RegisteredFromApplicationID.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.RegisteredFromApplicationID.ViewAttributes)
                        __w.Write(">")
                        __w.Write(Client.RegisteredFromApplicationID.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If

                    ' ClientName
                    If Client.ClientName.Visible Then
                        ' Same cell pattern, for ClientName.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.ClientName.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.ClientName.ViewAttributes)
                        __w.Write(">")
                        __w.Write(Client.ClientName.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If

                    ' ClientCityID
                    If Client.ClientCityID.Visible Then
                        ' Same cell pattern, for ClientCityID.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.ClientCityID.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.ClientCityID.ViewAttributes)
                        __w.Write(">")
                        __w.Write(Client.ClientCityID.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If

                    ' ClientMail
                    If Client.ClientMail.Visible Then
                        ' The ClientMail cell differs from the others: its value may be wrapped in
                        ' a link.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.ClientMail.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.ClientMail.ViewAttributes)
                        __w.Write(">" & vbCrLf)
                        ' With non-empty link attributes the value is wrapped in an anchor
                        ' carrying them. Otherwise the bare value is written.
                        If ew_NotEmpty(Client.ClientMail.LinkAttributes) Then
                            __w.Write(vbCrLf & "<a")
                            __w.Write(Client.ClientMail.LinkAttributes)
                            __w.Write(">")
                            __w.Write(Client.ClientMail.ListViewValue)
                            __w.Write("</a>" & vbCrLf)
                        Else
                            __w.Write(Client.ClientMail.ListViewValue)
                            __w.Write(vbCrLf)
                        End If
                        __w.Write(vbCrLf & "</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If

                    ' RegisterDate
                    If Client.RegisterDate.Visible Then
                        ' Same cell pattern, for RegisterDate.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.RegisterDate.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.RegisterDate.ViewAttributes)
                        __w.Write(">")
                        __w.Write(Client.RegisterDate.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If

                    ' UserID
                    If Client.UserID.Visible Then
                        ' Same cell pattern, for UserID.
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(Client.UserID.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(Client.UserID.ViewAttributes)
                        __w.Write(">")
                        __w.Write(Client.UserID.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If
                    ' Right option cells end each row, matching the right option headers.
                    Client_list.ListOptions.Render("body", "right")
                    __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf)
                End If
            End While
            ' Closes the body and the table. These are written only inside the TotalRecs check
            ' that opened them.
            __w.Write(vbCrLf & "</tbody>" & vbCrLf & "</table>" & vbCrLf)
        End If
        ' Closes the middle panel and the post form on every path, with or without records.
        __w.Write(vbCrLf & "</div>" & vbCrLf & "</form>" & vbCrLf)
        ' The reader is closed and disposed once the rows are written. The lower panel below uses
        ' only counts and the existing pager, not the reader.
        If Not Client_list.Recordset Is Nothing Then
            Client_list.Recordset.Close()
            Client_list.Recordset.Dispose()
        End If
        ' Unlike the upper panel, the lower panel needs at least one record as well as non-export
        ' mode.
        If Client_list.TotalRecs > 0 Then
            If ew_Empty(Client.Export) Then
                __w.Write(vbCrLf & "<div class=""ewGridLowerPanel"">" & vbCrLf)
                ' Same grid add or grid edit exclusion as the upper pager.
                If Client.CurrentAction <> "gridadd" AndAlso Client.CurrentAction <> "gridedit" Then
                    __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                    ' Normally finds the pager already built for the upper panel. It creates one
                    ' only if that was skipped, as in grid add or edit mode.
                    If Client_list.Pager Is Nothing Then Client_list.Pager = New cPrevNextPager(Client_list.StartRec, Client_list.DisplayRecs, Client_list.TotalRecs)
                    If Client_list.Pager.RecordCount > 0 Then
                        __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Page"))
                        __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                        ' The lower navigation mirrors the upper one button for button. Changes to
                        ' one set of buttons need the same change in the other.
                        If Client_list.Pager.FirstButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(Client_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(Client_list.Pager.FirstButton.Start)
                            __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                        If Client_list.Pager.PrevButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(Client_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(Client_list.Pager.PrevButton.Start)
                            __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerPrevious"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerPrevious"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        ' The page number box here has the same name and id as the upper one.
                        __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                        __w.Write("pageno")
                        __w.Write(""" id=""")
                        __w.Write("pageno")
                        __w.Write(""" value=""")
                        __w.Write(Client_list.Pager.CurrentPage)
                        __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                        If Client_list.Pager.NextButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(Client_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(Client_list.Pager.NextButton.Start)
                            __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                        If Client_list.Pager.LastButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(Client_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(Client_list.Pager.LastButton.Start)
                            __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerLast"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerLast"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        __w.Write(Client_list.Pager.PageCount)
                        __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Record"))
                        __w.Write("&nbsp;")
                        __w.Write(Client_list.Pager.FromIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("To"))
                        __w.Write("&nbsp;")
                        __w.Write(Client_list.Pager.ToIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        __w.Write(Client_list.Pager.RecordCount)
                        __w.Write("</span>" & vbCrLf)
                    Else
                        ' Same permission and search-state messages as the upper panel. With
                        ' TotalRecs above 0 this branch only runs if the pager reports no records.
                        If Security.CanList Then
                            If Client_list.SearchWhere = "0=101" Then
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("EnterSearchCriteria"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("NoRecord"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            End If
                        Else
                            __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("NoPermission"))
                            __w.Write("</span>" & vbCrLf & vbTab)
                        End If
                    End If
                    __w.Write(vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    ' Inside the TotalRecs check above, so this test always passes here.
                    If Client_list.TotalRecs > 0 Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                        __w.Write(Language.Phrase("RecordsPerPage"))
                        ' The hidden t field is repeated so this selector's form submission also
                        ' carries the table name.
                        __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""Client"" />" & vbCrLf & "<select name=""")
                        __w.Write("RecPerPage")
                        __w.Write(""" id=""")
                        __w.Write("RecPerPage")
                        __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                        ' Same selection rule as the upper selector: only an exact match of 20, 50
                        ' or 100 marks an option.
                        If Client_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                        __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                        If Client_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                        __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                        If Client_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                        __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
                End If
                __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
                ' The lower add link, again only with add permission.
                If Security.CanAdd Then
                    __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                    __w.Write(Client_list.AddUrl)
                    __w.Write(""">")
                    __w.Write(Language.Phrase("AddLink"))
                    __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
                End If
                __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
            End If
        End If
        ' Closes the outer grid table opened before the upper panel.
        __w.Write(vbCrLf & "</td></tr></table>" & vbCrLf)
        If Client.Export = "" AndAlso Client.CurrentAction = "" Then
        End If
        ' The page footer is shown in both normal and export mode.
        Client_list.ShowPageFooter()
        ' The trailing script block is written only when not exporting.
        If ew_Empty(Client.Export) Then
            __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Called from FrameworkInitialize with the page itself as __ctrl, so the settings below apply
    ''' to this instance.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlTree(ByVal __ctrl As Clientlist)
        ' Code page 65001 is UTF-8, used for this page's request and response encoding.
        __ctrl.CodePage = 65001
        ' The master page path is relative, so it resolves against the page's folder,
        ' ~/admin/masterpage.master, which the dependency list also names.
        __ctrl.MasterPageFile = "masterpage.master"
        ' Culture is set up before the content template is registered.
        Me.InitializeCulture()
        ' Registers the template for the master page's placeholder named Content. When it is
        ' instantiated it calls __BuildControlContent, which attaches __RenderContent.
        Me.AddContentTemplate("Content", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent)))
        Dim parser As System.Web.UI.IParserAccessor = __ctrl
        ' Adds a literal line break as a direct child of the page.
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
    End Sub

    ''' <summary>
    ''' Runs after the constructor, so the shared fields it reads are already filled. Each step
    ''' depends on the one before.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        ' Points this instance at the shared string resource, starting at offset 0.
        Me.SetStringResourcePointer(__stringResource, 0)
        ' Builds the control tree, which sets the master page and registers the content template.
        Me.__BuildControlTree(Me)
        ' Ties this instance to the six files wrapped in the constructor.
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Function GetTypeHashCode() As Integer
        ' Returns a fixed value, so every instance of this page type reports the same hash. The
        ' base page uses it when validating view state.
        Return 1849682436
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Forwards to the base page, which runs the request lifecycle, including
        ' FrameworkInitialize and rendering through the registered delegate.
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
