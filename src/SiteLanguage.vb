'
' Phrases of the site, from the phrase file App_Data/lang.xml, read once and kept
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    Public Class cLanguage
        ''' <summary>
        ''' Shared, so the file is read once per application domain and every cLanguage uses it.
        ''' </summary>
        Private Shared Doc As Xml.XmlDocument

        Public Sub New(ByVal APage As AspNetMakerPage)
            If Doc Is Nothing Then
                Dim xml As New Xml.XmlDocument
                ' Outside ASP.NET, AppDomainAppPath is Nothing and the base directory is used
                ' instead.
                xml.Load(IO.Path.Combine(If(HttpRuntime.AppDomainAppPath, AppDomain.CurrentDomain.BaseDirectory), "App_Data", "lang.xml"))
                Doc = xml
            End If
        End Sub

        ' The value of a phrase, "" when the file lacks it
        Private Function PhraseAt(ByVal path As String, ByVal id As String) As String
            ' Quotes are stripped from ids so they cannot close the XPath literal, so "a'b" looks
            ' up "ab"; the first match wins.
            Dim node As Xml.XmlElement = Doc.SelectSingleNode(path & "/phrase[@id='" & id.Replace("'", "") & "']")
            If node Is Nothing Then Return ""
            ' A phrase without a value attribute gives "".
            Return node.GetAttribute("value")
        End Function

        Public Function Phrase(ByVal Id As String) As String
            Return PhraseAt("/ew-language/global", Id)
        End Function

        Public Function MenuPhrase(ByVal MenuId As String, ByVal Id As String) As String
            Return PhraseAt("/ew-language/project/menu[@id='" & MenuId.Replace("'", "") & "']", Id)
        End Function

        Public Function TablePhrase(ByVal TblVar As String, ByVal Id As String) As String
            Return PhraseAt("/ew-language/project/table[@id='" & TblVar.Replace("'", "") & "']", Id)
        End Function

        Public Function FieldPhrase(ByVal TblVar As String, ByVal FldVar As String, ByVal Id As String) As String
            Return PhraseAt("/ew-language/project/table[@id='" & TblVar.Replace("'", "") & "']/field[@id='" & FldVar.Replace("'", "") & "']", Id)
        End Function
    End Class

End Class
