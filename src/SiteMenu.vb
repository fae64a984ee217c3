'
' The menu: items nested under their parent items, written to the response as nested lists
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    Public Class cMenu
        Public Id As String
        Public IsRoot As Boolean
        Public ParentPage As AspNetMaker9_Travel_System_Centralized
        Public Items As New List(Of cMenuItem)

        ''' <summary>
        ''' Only a root menu gets the id and class attributes in ToHtml.
        ''' </summary>
        Public Sub New(ByVal Id As String, Optional ByVal IsRoot As Boolean = False)
            Me.Id = Id
            Me.IsRoot = IsRoot
        End Sub

        ' Add an item under the item ParentId (-1: at the top); Target is the link's target
        ' window, a header item shows its text without a link
        Public Sub AddMenuItem(ByVal Id As Integer, ByVal Text As String, ByVal Url As String, ByVal ParentId As Integer, ByVal Target As String, ByVal Allowed As Boolean, ByVal IsHeader As Boolean)
            Dim item As New cMenuItem With {.Id = Id, .Text = Text, .Url = Url, .Target = Target, .Allowed = Allowed, .IsHeader = IsHeader}
            ' FindItem searches the whole tree, so ParentId may name any nested item; an unknown
            ' ParentId puts the item at the top.
            Dim parent As cMenuItem = If(ParentId < 0, Nothing, FindItem(Items, ParentId))
            If parent Is Nothing Then
                Items.Add(item)
            Else
                ' The sub menu takes the Id of the first item added under the parent: adding 5 and
                ' then 6 under item 2 gives a sub menu with Id "5".
                If parent.SubMenu Is Nothing Then parent.SubMenu = New cMenu(Id.ToString())
                parent.SubMenu.Items.Add(item)
            End If
        End Sub

        ''' <summary>
        ''' Searches depth first, checking each item before its sub menu; the first match wins.
        ''' </summary>
        Private Shared Function FindItem(ByVal list As List(Of cMenuItem), ByVal Id As Integer) As cMenuItem
            For Each item As cMenuItem In list
                If item.Id = Id Then Return item
                If item.SubMenu IsNot Nothing Then
                    Dim found As cMenuItem = FindItem(item.SubMenu.Items, Id)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        ' Write the allowed items; an item that is not allowed is left out with its sub menu
        Public Sub Render()
            ew_Write(ToHtml())
        End Sub

        Public Function ToHtml() As String
            Dim sb As New Text.StringBuilder
            For Each item As cMenuItem In Items
                ' A hidden item drops its whole sub menu with it.
                If Not item.Allowed Then Continue For
                sb.Append("<li>")
                If item.IsHeader OrElse ew_Empty(item.Url) Then
                    ' Text is written without encoding in both branches, while Url and Target are
                    ' HTML-encoded.
                    sb.Append("<span>" & item.Text & "</span>")
                Else
                    sb.Append("<a href=""" & ew_HtmlEncode(item.Url) & """" & If(ew_NotEmpty(item.Target), " target=""" & ew_HtmlEncode(item.Target) & """", "") & ">" & item.Text & "</a>")
                End If
                If item.SubMenu IsNot Nothing Then sb.Append(item.SubMenu.ToHtml())
                sb.Append("</li>" & vbCrLf)
            Next
            ' A list with no allowed items gives "" instead of an empty <ul>.
            If sb.Length = 0 Then Return ""
            Return "<ul" & If(IsRoot, " id=""" & Id & """ class=""ewMenu""", "") & ">" & vbCrLf & sb.ToString() & "</ul>" & vbCrLf
        End Function
    End Class

    Public Class cMenuItem
        Public Id As Integer
        Public Text As String
        Public Url As String
        Public Target As String
        Public Allowed As Boolean
        Public IsHeader As Boolean
        Public SubMenu As cMenu
    End Class

End Class
