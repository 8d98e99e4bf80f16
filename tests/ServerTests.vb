Imports System.IO
Imports System.Web.UI.WebControls

Public Class PositionTests
    <Fact>
    Public Sub PositionsReadBackWhatSetWroteAndTheDesignersStyle()
        ' SetLeft, SetTop and SetZOrder append to the control's style attribute in call order. The
        ' Get functions parse that attribute, whether they wrote it themselves or it has the
        ' designer's upper-case form, with or without spaces.
        Dim sHtml As String = Html(Sub(p)
                                       XLib.SetLeft(p.txtName, 10)
                                       XLib.SetTop(p.txtName, 20)
                                       XLib.SetZOrder(p.txtName, 5)
                                       p.txtAge.Attributes("style") = "Z-INDEX: 101; LEFT: 8px; POSITION: absolute; TOP: 16px"
                                       p.btnGo.Attributes("style") = "POSITION:absolute;LEFT:8px;TOP:16px"
                                       ' Expected values: txtName reads back 10, 20 and 5. txtAge
                                       ' parses 8, 16 and 101 from its spaced style, and btnGo
                                       ' parses 8 and 16 from a style without spaces.
                                       p.lblNote.Text = Join(New Object() {XLib.GetLeft(p.txtName), XLib.GetTop(p.txtName), XLib.GetZOrder(p.txtName), _
                                           XLib.GetLeft(p.txtAge), XLib.GetTop(p.txtAge), XLib.GetZOrder(p.txtAge), XLib.GetLeft(p.btnGo), XLib.GetTop(p.btnGo)}, ",")
                                   End Sub)
        Assert.Contains("id=""txtName"" style=""LEFT:10px;TOP:20px;Z-INDEX:5;""", sHtml)
        Assert.Contains("<span id=""lblNote"">10,20,5,8,16,101,8,16</span>", sHtml)
    End Sub
End Class

Public Class ListTests
    <Fact>
    Public Sub SortComboBoxAndSortListBoxSortByTextAndKeepEachValue()
        ' Each item's value is its text length, which shows that values stay with their texts
        ' after sorting. The combo sorts ascending to apple, fig, pear; True on the list box sorts
        ' it descending.
        Dim sHtml As String = Html(Sub(p)
                                       For Each sText As String In New String() {"pear", "apple", "fig"}
                                           p.cmbColor.Items.Add(New ListItem(sText, sText.Length.ToString()))
                                           p.lstItems.Items.Add(New ListItem(sText, sText.Length.ToString()))
                                       Next
                                       XLib.SortComboBox(p.cmbColor)
                                       XLib.SortListBox(p.lstItems, True)
                                   End Sub)
        ' Each option is rendered on its own line after a CRLF and a tab.
        Dim sGap As String = vbCrLf & vbTab
        Assert.Contains("id=""cmbColor"">" & sGap & "<option value=""5"">apple</option>" & sGap & "<option value=""3"">fig</option>" & sGap & "<option value=""4"">pear</option>", sHtml)
        Assert.Contains("id=""lstItems"">" & sGap & "<option value=""4"">pear</option>" & sGap & "<option value=""3"">fig</option>" & sGap & "<option value=""5"">apple</option>", sHtml)
    End Sub

    <Fact>
    Public Sub LoadSmartReportExportTypesAddsTheFiveTypes()
        Dim sGap As String = vbCrLf & vbTab
        ' Exactly five export types are added, in alphabetical order, each with equal text and
        ' value; the select closes right after XML.
        Assert.Contains("id=""cmbColor"">" & sGap & "<option value=""EXCEL"">EXCEL</option>" & sGap & "<option value=""HTML"">HTML</option>" & sGap & _
            "<option value=""PDF"">PDF</option>" & sGap & "<option value=""RTF"">RTF</option>" & sGap & "<option value=""XML"">XML</option>" & vbCrLf & vbLf & "</select>", _
            Html(Sub(p) XLib.LoadSmartReportExportTypes(p.cmbColor)))
    End Sub
End Class

