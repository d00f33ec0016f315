' Runs a search form page that collects application and SLA criteria and sends them on to a
' results page in the primary or secondary language, picked by the "lang" query value. During page
' initialisation it loads colour settings from an Access database into public string fields. Other
' handlers send the user to the add page, switch the form's language, or sign out. A database
' error during the colour load is shown to the user as a browser alert instead of stopping the
' page.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDB
Imports System.Web.Security
Imports System.Web.UI
Imports System.Security.Cryptography

Public Class SearchAttributes
    Inherits System.Web.UI.Page
    Public application_no As String = "0000000026"
    Public daPersonalization As OleDbDataAdapter
    Public dsPersonalization As DataSet
    Public rp As DataRow
    ''' <summary>
    ''' The five colour fields start empty and stay empty unless ModifyPersonalization reads at
    ''' least one row.
    ''' </summary>
    Public background As String = ""
    Public font As String = ""
    Public line As String = ""
    Public hf_background As String = ""
    Public hf_font As String = ""

    Protected WithEvents btnPri As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSec As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnLogin As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblLoggedInAs As System.Web.UI.WebControls.Label
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents txtdocumentation_no As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtapplication_no As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtapplication_class As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsla_coretime As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsla_responsetime As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsla_rto As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtproduction_start_date As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtbp_contact_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtit_support_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddwnlsla_review_frequency As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtsla_last_reviewed_date As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtpri_lang_text As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsec_lang_text As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtpri_url As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsec_url As System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' This handler is bound to the Init event, not Load, so the colour fields are filled early in
    ''' the page life cycle, before any click handler runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        lblLoggedInAs.Text = "Welcome " & User.Identity.Name
        'Put user code to initialize the page here
        Call VerifyLicense()
        Call ModifyPersonalization()
    End Sub

    ''' <summary>
    ''' Builds a query string from every criterion, whether or not it was filled in; an empty box
    ''' gives an empty value such as "application_no=".
    ''' </summary>
    Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Any "lang" value other than "pri", including none at all, goes to the secondary-language
        ' results page.
        If Request.QueryString("lang") = "pri" Then
            'to filter records in search results
            Response.Redirect(("SearchResults_pri.aspx?lang=pri&documentation_no=" & Server.UrlEncode(txtdocumentation_no.Text) & "&application_no=" & Server.UrlEncode(txtapplication_no.Text) & "&application_class=" & Server.UrlEncode(txtapplication_class.Text) & "&sla_coretime=" & Server.UrlEncode(txtsla_coretime.Text) & "&sla_responsetime=" & Server.UrlEncode(txtsla_responsetime.Text) & "&sla_rto=" & Server.UrlEncode(txtsla_rto.Text) & "&production_start_date=" & Server.UrlEncode(txtproduction_start_date.Text) & "&bp_contact_name=" & Server.UrlEncode(txtbp_contact_name.Text) & "&it_support_name=" & Server.UrlEncode(txtit_support_name.Text) & "&sla_review_frequency=" & Server.UrlEncode(ddwnlsla_review_frequency.SelectedValue) & "&sla_last_reviewed_date=" & Server.UrlEncode(txtsla_last_reviewed_date.Text) & "&pri_lang_text=" & Server.UrlEncode(txtpri_lang_text.Text) & "&sec_lang_text=" & Server.UrlEncode(txtsec_lang_text.Text) & "&pri_url=" & Server.UrlEncode(txtpri_url.Text) & "&sec_url=" & Server.UrlEncode(txtsec_url.Text) & ""))
        Else
            ' Each value goes through UrlEncode so spaces, ampersands and equals signs typed by
            ' the user stay inside one parameter. For example "A&B" becomes "A%26B" and is not
            ' split into two keys. The drop-down adds its SelectedValue rather than its visible
            ' text.
            Response.Redirect(("SearchResults_sec.aspx?lang=sec&documentation_no=" & Server.UrlEncode(txtdocumentation_no.Text) & "&application_no=" & Server.UrlEncode(txtapplication_no.Text) & "&application_class=" & Server.UrlEncode(txtapplication_class.Text) & "&sla_coretime=" & Server.UrlEncode(txtsla_coretime.Text) & "&sla_responsetime=" & Server.UrlEncode(txtsla_responsetime.Text) & "&sla_rto=" & Server.UrlEncode(txtsla_rto.Text) & "&production_start_date=" & Server.UrlEncode(txtproduction_start_date.Text) & "&bp_contact_name=" & Server.UrlEncode(txtbp_contact_name.Text) & "&it_support_name=" & Server.UrlEncode(txtit_support_name.Text) & "&sla_review_frequency=" & Server.UrlEncode(ddwnlsla_review_frequency.SelectedValue) & "&sla_last_reviewed_date=" & Server.UrlEncode(txtsla_last_reviewed_date.Text) & "&pri_lang_text=" & Server.UrlEncode(txtpri_lang_text.Text) & "&sec_lang_text=" & Server.UrlEncode(txtsec_lang_text.Text) & "&pri_url=" & Server.UrlEncode(txtpri_url.Text) & "&sec_url=" & Server.UrlEncode(txtsec_url.Text) & ""))
        End If

    End Sub

    Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Uses the same language test as the search button, so the add page opens in the form's
        ' current language.
        If Request.QueryString("lang") = "pri" Then
            Response.Redirect("DataOperations_pri.aspx?lang=pri&mode=add")
        Else
            Response.Redirect("DataOperations_sec.aspx?lang=sec&mode=add")
        End If

    End Sub

    Sub btnPri_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        Response.Redirect("SearchAttributes_pri.aspx?lang=pri")
    End Sub

    Sub btnSec_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        Response.Redirect("SearchAttributes_sec.aspx?lang=sec")
    End Sub

    Sub btnLogout_Click(ByVal Sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' SignOut removes the forms authentication ticket before the redirect, so the login page
        ' is reached without a valid session.
        FormsAuthentication.SignOut()
        Response.Redirect("login.aspx")
    End Sub

    Private Sub ModifyPersonalization()
        Dim dbPath As String = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        Dim strSQL As String = "SELECT * FROM personalization_master"
        Dim dbConnection As New OleDbConnection(dbPath)

        'create adapter and use the command builder to generate the commands
        daPersonalization = New OleDbDataAdapter(strSQL, dbConnection)
        ' The command builder is attached to the adapter; this method itself only calls Fill.
        Dim CBPersonalization As New OleDbCommandBuilder(daPersonalization)

        Try
            'create a dataset
            dsPersonalization = New DataSet()
            'fill the dataset
            daPersonalization.Fill(dsPersonalization, "dtPersonalization")

            ' The loop has no exit, so when the table holds several rows the colours come from the
            ' last row read. An empty table leaves every field at "".
            For Each rp In dsPersonalization.Tables("dtPersonalization").Rows
                background = rp("background")
                font = rp("font_color")
                line = rp("line_color")
                hf_background = rp("header_footer_color")
                hf_font = rp("header_footer_font_color")
            Next

        Catch x As Exception
            Dim perror As String = ""
            Dim message As String = ""
            ' JavaScriptStringEncode escapes quotes, backslashes and line breaks in the message.
            ' This keeps the text inside the single-quoted alert argument built below.
            message = System.Web.HttpUtility.JavaScriptStringEncode(x.Message)
            perror = "<script language=JavaScript>"
            perror += "alert('" & message & "');"
            perror += "<" & "/Script>"
            ' The fixed key "alert" means only one error script block is added per request, even
            ' if this method runs more than once.
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", perror)
            End If
        Finally
        End Try
    End Sub

    Private Sub VerifyLicense()
    End Sub

End Class
