''' <summary>
''' One button of the pager: whether it leads somewhere and the first record number of its page.
''' </summary>
Public Class cPagerButton

    Public Enabled As Boolean

    Public Start As Integer

    Public Sub New(ByVal enabled As Boolean, ByVal start As Integer)
        Me.Enabled = enabled
        Me.Start = start
    End Sub
End Class

''' <summary>
''' Pager with first, previous, next and last buttons over pages of pageSize records (record numbers from 1).
''' </summary>
Public Class cPrevNextPager

    Public FirstButton As cPagerButton

    Public PrevButton As cPagerButton

    Public NextButton As cPagerButton

    Public LastButton As cPagerButton

    Public CurrentPage As Integer

    Public PageCount As Integer

    Public FromIndex As Integer

    Public ToIndex As Integer

    Public RecordCount As Integer

    Public Sub New(ByVal start As Integer, ByVal pageSize As Integer, ByVal total As Integer)
        RecordCount = total
        FromIndex = start
        ToIndex = Math.Min(start + pageSize - 1, total)
        CurrentPage = (start - 1) \ pageSize + 1
        PageCount = (total + pageSize - 1) \ pageSize
        Dim lastStart As Integer = Math.Max(PageCount - 1, 0) * pageSize + 1
        FirstButton = New cPagerButton(start > 1, 1)
        PrevButton = New cPagerButton(start > 1, Math.Max(start - pageSize, 1))
        NextButton = New cPagerButton(start + pageSize <= total, start + pageSize)
        LastButton = New cPagerButton(start < lastStart, lastStart)
    End Sub
End Class

''' <summary>
''' One option of a list: its body (a link) and the side of the row it goes on.
''' </summary>
Public Class cListOption

    Public Body As String = ""

    Public Visible As Boolean = True

    Public OnLeft As Boolean
End Class

''' <summary>
''' Options of a list page (the export links, or the cells of each row), written to the response by Render.
''' </summary>
Public Class cListOptions

    Public Items As New List(Of cListOption)

    Public Function Add() As cListOption
        Dim item As New cListOption
        Items.Add(item)
        Return item
    End Function

    ' part = "header" | "body"; with pos ("left" | "right") each option of that side as a cell, without it the bodies in a row
    Public Sub Render(ByVal part As String, Optional ByVal pos As String = "")
        For Each item As cListOption In Items
            If Not item.Visible Then Continue For
            If pos = "" Then
                ew_Write(item.Body & "&nbsp;&nbsp;")
            ElseIf item.OnLeft = (pos = "left") Then
                ew_Write("<td>" & If(part = "header", "&nbsp;", item.Body) & "</td>")
            End If
        Next
    End Sub
End Class