Public Class DataTests
    ''' <summary>
    ''' Three people aged 31, 17 and 45 go into a set named People with a table named Person. In the
    ''' XML, the set name becomes the root element and each row a Person element.
    ''' </summary>
    Private Shared Function People() As DataSet
        Dim dsPeople As New DataSet("People")
        Dim dtPerson As DataTable = dsPeople.Tables.Add("Person")
        dtPerson.Columns.Add("Name")
        dtPerson.Columns.Add("Age", GetType(Integer))
        dtPerson.Rows.Add("Ann", 31)
        dtPerson.Rows.Add("Bob", 17)
        dtPerson.Rows.Add("Cy", 45)
        Return dsPeople
    End Function

    <Fact>
    Public Sub DataViewToDataSetKeepsTheViewsRowsInItsOrder()
        Assert.Contains("<span id=""lblNote"">Cy 45,Ann 31</span>", Html(Sub(p)
                                                                         ' The filter keeps Ann (31) and Cy (45) and drops
                                                                         ' Bob (17). Sorting by name descending puts Cy
                                                                         ' first, and the copied table must keep that order.
                                                                         Dim dvPeople As New DataView(People().Tables(0), "Age > 20", "Name DESC", DataViewRowState.CurrentRows)
                                                                         Dim dtCopy As DataTable = XLib.DataViewToDataSet(dvPeople).Tables(0)
                                                                         p.lblNote.Text = Join(dtCopy.Select().Select(Function(r) r("Name") & " " & r("Age")).ToArray(), ",")
                                                                     End Sub))
    End Sub

    <Fact>
    Public Sub ExportDataSetToXMLWritesWithOrWithoutSchemaAndFailsWithFalse()
        Assert.Contains("<span id=""lblNote"">True,True,False,False</span>", Html(Sub(p)
                                                                                   ' Results in order: with schema True, without schema
                                                                                   ' True, a path in a missing folder False, and a
                                                                                   ' Nothing data set False, with no file left behind.
                                                                                   p.lblNote.Text = Join(New Object() {XLib.ExportDataSetToXML(p, People(), "schema.xml"), _
                                                                                       XLib.ExportDataSetToXML(p, People(), "plain.xml", False), _
                                                                                       XLib.ExportDataSetToXML(p, People(), "no/such/dir/x.xml"), XLib.ExportDataSetToXML(p, Nothing, "none.xml")}, ",")
                                                                               End Sub))
        ' The relative names resolve against the application's root, which is SiteDir, so that is
        ' where the files are read from.
        Dim sSchema As String = File.ReadAllText(Path.Combine(SiteDir, "schema.xml"))
        Dim sPlain As String = File.ReadAllText(Path.Combine(SiteDir, "plain.xml"))
        Assert.Contains("<xs:schema id=""People""", sSchema)
        ' With the schema included, the rows are still written as elements after it.
        Assert.Contains("<Person><Name>Bob</Name><Age>17</Age></Person>", sSchema)
        Assert.DoesNotContain("<xs:schema", sPlain)
        Assert.Contains("<People><Person><Name>Ann</Name><Age>31</Age></Person>", sPlain)
        Assert.False(File.Exists(Path.Combine(SiteDir, "none.xml")))
    End Sub
End Class

