' The CompanyAwards and FlightCompanyDictionary grids
Public Class GridTests
    ''' <summary>
    ''' The URL ends with the key parameter, so each test appends the master's ID, such as "1" or
    ''' "2".
    ''' </summary>
    Private Const Awards As String = "CompanyAwardsDictionarygrid.aspx?showmaster=CompanyAwards&CompanyAwardsID="
    Private Const Flight As String = "FlightCompanyDictionarygrid.aspx?showmaster=FlightCompany&FlightCompanyID=7"

    Private Shared Function Editor() As Browser
        Return Browser.SignedIn("editor", "editor1")
    End Function

    ''' <summary>
    ''' Counts the matches of the regular expression pattern in the page text.
    ''' </summary>
    Private Shared Function Count(ByVal page As String, ByVal pattern As String) As Integer
        Return Text.RegularExpressions.Regex.Matches(page, pattern).Count
    End Function

    <Fact>
    Public Sub AwardsGridShowsTheMasterAndItsRows()
        ' An anonymous request must be redirected before the signed-in request reads the grid,
        ' which shows the grid is behind sign-in.
        Assert.Equal(HttpStatusCode.Found, New Browser().GetResponse(Awards & "1").StatusCode)
        Dim page As String = Editor().Page(Awards & "1")
        ' A single pattern requires the master's Name cell, its Sort cell and its checked,
        ' disabled checkbox, in that order.
        Assert.Matches("Name</td>\s*<td>\s*<div>Best Agency</div>[\s\S]*Sort</td>\s*<td>\s*<div>2</div>[\s\S]*<input type=""checkbox"" value=""1"" checked onclick=""this.form.reset\(\);"" disabled=""disabled"" />", page)
        ' Exactly two table rows must begin with a cell holding 1.
        Assert.Equal(2, Count(page, "<tr>\s*<td><div>1</div></td>"))
        Assert.Contains("<td><div>Meilleure Agence</div></td><td><div>1</div></td><td><div>2026/01/03 11:00:00</div></td>", page)
    End Sub

    <Fact>
    Public Sub AwardsGridListsOnlyTheMastersRows()
        Dim b As Browser = Editor()
        Assert.DoesNotContain("Other Award EN", b.Page(Awards & "1"))
        Dim page As String = b.Page(Awards & "2")
        ' Master 2 shows an unchecked checkbox where master 1 showed a checked one.
        Assert.Contains("<input type=""checkbox"" value=""0"" onclick", page)
        Assert.Contains("Other Award EN", page)
        Assert.DoesNotContain("Best Agency EN", page)
    End Sub

    <Fact>
    Public Sub FlightGridListsTheCompanysRows()
        Assert.Equal(HttpStatusCode.Found, New Browser().GetResponse(Flight).StatusCode)
        Dim page As String = Editor().Page(Flight)
        ' The master's key 7 must appear in exactly three cells.
        Assert.Equal(3, Count(page, "<div>7</div>"))
        For Each v As String In {"<div>2</div>", "<div>Lignes du Ciel</div>", "<div>12</div>", "<div>2026/03/02 09:15:00</div>", "<div>Himmelslinien</div>"}
            Assert.Contains(v, page)
        Next
        Assert.DoesNotContain("Other Airline", page)
    End Sub

    <Fact>
    Public Sub FlightGridAddsBlankAndCopiedRows()
        Dim b As Browser = Editor()
        Dim page As String = b.Page(Flight & "&a=gridadd&mode=add")
        ' Add mode renders five blank rows. The class [0-9$rowindex] also matches the template
        ' row, whose input name still holds the "$rowindex" placeholder, so 5 + 1 empty LanguageID
        ' inputs are expected.
        Assert.Equal(5 + 1, Count(page, "<input type=""text"" name=""x[0-9$rowindex]+_LanguageID""[^>]*value="""""))
        ' The master key travels only as a hidden input in rows 1 to 5, and the next check
        ' confirms it is never an editable text box.
        Assert.Equal(5, Count(page, "<input type=""hidden"" id=""x[1-5]_FlightCompanyID"" name=""x[1-5]_FlightCompanyID"" value=""7"">"))
        Assert.Equal(0, Count(page, "type=""text"" name=""x[^""]*_FlightCompanyID"))
        Assert.Equal(5, Count(page, "name=""k[1-5]_blankrow"""))
        ' key_count tells the posted form how many indexed rows to read back.
        Assert.Contains("name=""key_count"" id=""key_count"" value=""5""", page)
        ' Copy mode fills the new rows with the stored rows' values. Row 3 keeps its old key 3 as
        ' oldkey but is marked insert.
        page = b.Page(Flight & "&a=gridadd&mode=copy")
        Assert.Contains("<textarea name=""x2_zName"" id=""x2_zName"" cols=""35"" rows=""4"">Lignes du Ciel</textarea>", page)
        Assert.Contains("name=""x3_LanguageID"" id=""x3_LanguageID"" size=""30"" value=""3""", page)
        Assert.Contains("<input type=""hidden"" name=""k3_action"" id=""k3_action"" value=""insert"" />", page)
        Assert.Contains("name=""k3_oldkey"" id=""k3_oldkey"" value=""3""", page)
    End Sub

    <Fact>
    Public Sub FlightGridEditsTheRows()
        Dim page As String = Editor().Page(Flight & "&a=gridedit&mode=edit")
        Assert.Contains("name=""x1_LanguageID"" id=""x1_LanguageID"" size=""30"" value=""1""", page)
        Assert.Contains("<textarea name=""x3_zName"" id=""x3_zName"" cols=""35"" rows=""4"">Himmelslinien</textarea>", page)
        Assert.Contains("<input type=""hidden"" name=""x2_DictionaryID"" id=""x2_DictionaryID"" value=""2"" />", page)
        ' All three rows are marked edit, and the whole form posts with the gridupdate action.
        Assert.Equal(3, Count(page, "name=""k[1-3]_action"" id=""k[1-3]_action"" value=""edit"""))
        Assert.Contains("name=""a_list"" id=""a_list"" value=""gridupdate""", page)
    End Sub

    <Fact>
    Public Sub FlightGridConfirmsPostedRows()
        ' Row 1 is filled in, while row 2 has only the master key. The assertions below expect row
        ' 1 to come back read-only, showing its values as text plus hidden inputs, and row 2 to be
        ' dropped entirely.
        Dim res As HttpResponseMessage = Editor().Post(Flight & "&mode=add", "a=F&key_count=2&k1_action=insert&x1_FlightCompanyID=7&x1_LanguageID=4&x1_zName=Cielo" &
                                                      "&k2_action=insert&x2_FlightCompanyID=7&x2_LanguageID=&x2_zName=")
        Dim page As String = Browser.Body(res)
        Assert.Matches("<div>Cielo</div>\s*<input type=""hidden"" name=""x1_zName"" id=""x1_zName"" value=""Cielo"" />", page)
        Assert.Contains("<div>4</div>", page)
        Assert.DoesNotContain("x2_", page)
        Assert.DoesNotContain("Sky Lines", page)
        Assert.DoesNotContain("<textarea name=""x1", page)
    End Sub

    ' In the browser, the grid hosted in a form as its master's page hosts it: Add Blank Row, ValidateForm, Delete
    <Fact>
    Public Sub FlightGridScriptAddsChecksAndDeletesRows()
        Using c As New Chromium()
            c.Go("login.aspx")
            ' Signs in by filling and submitting the page's own login form, so Chromium holds its
            ' own session cookie.
            c.Run("var f = document.forms[0]; f.username.value = 'editor'; f.password.value = 'editor1'; f.submit();")
            c.Go(Flight & "&a=gridadd&mode=add")
            Assert.Empty(c.Errors())
            ' The script clicks the grid's first upper-panel link and wraps the grid table in a
            ' new form, as the master page would. It also replaces alert to collect messages. The
            ' expected result is: key_count rises to 6; row 6 has three x6_ inputs; "abc" fails
            ' validation with the Language ID caption alerted; "3" passes; and after clicking row
            ' 6's link, the row's action becomes insertdelete and validation passes even with
            ' "abc" back in place.
            Assert.Equal("6|x6_FlightCompanyID,x6_LanguageID,x6_zName|false|Language ID|true|insertdelete|true", c.Run(
                "document.querySelector('.ewGridUpperPanel a').click();" &
                "var t = document.querySelector('table.ewGrid'), f = document.createElement('form'), said = [], g = FlightCompanyDictionary_grid;" &
                "t.parentNode.insertBefore(f, t); f.appendChild(t); window.alert = function(m) { said.push(m); };" &
                "var names = [].map.call(document.querySelectorAll('#r6_FlightCompanyDictionary [name^=x6_]'), function(e) { return e.name; });" &
                "f.x6_LanguageID.value = 'abc'; var bad = g.ValidateForm(f); f.x6_LanguageID.value = '3'; var good = g.ValidateForm(f);" &
                "f.x6_LanguageID.value = 'abc'; document.querySelector('#r6_FlightCompanyDictionary a').click();" &
                "return [f.key_count.value, names, bad, said, good, f.k6_action.value, g.ValidateForm(f)].join('|');"))
            ' Checks again that none of the script's actions logged a console error.
            Assert.Empty(c.Errors())
        End Using
    End Sub
End Class
