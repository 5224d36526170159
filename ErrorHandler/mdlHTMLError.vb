''' <summary>
''' Builds HTML report text for error reports and feature requests. Each builder gathers label/value
''' rows in a NameValueCollection, with values escaped by CleanHTML. It then appends a black header
''' bar, whose placeholder comment is replaced by a title, and the table from CollectionToHtmlTable.
''' The error builder adds exception details, and the feature builder carries only the version, the
''' user text and the return address. Both return one string that the callers write to a preview
''' file or an email body.
''' </summary>
Module mdlHTMLError

    Function GetHTMLErrorMessageString(ByVal Ex As Exception, ByVal UserData As String, ByVal ReturnEmailAddress As String, ByVal SoftwareVersion As String) As String
        Dim nvc As New System.Collections.Specialized.NameValueCollection()
        Dim MainHeaderHTML As String = "<TABLE BORDER=""0"" WIDTH=""100%"" CELLPADDING=""1"" CELLSPACING=""0""><TR><TD bgcolor=""black"" COLSPAN=""2""><FONT face=""Arial"" color=""white""><B> <!--HEADER--></B></FONT></TD></TR></TABLE>"
        ' The message is encoded here for the red title line and encoded again separately for its
        ' own table row.
        Dim MainTopDescriptionHTML As String = "<FONT face=""Arial"" size=""4"" color=""red"">" & "Error - " & CleanHTML(Ex.Message) & "</FONT><BR><BR>"

        'Generating the main body information
        nvc.Add("Source", CleanHTML(Ex.Source))
        nvc.Add("Software Version", CleanHTML(SoftwareVersion))
        nvc.Add("Message", CleanHTML(Ex.Message))
        ' TargetSite and StackTrace can be Nothing, for example on an exception that was created
        ' but never thrown, so their rows are left out rather than shown blank.
        If Not IsNothing(Ex.TargetSite) Then
            nvc.Add("TargetSite", CleanHTML(Ex.TargetSite.ToString))
        End If

        If Not IsNothing(Ex.StackTrace) Then
            nvc.Add("StackTrace", CleanHTML(Ex.StackTrace))
        End If

        nvc.Add("User Information", CleanHTML(UserData))
        nvc.Add("Return Email Address", CleanHTML(ReturnEmailAddress))

        ' Swapping out the HTML comment placeholder puts the title text inside the bold white
        ' header cell.
        MainTopDescriptionHTML &= MainHeaderHTML.Replace("<!--HEADER-->", "Error Information")
        MainTopDescriptionHTML &= CollectionToHtmlTable(nvc)

        Return MainTopDescriptionHTML
    End Function

    Function GetHTMLFeatureRequestMessageString(ByVal UserData As String, ByVal ReturnEmailAddress As String, ByVal SoftwareVersion As String) As String
        Dim nvc As New System.Collections.Specialized.NameValueCollection()
        Dim MainHeaderHTML As String = "<TABLE BORDER=""0"" WIDTH=""100%"" CELLPADDING=""1"" CELLSPACING=""0""><TR><TD bgcolor=""black"" COLSPAN=""2""><FONT face=""Arial"" color=""white""><B> <!--HEADER--></B></FONT></TD></TR></TABLE>"
        Dim MainTopDescriptionHTML As String = "<FONT face=""Arial"" size=""4"" color=""red"">" & "Feature Request" & "</FONT><BR><BR>"

        'Generating the main body information
        nvc.Add("Software Version", CleanHTML(SoftwareVersion))
        nvc.Add("User Information", CleanHTML(UserData))
        nvc.Add("Return Email Address", CleanHTML(ReturnEmailAddress))

        MainTopDescriptionHTML &= MainHeaderHTML.Replace("<!--HEADER-->", "Feature Request Information")
        MainTopDescriptionHTML &= CollectionToHtmlTable(nvc)

        Return MainTopDescriptionHTML
    End Function


    Private Function CollectionToHtmlTable(ByVal Collection As System.Collections.Specialized.NameValueCollection) As String
        'Return Name, Value pairs for all inputs
        Dim grid As String = "<TD><FONT face=""Arial"" size=""2""><!--VALUE--></FONT></TD>"
        Dim sb As New System.Text.StringBuilder

        sb.Append("<TABLE width=""100%""> " + _
                  "<TR bgcolor=""#C0C0C0"">" + _
                      grid.Replace("<!--VALUE-->", " <B>Name</B>") + _
                      " " + _
                      grid.Replace("<!--VALUE-->", " <B>Value</B>") + _
                  "</TR>")

        ' On an empty collection no data rows are appended, so the table has only the Name/Value
        ' header row.
        If Collection.Count <= 0 Then
            Collection = New System.Collections.Specialized.NameValueCollection
            Collection.Add("N/A", "")
        Else
            For i As Integer = 0 To Collection.Count - 1
                ' Keys and values are read by position in insertion order; keys go in unencoded,
                ' so only the callers' fixed labels are expected there.
                sb.Append("<TR valign=""top"" bgcolor=""#EEEEEE"">" + _
                      grid.Replace("<!--VALUE-->", Collection.Keys(i)) + _
                      " " + _
                      grid.Replace("<!--VALUE-->", Collection.Item(i)) + _
                      "</TR> ")
            Next
        End If

        sb.Append("</TABLE>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Markup is encoded before line breaks become BR tags; the other order would encode the tags
    ''' too.
    ''' </summary>
    Private Function CleanHTML(ByVal HTML As String) As String

        ' Len returns 0 for both Nothing and "", so a missing value becomes an empty string
        ' instead of failing in HtmlEncode or Replace.
        If Len(HTML) <> 0 Then
            HTML = System.Net.WebUtility.HtmlEncode(HTML)
            ' Only CR LF pairs are converted, so "a<b" & CrLf & "c" becomes "a&lt;b<BR>c" while a
            ' lone LF stays as is.
            HTML = HTML.Replace(ControlChars.NewLine, "<BR>")
        Else
            HTML = ""
        End If

        Return HTML
    End Function

End Module
