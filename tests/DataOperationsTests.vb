''' <summary>
''' Drives the add, view, update and delete modes of the DataOperations pages through a signed-in
''' Browser, and checks each result both on the page and in svc_system_documentation, read back
''' through site.Sql. xUnit builds a new instance for every test, so each test signs in afresh. The
''' "site" collection shares one Site with the other site test classes and keeps them from running
''' in parallel. Records are seeded with site.AddRecord, and the number it returns is the
''' documentation_no the pages take.
''' </summary>
<Collection("site")>
Public Class DataOperationsTests
    Private ReadOnly site As Site
    Private ReadOnly browser As Browser

    Public Sub New(ByVal site As Site)
        Me.site = site
        browser = site.SignIn()
    End Sub

    ''' <summary>
    ''' Reads one record by its number, or gives Nothing when no row has that number; the delete
    ''' test relies on the Nothing.
    ''' </summary>
    Private Function Row(ByVal documentationNo As Long) As DataRow
        Dim rows As DataTable = site.Sql("SELECT * FROM svc_system_documentation WHERE documentation_no = ?", documentationNo)
        Return If(rows.Rows.Count = 0, Nothing, rows.Rows(0))
    End Function

    <Fact>
    Public Sub AddStoresANewRecord()
        Dim before As Long = site.AddRecord("application_no", "before")
        Dim form As Page = browser.Get("DataOperations_sec.aspx?lang=sec&mode=add")
        Dim added As Page = browser.Click(form, "btnAdd", "txtapplication_no", "N1", "txtapplication_name", "New app", "txtmax_users", "25", "txtbp_contact_email", "bp@example.org", "ddwnlsla_review_frequency", "Yearly", "txtsec_url", "http://example.org/sec")
        Assert.Contains("Data has been successfully added as requested.", added.Body)
        ' The new record is expected to take the number after the one seeded just before, e.g. 41
        ' after 40, which holds while no other test adds rows in between.
        Dim stored As DataRow = Row(before + 1)
        ' sla_rto was never filled, so it is stored empty. The start date is compared with
        ' whatever the add form showed, because Click posts untouched fields as they are
        ' displayed.
        Assert.Equal({"N1", "New app", "25", "bp@example.org", "Yearly", "http://example.org/sec", "", form.Field("txtproduction_start_date")},
                     {stored("application_no"), stored("application_name"), stored("max_users").ToString(), stored("bp_contact_email"), stored("sla_review_frequency"), stored("sec_url"), stored("sla_rto"), stored("production_start_date")})
        ' After a successful add, the form comes back cleared.
        Assert.Equal("", added.Field("txtapplication_no"))
    End Sub

    <Fact>
    Public Sub ViewShowsTheRecordReadOnly()
        Dim number As Long = site.AddRecord("application_no", "V1", "application_name", "Viewed app", "sla_review_frequency", "Monthly", "max_users", "7", "sec_url", Nothing)
        Dim view As Page = browser.Get("DataOperations_pri.aspx?lang=pri&mode=view&documentation_no=" & number)
        Assert.Equal({number.ToString(), "V1", "Viewed app", "7", "Monthly", ""}, {view.Field("txtdocumentation_no"), view.Field("txtapplication_no"), view.Field("txtapplication_name"), view.Field("txtmax_users"), view.Field("ddwnlsla_review_frequency"), view.Field("txtsec_url")})
        ' The view page carries exactly 18 read-only markers, so adding or removing a field on the
        ' form changes this count.
        Assert.Equal(18, Regex.Matches(view.Body, "readonly=""ReadOnly""").Count)
        For Each button As String In {"btnAdd", "btnUpdate", "btnDelete"}
            Assert.Matches("name=""" & button & """[^>]*disabled=""disabled""", view.Body)
        Next
    End Sub

    <Fact>
    Public Sub UpdateChangesTheEditedFieldsOnly()
        ' Fields left alone must survive the round trip: Click posts them with the values the
        ' update form displayed, so sla_rto, it_support_name and max_users come back unchanged
        ' only if the form showed them faithfully.
        Dim number As Long = site.AddRecord("application_no", "U1", "application_name", "Old name", "sla_rto", "4", "it_support_name", "Ann", "sla_review_frequency", "Monthly", "max_users", "1500", "sec_url", Nothing)
        Dim form As Page = browser.Get("DataOperations_pri.aspx?lang=pri&mode=update&documentation_no=" & number)
        Assert.DoesNotMatch("name=""btnUpdate""[^>]*disabled", form.Body)
        Dim updated As Page = browser.Click(form, "btnUpdate", "txtapplication_name", "New name", "ddwnlsla_review_frequency", "Quarterly")
        Assert.Contains("Data has been successfully updated as requested.", updated.Body)
        Dim stored As DataRow = Row(number)
        Assert.Equal({"U1", "New name", "4", "Ann", "Quarterly", "1500"}, {stored("application_no"), stored("application_name"), stored("sla_rto"), stored("it_support_name"), stored("sla_review_frequency"), stored("max_users").ToString()})
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRecord()
        Dim number As Long = site.AddRecord("application_no", "D1")
        Dim kept As Long = site.AddRecord("application_no", "D2")
        Dim form As Page = browser.Get("DataOperations_pri.aspx?lang=pri&mode=delete&documentation_no=" & number)
        Assert.Equal("D1", form.Field("txtapplication_no"))
        Assert.Contains("Data has been successfully deleted as requested.", browser.Click(form, "btnDelete").Body)
        Assert.Null(Row(number))
        ' The other record staying proves that the delete touched only the row named in the query
        ' string.
        Assert.NotNull(Row(kept))
    End Sub
End Class
