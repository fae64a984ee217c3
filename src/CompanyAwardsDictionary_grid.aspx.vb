' Hosts the grid object for the CompanyAwardsDictionary table: Page_Load creates it and makes it
' the current page while it initializes and runs, and Page_Unload disposes it and restores the
' page that was current before.
Imports AspNetMaker9_Travel_System_Centralized

Partial Public Class CompanyAwardsDictionarygrid
    Inherits AspNetMaker9_Travel_System_Centralized ' Class for the page
    Implements System.Web.SessionState.IRequiresSessionState

    Public CompanyAwardsDictionary_grid As cCompanyAwardsDictionary_grid

#Region " Page Control Events "

    '
    '  Page Load event
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Create page object

        CompanyAwardsDictionary_grid = New cCompanyAwardsDictionary_grid(Me)
        ' Keeps the previous CurrentPage so Page_Unload can put it back once the grid has
        ' finished.
        MasterPage = CurrentPage
        CurrentPage = CompanyAwardsDictionary_grid

        ' Page Init

        CompanyAwardsDictionary_grid.Page_Init()

        ' Buffer the output

        Response.Buffer = True

        ' Run Page

        CompanyAwardsDictionary_grid.Page_Main()
    End Sub

    '
    ' Page Unload event
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The check covers an unload after a Page_Load that never got as far as creating the grid.
        If Not CompanyAwardsDictionary_grid Is Nothing Then
            CompanyAwardsDictionary_grid.Dispose()
        End If
        CurrentPage = MasterPage
    End Sub

#End Region

End Class