Public Class DownloadTests
    <Fact>
    Public Sub ForceDownloadSendsTheFileAndRemovesItOnlyWhenAsked()
        ' Send is used instead of Html because these checks need the headers and the raw,
        ' undecoded body.
        Dim rpKept As Reply = Send(Sub(p)
                                       File.WriteAllText(p.MapPath("kept.txt"), "kept body")
                                       XLib.ForceDownload(p, p.MapPath("kept.txt"), "report.txt", "text/plain")
                                   End Sub)
        ' The disposition is inline and carries the name passed in, not the file's own name on
        ' disk.
        Assert.Contains("Content-Disposition: inline;filename = report.txt", rpKept.Headers)
        Assert.Contains("Content-Type: text/plain", rpKept.Headers)
        Assert.Equal("kept body", rpKept.Body)
        Assert.True(File.Exists(Path.Combine(SiteDir, "kept.txt")))
        Dim rpGone As Reply = Send(Sub(p)
                                       File.WriteAllText(p.MapPath("gone.txt"), "gone body")
                                       ' Omitting the content type sends Unknown / Unknown, and
                                       ' True as the last argument deletes the file after it is
                                       ' sent.
                                       XLib.ForceDownload(p, p.MapPath("gone.txt"), "gone.txt", , True)
                                   End Sub)
        Assert.Equal("gone body", rpGone.Body)
        Assert.Contains("Content-Type: Unknown / Unknown", rpGone.Headers)
        Assert.False(File.Exists(Path.Combine(SiteDir, "gone.txt")))
    End Sub

    <Fact>
    Public Sub ForceDownloadFromStreamAndFromStringSendTheirData()
        Dim rpStream As Reply = Send(Sub(p)
                                         Dim msData As New MemoryStream
                                         ' Writing 11 bytes leaves the stream's position at its
                                         ' end, yet Content-Length still reports all 11 bytes.
                                         msData.Write(Text.Encoding.UTF8.GetBytes("stream body"), 0, 11)
                                         XLib.ForceDownloadFromStream(p, msData, "s.txt", "text/plain")
                                     End Sub)
        Assert.Contains("Content-Disposition: inline;filename = s.txt", rpStream.Headers)
        Assert.Contains("Content-Length: 11", rpStream.Headers)
        Assert.StartsWith("stream body", rpStream.Body)
        Dim rpString As Reply = Send(Sub(p) XLib.ForceDownloadFromString(p, "string body", "t.csv", "text/csv"))
        Assert.Contains("Content-Disposition: inline;filename = t.csv", rpString.Headers)
        Assert.Contains("Content-Type: text/csv", rpString.Headers)
        Assert.Contains("Content-Length: 11", rpString.Headers)
        Assert.Equal("string body", rpString.Body)
    End Sub
End Class

Public Class UrlTests
    <Fact>
    Public Sub RtnURLGivesThePageWithOrWithoutItsQueryAndRtnNumOnlyItsDigits()
        ' The query a=1 is sent with the request. RtnURL includes it by default and leaves it out
        ' with False. RtnNumOnly keeps only the digits, so a1-b2.3 gives 123.
        Assert.Contains("<span id=""lblNote"">/Test.aspx?a=1 /Test.aspx 123</span>", _
            Html(Sub(p) p.lblNote.Text = XLib.RtnURL(p) & " " & XLib.RtnURL(p, False) & " " & XLib.RtnNumOnly("a1-b2.3"), "a=1"))
    End Sub

    <Fact>
    Public Sub GetAcrobatVersionReloadsThePageWithTheVersionOnce()
        ' Without AcroVer in the query, a script reloads the page with AcroVer set from the
        ' browser-side acrobat object. It is joined with & to an existing query, or after ?
        ' otherwise, and the URL is JavaScript-escaped. Once AcroVer is present nothing is
        ' written, so the reload happens only once.
        Dim sHtml As String = Html(Sub(p) XLib.GetAcrobatVersion(p), "a=1")
        Assert.Contains("var acrobat=new Object();", sHtml)
        Assert.Contains(">self.location = '\u002fTest\u002easpx\u003fa\u003d1&AcroVer=' + acrobat.version;<", sHtml)
        Assert.Contains(">self.location = '\u002fTest\u002easpx\u003fAcroVer=' + acrobat.version;<", Html(Sub(p) XLib.GetAcrobatVersion(p)))
        Assert.DoesNotContain("acrobat", Html(Sub(p) XLib.GetAcrobatVersion(p), "a=1&AcroVer=7.0"))
    End Sub
End Class

Public Class EvaluationLabelTests
    <Fact>
    Public Sub TheLabelIsAddedOnceOnAnotherHostAndNotOnLocalhost()
        ' On a server name other than localhost, one label reading Evaluation Version is added
        ' even though two helpers ran. On localhost, the default, none is added.
        Dim sHtml As String = Html(Sub(p)
                                       XLib.MsgBoxBasic(p, "one")
                                       XLib.SetFocus(p, p.txtName)
                                   End Sub, , "example.org")
        Assert.Equal(1, Split(sHtml, "<span id=""MustHave777""").Length - 1)
        Assert.Contains("Evaluation Version</span>", sHtml)
        Assert.DoesNotContain("MustHave777", Html(Sub(p) XLib.MsgBoxBasic(p, "one")))
    End Sub
End Class
