Partial Class FlightCompanyDictionarygrid
    Inherits AspNetMaker9_Travel_System_Centralized ' Class for the page
    Implements System.Web.SessionState.IRequiresSessionState

    '
    '  Page Load event
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Kept on a field so Page_Unload can dispose it.
        FlightCompanyDictionary_grid = New cFlightCompanyDictionary_grid(Me)
        ' Saves the request's previous CurrentPage so that Page_Unload can restore it.
        MasterPage = CurrentPage
        CurrentPage = FlightCompanyDictionary_grid
        ' Sign-in and list-right checks run before Page_Main reads the request, and they may
        ' redirect or end the response.
        FlightCompanyDictionary_grid.Page_Init()
        Response.Buffer = True
        FlightCompanyDictionary_grid.Page_Main()
    End Sub

    '
    ' Page Unload event
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If Not FlightCompanyDictionary_grid Is Nothing Then
            ' Dispose runs Page_Terminate with no url, which closes the recordset, the connection
            ' and the table.
            FlightCompanyDictionary_grid.Dispose()
        End If
        CurrentPage = MasterPage
    End Sub

End Class
