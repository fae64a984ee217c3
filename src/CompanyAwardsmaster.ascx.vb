''' <summary>
''' Shows one CompanyAwards record as a read-only table of three caption and value rows. The user
''' control's Page_Load takes the CompanyAwards object from the hosting page. The
''' ASP.CompanyAwardsmaster subclass replaces normal child rendering with RenderControl, which reads
''' the Name_Unused, Sort and Show fields of that object to write the HTML. Rendering therefore
''' needs Page_Load to have found a host page of the AspNetMaker9_Travel_System_Centralized type, or
''' CompanyAwards stays Nothing.
''' </summary>
Public Class CompanyAwardsmaster
    Inherits System.Web.UI.UserControl
    Public ParentPage As AspNetMaker9_Travel_System_Centralized

    Public CompanyAwards As AspNetMaker9_Travel_System_Centralized.cCompanyAwards

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The type check guards the assignment, so on any other kind of page ParentPage and
        ' CompanyAwards stay Nothing.
        If TypeOf Page Is AspNetMaker9_Travel_System_Centralized Then
            ParentPage = Page
            CompanyAwards = ParentPage.CompanyAwards
        End If
    End Sub
End Class

Namespace ASP
    Public Class CompanyAwardsmaster
        Inherits Global.CompanyAwardsmaster

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/Admin/CompanyAwardsmaster.ascx"
        End Sub

        Private Sub BuildControlTree(ByVal ctrl As CompanyAwardsmaster)
            ' Registers RenderControl as the render method, so the control's output comes from the
            ' writes below rather than from a tree of child controls.
            ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf RenderControl))
        End Sub

        Private Sub RenderControl(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal container As System.Web.UI.Control)
            ' Each field row writes the caption in a header cell, then places the field's cell and
            ' view attribute strings directly inside the opening td and div tags before its list
            ' view value; the Sort and Show rows repeat this pattern.
            writer.Write(vbCrLf & "<table cellspacing=""0"" class=""ewGrid""><tr><td class=""ewGridContent"">" & vbCrLf & "<div class=""ewGridMiddlePanel"">" & vbCrLf & "<table cellspacing=""0"" class=""ewTable ewTableSeparate"">" & vbCrLf & vbTab & "<tbody>" & vbCrLf & vbTab & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & vbTab & "<td class=""ewTableHeader"">")
            writer.Write(CompanyAwards.Name_Unused.FldCaption)
            writer.Write("</td>" & vbCrLf & vbTab & vbTab & vbTab & "<td")
            writer.Write(CompanyAwards.Name_Unused.CellAttributes)
            writer.Write(">" & vbCrLf & "<div")
            writer.Write(CompanyAwards.Name_Unused.ViewAttributes)
            writer.Write(">")
            writer.Write(CompanyAwards.Name_Unused.ListViewValue)
            writer.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & vbTab & "</tr>" & vbCrLf & vbTab & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & vbTab & "<td class=""ewTableHeader"">")
            writer.Write(CompanyAwards.Sort.FldCaption)
            writer.Write("</td>" & vbCrLf & vbTab & vbTab & vbTab & "<td")
            writer.Write(CompanyAwards.Sort.CellAttributes)
            writer.Write(">" & vbCrLf & "<div")
            writer.Write(CompanyAwards.Sort.ViewAttributes)
            writer.Write(">")
            writer.Write(CompanyAwards.Sort.ListViewValue)
            writer.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & vbTab & "</tr>" & vbCrLf & vbTab & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & vbTab & "<td class=""ewTableHeader"">")
            writer.Write(CompanyAwards.Show.FldCaption)
            writer.Write("</td>" & vbCrLf & vbTab & vbTab & vbTab & "<td")
            writer.Write(CompanyAwards.Show.CellAttributes)
            writer.Write(">" & vbCrLf)
            ' The box is ticked only when CurrentValue converts to exactly "1": an integer 1 gives
            ' "1" and is ticked, while Boolean True gives "True" and Nothing gives an empty
            ' string, and both stay unticked.
            If Convert.ToString(CompanyAwards.Show.CurrentValue) = "1" Then
                writer.Write(vbCrLf & "<input type=""checkbox"" value=""")
                writer.Write(CompanyAwards.Show.ListViewValue)
                ' The box is disabled and its onclick resets the form, so it only displays the
                ' stored value.
                writer.Write(""" checked onclick=""this.form.reset();"" disabled=""disabled"" />" & vbCrLf)
            Else
                writer.Write(vbCrLf & "<input type=""checkbox"" value=""")
                writer.Write(CompanyAwards.Show.ListViewValue)
                writer.Write(""" onclick=""this.form.reset();"" disabled=""disabled"" />" & vbCrLf)
            End If
            writer.Write("</td>" & vbCrLf & vbTab & vbTab & "</tr>" & vbCrLf & vbTab & "</tbody>" & vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<br />" & vbCrLf)
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
        End Sub
    End Class
End Namespace
