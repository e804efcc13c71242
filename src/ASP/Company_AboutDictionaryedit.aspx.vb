' Renders the edit form for one Company_AboutDictionary record into the master page's "Content"
' placeholder, writing HTML straight to the response writer rather than building child controls.
' The constructor loads the string resource and file dependency list once into shared fields,
' guarded by __initialized. FrameworkInitialize then points the page at that resource, builds the
' control tree and attaches the dependencies. __BuildControlTree registers __BuildControlContent
' as the content template, which hooks __RenderContent as the render delegate, so the markup is
' only produced when the page renders. Field visibility, values and attributes are read from the
' inherited Company_AboutDictionary object.
Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()> _
    Public Class Company_AboutDictionaryedit
        Inherits Global.Company_AboutDictionaryedit

        ''' <summary>
        ''' Shared by every instance; it becomes True after the first constructor has loaded the
        ''' resource and dependencies, so later constructions skip that work.
        ''' </summary>
        Private Shared __initialized As Boolean

        ''' <summary>
        ''' Holds the page's string resource, from which WriteUTF8ResourceString copies fixed blocks
        ''' of markup by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object

        ''' <summary>
        ''' Wrapped form of the six dependency paths below; it is built once and attached to each
        ''' instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()
            ' The first dependency entry repeats this path.
            Me.AppRelativeVirtualPath = "~/admin/Company_AboutDictionaryedit.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' dependencies(5) declares six slots, indices 0 through 5: the page, the menu
                ' control, the master page and their code files.
                Dim dependencies(5) As String
                dependencies(0) = "~/admin/Company_AboutDictionaryedit.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/Company_AboutDictionaryedit.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' This is outside the __initialized guard, so it runs on every construction.
            ' ScriptTimeout is measured in seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Sub __BuildControlContent(ByVal __ctrl As System.Web.UI.Control)
            ' No child controls are added; the container's output comes from __RenderContent when
            ' it renders.
            __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf Me.__RenderContent))
        End Sub

        ''' <summary>
        ''' Writes the form in document order, with fixed blocks from the string resource between
        ''' dynamic values. Moving a Write across a WriteUTF8ResourceString call moves its output to
        ''' a different place in the markup. parameterContainer is not read.
        ''' </summary>
        Private Sub __RenderContent(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
            Me.WriteUTF8ResourceString(__w, 9719, 913, True)
            ' Captions are JavaScript-encoded here because they land inside script string literals
            ' used by the client-side required-field messages.
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(Company_AboutDictionary.LanguageID.FldCaption))
            ' The element name is built as "x" + infix + "_Title", so the surrounding client
            ' script must define infix and fobj before this check runs.
            __w.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_Title""];" & vbCrLf & vbTab & vbTab & "if (elm && !ew_HasValue(elm))" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, ewLanguage.Phrase(""EnterRequiredField"") + "" - ")
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(Company_AboutDictionary.Title.FldCaption))
            Me.WriteUTF8ResourceString(__w, 10632, 1124, True)
            ' Turns on client-side validation for the script object of the same name.
            __w.Write(vbCrLf & "Company_AboutDictionary_edit.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            Me.WriteUTF8ResourceString(__w, 11756, 1345, True)
            ' Heading reads, for example, the Edit phrase, a non-breaking space, the table-type
            ' phrase, then the table caption.
            __w.Write(Language.Phrase("Edit"))
            __w.Write("&nbsp;")
            __w.Write(Language.Phrase("TblTypeTABLE"))
            __w.Write(Company_AboutDictionary.TableCaption)
            __w.Write("</p>" & vbCrLf & "<p class=""aspnetmaker""><a href=""")
            ' ReturnUrl is HTML-encoded because it is placed inside an href attribute.
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(Company_AboutDictionary.ReturnUrl))
            __w.Write(""">")
            __w.Write(Language.Phrase("GoBack"))
            __w.Write("</a></p>" & vbCrLf)
            Company_AboutDictionary_edit.ShowPageHeader()
            Company_AboutDictionary_edit.ShowMessage()
            Me.WriteUTF8ResourceString(__w, 13101, 488, True)
            ' Each field row is written only when its field is Visible, so a hidden field leaves
            ' no row at all.
            If Company_AboutDictionary.AboutID.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_AboutID""")
                __w.Write(Company_AboutDictionary.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(Company_AboutDictionary.AboutID.FldCaption)
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(Company_AboutDictionary.AboutID.CellAttributes)
                __w.Write("><span id=""el_AboutID"">" & vbCrLf)
                ' When AboutID has a session value, the field is fixed. Its view value is shown as
                ' text, and the current value goes back in a hidden x_AboutID input, so the posted
                ' form still carries the field. Otherwise a dropdown is offered.
                If AspNetMaker9_Travel_System_Centralized.ew_NotEmpty(Company_AboutDictionary.AboutID.SessionValue) Then
                    __w.Write(vbCrLf & "<div")
                    __w.Write(Company_AboutDictionary.AboutID.ViewAttributes)
                    __w.Write(">")
                    __w.Write(Company_AboutDictionary.AboutID.ViewValue)
                    __w.Write("</div>" & vbCrLf & "<input type=""hidden"" id=""x_AboutID"" name=""x_AboutID"" value=""")
                    __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(Company_AboutDictionary.AboutID.CurrentValue))
                    __w.Write(""">" & vbCrLf)
                Else
                    __w.Write(vbCrLf & "<select id=""x_AboutID"" name=""x_AboutID""")
                    __w.Write(Company_AboutDictionary.AboutID.EditAttributes)
                    __w.Write(">" & vbCrLf)
                    emptywrk = True
                    ' EditValue is read as a list of rows whose element 0 is the option value and
                    ' element 1 the display text. If it is not a list, an empty select is written.
                    If AspNetMaker9_Travel_System_Centralized.ew_IsArrayList(Company_AboutDictionary.AboutID.EditValue) Then
                        alwrk = Company_AboutDictionary.AboutID.EditValue
                        For i As Integer = 0 To alwrk.Count - 1
                            odwrk = alwrk(i)
                            ' Example: for rows (3, "Intro") and (5, "Team") with CurrentValue 5,
                            ' only the second option gets selected="selected".
                            If AspNetMaker9_Travel_System_Centralized.ew_SameStr(odwrk(0), Company_AboutDictionary.AboutID.CurrentValue) Then
                                selwrk = " selected=""selected"""
                                emptywrk = False
                            Else
                                selwrk = ""
                            End If
                            __w.Write(vbCrLf & "<option value=""")
                            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(0)))
                            __w.Write("""")
                            __w.Write(selwrk)
                            __w.Write(">" & vbCrLf)
                            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(1)))
                            __w.Write(vbCrLf & "</option>" & vbCrLf)
                        Next
                    End If
                    __w.Write(vbCrLf & "</select>" & vbCrLf)
                End If
                __w.Write(vbCrLf & "</span>")
                __w.Write(Company_AboutDictionary.AboutID.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' LanguageID is always an editable select; unlike AboutID, it has no session-value
            ' branch.
            If Company_AboutDictionary.LanguageID.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_LanguageID""")
                __w.Write(Company_AboutDictionary.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(Company_AboutDictionary.LanguageID.FldCaption)
                ' The required indicator matches the client-side required checks for LanguageID
                ' and Title written earlier in the script.
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(Company_AboutDictionary.LanguageID.CellAttributes)
                __w.Write("><span id=""el_LanguageID"">" & vbCrLf & "<select id=""x_LanguageID"" name=""x_LanguageID""")
                __w.Write(Company_AboutDictionary.LanguageID.EditAttributes)
                __w.Write(">" & vbCrLf)
                emptywrk = True
                If AspNetMaker9_Travel_System_Centralized.ew_IsArrayList(Company_AboutDictionary.LanguageID.EditValue) Then
                    alwrk = Company_AboutDictionary.LanguageID.EditValue
                    For j As Integer = 0 To alwrk.Count - 1
                        odwrk = alwrk(j)
                        If AspNetMaker9_Travel_System_Centralized.ew_SameStr(odwrk(0), Company_AboutDictionary.LanguageID.CurrentValue) Then
                            selwrk = " selected=""selected"""
                            emptywrk = False
                        Else
                            selwrk = ""
                        End If
                        __w.Write(vbCrLf & "<option value=""")
                        __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(0)))
                        __w.Write("""")
                        __w.Write(selwrk)
                        __w.Write(">" & vbCrLf)
                        __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(1)))
                        __w.Write(vbCrLf & "</option>" & vbCrLf)
                    Next
                End If
                __w.Write(vbCrLf & "</select>" & vbCrLf & "</span>")
                __w.Write(Company_AboutDictionary.LanguageID.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            If Company_AboutDictionary.Title.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_Title""")
                __w.Write(Company_AboutDictionary.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(Company_AboutDictionary.Title.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(Company_AboutDictionary.Title.CellAttributes)
                ' maxlength limits typed input to 500 characters in the browser only.
                __w.Write("><span id=""el_Title"">" & vbCrLf & "<input type=""text"" name=""x_Title"" id=""x_Title"" size=""30"" maxlength=""500"" value=""")
                __w.Write(Company_AboutDictionary.Title.EditValue)
                __w.Write("""")
                __w.Write(Company_AboutDictionary.Title.EditAttributes)
                __w.Write(" />" & vbCrLf & "</span>")
                __w.Write(Company_AboutDictionary.Title.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            If Company_AboutDictionary.Description.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_Description""")
                __w.Write(Company_AboutDictionary.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(Company_AboutDictionary.Description.FldCaption)
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(Company_AboutDictionary.Description.CellAttributes)
                __w.Write("><span id=""el_Description"">" & vbCrLf & "<textarea name=""x_Description"" id=""x_Description"" cols=""35"" rows=""4""")
                __w.Write(Company_AboutDictionary.Description.EditAttributes)
                __w.Write(">")
                __w.Write(Company_AboutDictionary.Description.EditValue)
                __w.Write("</textarea>" & vbCrLf & "<script type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf)
                ' A read-only description is wrapped by ew_ReadOnlyTextArea, sized 35 by 4 and
                ' scaled by _width_multiplier and _height_multiplier, which the client script must
                ' define. Otherwise a different fixed script block from the resource is written.
                If Company_AboutDictionary.Description.[ReadOnly] Then
                    __w.Write(vbCrLf & "new ew_ReadOnlyTextArea('x_Description', 35*_width_multiplier, 4*_height_multiplier);" & vbCrLf)
                Else
                    Me.WriteUTF8ResourceString(__w, 13589, 263, True)
                End If
                __w.Write(vbCrLf & "-->" & vbCrLf & "</script>" & vbCrLf & "</span>")
                __w.Write(Company_AboutDictionary.Description.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Closes the tables opened in the earlier resource block. DictionaryID travels in a
            ' hidden field, so the key is posted back with the edited fields even though it has no
            ' visible row.
            __w.Write(vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<input type=""hidden"" name=""x_DictionaryID"" id=""x_DictionaryID"" value=""")
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(Company_AboutDictionary.DictionaryID.CurrentValue))
            __w.Write(""" />" & vbCrLf & "<p />" & vbCrLf & "<input type=""submit"" name=""btnAction"" id=""btnAction"" value=""")
            ' The button caption comes from the EditBtn phrase and passes through ew_BtnCaption.
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_BtnCaption(Language.Phrase("EditBtn")))
            __w.Write(""" />" & vbCrLf & "</form>" & vbCrLf)
            Company_AboutDictionary_edit.ShowPageFooter()
            ' The final fixed block follows the page footer call.
            Me.WriteUTF8ResourceString(__w, 13852, 270, True)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Sub __BuildControlTree(ByVal __ctrl As Company_AboutDictionaryedit)
            ' 65001 is the UTF-8 code page, matching the UTF-8 resource writes used while
            ' rendering.
            __ctrl.CodePage = 65001
            __ctrl.MasterPageFile = "masterpage.master"
            ' The culture is set before the content template is registered.
            Me.InitializeCulture()
            ' The template named "Content" fills the master page placeholder with that ID; all
            ' visible form output arrives through it.
            Me.AddContentTemplate("Content", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent)))
            Dim __parser As System.Web.UI.IParserAccessor = __ctrl
            ' A single line break is the page's only direct child; everything else renders through
            ' the master page content.
            __parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The string resource must be set before the tree is built, because rendering reads
            ' markup blocks from it.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Overrides Function GetTypeHashCode() As Integer
            Return -34353684
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' No extra handling; the base page runs the whole request.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
