Imports System.Data.OleDb

Public Class DataOperations
    Inherits System.Web.UI.Page

    Protected WithEvents btnPri As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSec As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnLogin As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblLoggedInAs As System.Web.UI.WebControls.Label
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents txtdocumentation_no As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtapplication_no As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtapplication_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtapplication_class As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtmax_users As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsla_coretime As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsla_responsetime As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsla_rto As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtproduction_start_date As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtbp_contact_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtbp_contact_email As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtit_support_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtit_support_email As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddwnlsla_review_frequency As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtsla_last_reviewed_date As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtpri_lang_text As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsec_lang_text As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtpri_url As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtsec_url As System.Web.UI.WebControls.TextBox


    Public application_no As String = "0000000026"
    Public dadashboard As OleDb.OleDbDataAdapter
    Public dsdashboard As DataSet
    Public rdash As DataRow
    Public dasvc_system_documentation As OleDb.OleDbDataAdapter
    Public dssvc_system_documentation As DataSet
    Public r As DataRow
    ''' <summary>
    ''' The connection, command, connection-string and SQL fields are not what the data methods use:
    ''' InitView, InitUpdate, ModifyPersonalization and the three click handlers each declare locals
    ''' with these same names, which shadow the fields inside those methods.
    ''' </summary>
    Public objConnection As New OleDb.OleDbConnection(strConnection)
    Public objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
    Public rr As DataRow
    Public daPersonalization As OleDb.OleDbDataAdapter
    Public dsPersonalization As DataSet
    Public rp As DataRow
    ''' <summary>
    ''' These five colour values are filled by ModifyPersonalization on every request. They stay as
    ''' empty strings if personalization_master has no rows or its query fails.
    ''' </summary>
    Public background As String = ""
    Public font As String = ""
    Public line As String = ""
    Public hf_background As String = ""
    Public hf_font As String = ""

    Public savePath As String = ""
    Public fileName As String = ""

    Public strConnection As String = ""
    Public strSQL As String = ""


    ''' <summary>
    ''' Despite its name, this handler is wired to MyBase.Init, so it runs during the Init phase of
    ''' every request, postbacks included. Headers, the greeting and personalization are refreshed
    ''' each time. Mode handling happens only on the first GET.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        Response.Expires = 0
        Response.Cache.SetNoStore()
        Response.AppendHeader("Pragma", "no-cache")
        lblLoggedInAs.Text = "Welcome " & User.Identity.Name

        ' Licence checking and personalization run before the mode dispatch, so the colour fields
        ' are already set when any Init routine or click handler runs.
        Call VerifyLicense()
        Call ModifyPersonalization()

        ' Fields are loaded only on the first request. On a postback the controls keep the user's
        ' edits from view state, and the click handlers read those edits rather than freshly
        ' loaded values.
        If Not IsPostBack Then

            ' The mode tests are independent Ifs. A missing or unknown mode runs none of the Init
            ' routines, which leaves the buttons and fields as the markup declares them.
            If Request.QueryString("mode") = "add" Then
                Call InitAdd()
            End If

            If Request.QueryString("mode") = "update" Then
                Call InitUpdate()
            End If

            ' View and delete share one loader. InitView itself decides whether the Delete button
            ' is enabled.
            If Request.QueryString("mode") = "view" Or Request.QueryString("mode") = "delete" Then
                Call InitView()
            End If

            Call DropDown()

        End If
    End Sub

    Private Sub DropDown()

    End Sub

    ''' <summary>
    ''' Loads the record named by the documentation_no query value, locks every input, and copies
    ''' the row into the form. If the Fill fails, the method returns before the read-only flags are
    ''' set, so in that case the inputs stay editable.
    ''' </summary>
    Private Sub InitView()

        btnAdd.Enabled = False
        btnUpdate.Enabled = False
        If Request.QueryString("mode") = "delete" Then
            btnDelete.Enabled = True
        Else
            btnDelete.Enabled = False
        End If

        Dim builder As OleDbCommandBuilder
        Dim objConnection As OleDb.OleDbConnection
        Dim strConnection As String
        Dim strSQL As String
        strConnection = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        objConnection = New OleDb.OleDbConnection(strConnection)
        strSQL = "SELECT * FROM svc_system_documentation WHERE documentation_no = ?"
        dasvc_system_documentation = New OleDb.OleDbDataAdapter(strSQL, objConnection)
        ' OleDb parameters are bound by position to the ? placeholders, so the "@documentation_no"
        ' name is only a label. The query-string text is passed as the value.
        dasvc_system_documentation.SelectCommand.Parameters.AddWithValue("@documentation_no", Request.QueryString("documentation_no"))
        builder = New OleDbCommandBuilder(dasvc_system_documentation)

        dssvc_system_documentation = New DataSet
        Try
            ' Fill opens the closed connection itself and closes it again afterwards, which is why
            ' no explicit Open or Close appears here.
            dasvc_system_documentation.Fill(dssvc_system_documentation, "dtsvc_system_documentation")
        Catch ex As Exception
            Dim strError As String
            Dim strScript As String = ""
            strError = ""
            ' JavaScriptStringEncode escapes quotes, backslashes and control characters, so the
            ' exception text can sit inside the single-quoted alert literal without ending it.
            strError = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)
            strScript = "<script language=JavaScript>"
            strScript += "alert('" & strError & "');"
            strScript += "<" & "/Script>"
            ' Every error path in this page registers under the same "alert" key, and only the
            ' first registration in a request is kept. If ModifyPersonalization has already
            ' reported an error on this request, this one is not shown.
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", strScript)
            End If
            ' Leaving here skips both the read-only flags and the copy into the controls.
            Exit Sub
        Finally

        End Try

        txtdocumentation_no.ReadOnly = True
        txtapplication_no.ReadOnly = True
        txtapplication_name.ReadOnly = True
        txtapplication_class.ReadOnly = True
        txtmax_users.ReadOnly = True
        txtsla_coretime.ReadOnly = True
        txtsla_responsetime.ReadOnly = True
        txtsla_rto.ReadOnly = True
        txtproduction_start_date.ReadOnly = True
        txtbp_contact_name.ReadOnly = True
        txtbp_contact_email.ReadOnly = True
        txtit_support_name.ReadOnly = True
        txtit_support_email.ReadOnly = True
        ddwnlsla_review_frequency.Enabled = False
        txtsla_last_reviewed_date.ReadOnly = True
        txtpri_lang_text.ReadOnly = True
        txtsec_lang_text.ReadOnly = True
        txtpri_url.ReadOnly = True
        txtsec_url.ReadOnly = True

        ' The filter is on documentation_no, so usually at most one row comes back. With zero rows
        ' the text boxes keep their markup values. With several rows, the last one's values
        ' remain.
        For Each r In dssvc_system_documentation.Tables("dtsvc_system_documentation").Rows
            ' The value is converted to Decimal and then formatted with "N0", which gives group
            ' separators and no decimals. For example, 1234 shows as "1,234" under a culture that
            ' uses a comma separator. A DBNull here makes CType throw, outside the Try.
            txtdocumentation_no.Text = CType(r("documentation_no"), Decimal).ToString("N0")
            ' DBNull.ToString yields an empty string, so null text columns display as blank. Trim
            ' strips padding from fixed-width values.
            txtapplication_no.Text = Trim(r("application_no").ToString())
            txtapplication_name.Text = Trim(r("application_name").ToString())
            txtapplication_class.Text = Trim(r("application_class").ToString())
            txtmax_users.Text = CType(r("max_users"), Decimal).ToString("N0")
            txtsla_coretime.Text = Trim(r("sla_coretime").ToString())
            txtsla_responsetime.Text = Trim(r("sla_responsetime").ToString())
            txtsla_rto.Text = Trim(r("sla_rto").ToString())
            txtproduction_start_date.Text = Trim(r("production_start_date").ToString())
            txtbp_contact_name.Text = Trim(r("bp_contact_name").ToString())
            txtbp_contact_email.Text = Trim(r("bp_contact_email").ToString())
            txtit_support_name.Text = Trim(r("it_support_name").ToString())
            txtit_support_email.Text = Trim(r("it_support_email").ToString())
            ' If the drop-down already has items and none has this value, setting SelectedValue
            ' throws ArgumentOutOfRangeException.
            ddwnlsla_review_frequency.SelectedValue = Trim(r("sla_review_frequency").ToString())
            txtsla_last_reviewed_date.Text = Trim(r("sla_last_reviewed_date").ToString())
            txtpri_lang_text.Text = Trim(r("pri_lang_text").ToString())
            txtsec_lang_text.Text = Trim(r("sec_lang_text").ToString())
            txtpri_url.Text = Trim(r("pri_url").ToString())
            txtsec_url.Text = Trim(r("sec_url").ToString())

        Next

    End Sub

    ''' <summary>
    ''' Uses the same lookup as InitView, but leaves the fields editable so the user can change them
    ''' before btnUpdate_Click saves the values back under the same key.
    ''' </summary>
    Private Sub InitUpdate()

        btnAdd.Enabled = False
        btnUpdate.Enabled = True
        btnDelete.Enabled = False

        Dim builder As OleDbCommandBuilder
        Dim objConnection As OleDb.OleDbConnection
        Dim strConnection As String
        Dim strSQL As String
        strConnection = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        objConnection = New OleDb.OleDbConnection(strConnection)
        strSQL = "SELECT * FROM svc_system_documentation WHERE documentation_no = ?"
        dasvc_system_documentation = New OleDb.OleDbDataAdapter(strSQL, objConnection)
        dasvc_system_documentation.SelectCommand.Parameters.AddWithValue("@documentation_no", Request.QueryString("documentation_no"))
        builder = New OleDbCommandBuilder(dasvc_system_documentation)

        dssvc_system_documentation = New DataSet
        Try
            dasvc_system_documentation.Fill(dssvc_system_documentation, "dtsvc_system_documentation")
        Catch ex As Exception
            Dim strError As String
            Dim strScript As String = ""
            strError = ""
            strError = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)
            strScript = "<script language=JavaScript>"
            strScript += "alert('" & strError & "');"
            strScript += "<" & "/Script>"
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", strScript)
            End If
            Exit Sub
        Finally

        End Try

        For Each r In dssvc_system_documentation.Tables("dtsvc_system_documentation").Rows
            ' Only the key box is locked, and only when a row was found, because btnUpdate_Click
            ' locates the row through the query string rather than this text box.
            txtdocumentation_no.ReadOnly = True
            txtdocumentation_no.Text = CType(r("documentation_no"), Decimal).ToString("N0")
            txtapplication_no.Text = Trim(r("application_no").ToString())
            txtapplication_name.Text = Trim(r("application_name").ToString())
            txtapplication_class.Text = Trim(r("application_class").ToString())
            txtmax_users.Text = CType(r("max_users"), Decimal).ToString("N0")
            txtsla_coretime.Text = Trim(r("sla_coretime").ToString())
            txtsla_responsetime.Text = Trim(r("sla_responsetime").ToString())
            txtsla_rto.Text = Trim(r("sla_rto").ToString())
            txtproduction_start_date.Text = Trim(r("production_start_date").ToString())
            txtbp_contact_name.Text = Trim(r("bp_contact_name").ToString())
            txtbp_contact_email.Text = Trim(r("bp_contact_email").ToString())
            txtit_support_name.Text = Trim(r("it_support_name").ToString())
            txtit_support_email.Text = Trim(r("it_support_email").ToString())
            ddwnlsla_review_frequency.SelectedValue = Trim(r("sla_review_frequency").ToString())
            txtsla_last_reviewed_date.Text = Trim(r("sla_last_reviewed_date").ToString())
            txtpri_lang_text.Text = Trim(r("pri_lang_text").ToString())
            txtsec_lang_text.Text = Trim(r("sec_lang_text").ToString())
            txtpri_url.Text = Trim(r("pri_url").ToString())
            txtsec_url.Text = Trim(r("sec_url").ToString())
        Next

    End Sub

    ''' <summary>
    ''' Prepares a blank form for a new record. max_users starts at "0", and both date boxes start
    ''' at today's date, converted to text in the server's current culture. The drop-down selection
    ''' is not reset here.
    ''' </summary>
    Private Sub InitAdd()

        btnAdd.Enabled = True
        btnUpdate.Enabled = False
        btnDelete.Enabled = False

        'Clicked on Add Button. Clear all the fields and set defaults
        txtdocumentation_no.ReadOnly = True
        txtapplication_no.Text = ""
        txtapplication_name.Text = ""
        txtapplication_class.Text = ""
        txtmax_users.Text = "0"
        txtsla_coretime.Text = ""
        txtsla_responsetime.Text = ""
        txtsla_rto.Text = ""
        txtproduction_start_date.Text = Date.Today.Date
        txtbp_contact_name.Text = ""
        txtbp_contact_email.Text = ""
        txtit_support_name.Text = ""
        txtit_support_email.Text = ""
        txtsla_last_reviewed_date.Text = Date.Today.Date
        txtpri_lang_text.Text = ""
        txtsec_lang_text.Text = ""
        txtpri_url.Text = ""
        txtsec_url.Text = ""

    End Sub

    Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Inserts a new row built from the form values. A select on the table gives the adapter its
    ''' schema, and the command builder derives the INSERT from it. After saving, the method runs
    ''' the follow-up routines, resets the form, and writes a confirmation script.
    ''' </summary>
    Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim jSScript As String
        Dim jEScript As String
        Dim builder As OleDbCommandBuilder
        Dim dsRecord As DataSet
        Dim rw As DataRow
        Dim strConnection As String
        Dim objConnection As OleDb.OleDbConnection
        Dim strSQL As String

        strConnection = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        objConnection = New OleDb.OleDbConnection(strConnection)
        ' The fixed filter only fetches the table's columns so that NewRow has the right shape.
        ' Whether a row with key 1 exists makes no difference, because only the new row is sent by
        ' Update.
        strSQL = "SELECT * FROM svc_system_documentation WHERE documentation_no = 1"
        dasvc_system_documentation = New OleDb.OleDbDataAdapter(strSQL, objConnection)
        ' The builder generates the Insert, Update and Delete commands from this single-table
        ' SELECT the first time Update needs them.
        builder = New OleDbCommandBuilder(dasvc_system_documentation)

        dssvc_system_documentation = New DataSet
        Try
            dasvc_system_documentation.Fill(dssvc_system_documentation, "dtsvc_system_documentation")
        Catch ex As Exception
            Dim strError As String
            Dim strScript As String = ""
            strError = ""
            strError = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)
            strScript = "<script language=JavaScript>"
            strScript += "alert('" & strError & "');"
            strScript += "<" & "/Script>"
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", strScript)
            End If
            Exit Sub
        Finally

        End Try
        dsRecord = New DataSet
        ' This second Fill loads into a table with the default name, reached by index 0. The
        ' previous Fill into dssvc_system_documentation only served to trap connection or query
        ' errors.
        dasvc_system_documentation.Fill(dsRecord)
        rw = dsRecord.Tables(0).NewRow()
        ' documentation_no is never written here, so the new row's key is whatever the database
        ' assigns or defaults for that column.
        rw("application_no") = txtapplication_no.Text
        rw("application_name") = txtapplication_name.Text
        rw("application_class") = txtapplication_class.Text
        ' The text is assigned as is, and the DataRow converts it to the column's type.
        ' Non-numeric input throws here, and nothing catches it.
        rw("max_users") = txtmax_users.Text
        rw("sla_coretime") = txtsla_coretime.Text
        rw("sla_responsetime") = txtsla_responsetime.Text
        rw("sla_rto") = txtsla_rto.Text
        rw("production_start_date") = txtproduction_start_date.Text
        rw("bp_contact_name") = txtbp_contact_name.Text
        rw("bp_contact_email") = txtbp_contact_email.Text
        rw("it_support_name") = txtit_support_name.Text
        rw("it_support_email") = txtit_support_email.Text
        rw("sla_review_frequency") = ddwnlsla_review_frequency.SelectedValue
        rw("sla_last_reviewed_date") = txtsla_last_reviewed_date.Text
        rw("pri_lang_text") = txtpri_lang_text.Text
        rw("sec_lang_text") = txtsec_lang_text.Text
        rw("pri_url") = txtpri_url.Text
        rw("sec_url") = txtsec_url.Text
        dsRecord.Tables(0).Rows.Add(rw)
        ' The new row has RowState Added, so Update runs the generated INSERT for it. Any database
        ' error propagates out of the handler.
        dasvc_system_documentation.Update(dsRecord)

        Call FileUpload()

        Call EmailNotification()
        Call Dashboard()
        ' The form is cleared after a successful save, ready for another entry.
        Call InitAdd()

        'build javascript to display message ..

        jSScript = "<script language=VBScript>"
        ' In VBScript, the 64 passed to msgbox selects the information icon.
        jSScript += "msgbox"
        jSScript += """Data has been successfully added as requested."", 64, ""Operation Successful"""
        jSScript += "<" & "/Script>"
        'build javascript to go back
        jEScript = "<script language=javascript>history.go(-1)"
        jEScript += "<" & "/Script>"

        ' Response.Write during event handling sends these scripts ahead of the page's own
        ' rendered markup.
        Response.Write(jSScript & jEScript)


    End Sub

    ''' <summary>
    ''' Re-reads the record by its query-string key, overwrites its columns with the form values,
    ''' and saves. The builder's UPDATE matches on the values just read, so a change made to that
    ''' row in the moment between the read and the update makes Update throw DBConcurrencyException.
    ''' </summary>
    Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim jSScript As String
        Dim jEScript As String
        Dim builder As OleDbCommandBuilder
        Dim dsRecord As DataSet
        Dim rw As DataRow
        Dim strConnection As String
        Dim objConnection As OleDb.OleDbConnection
        Dim strSQL As String

        strConnection = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        objConnection = New OleDb.OleDbConnection(strConnection)
        strSQL = "SELECT * FROM svc_system_documentation WHERE documentation_no = ?"
        dasvc_system_documentation = New OleDb.OleDbDataAdapter(strSQL, objConnection)
        dasvc_system_documentation.SelectCommand.Parameters.AddWithValue("@documentation_no", Request.QueryString("documentation_no"))
        builder = New OleDbCommandBuilder(dasvc_system_documentation)

        dssvc_system_documentation = New DataSet
        Try
            dasvc_system_documentation.Fill(dssvc_system_documentation, "dtsvc_system_documentation")
        Catch ex As Exception
            Dim strError As String
            Dim strScript As String = ""
            strError = ""
            strError = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)
            strScript = "<script language=JavaScript>"
            strScript += "alert('" & strError & "');"
            strScript += "<" & "/Script>"
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", strScript)
            End If
            Exit Sub
        Finally

        End Try

        dsRecord = New DataSet
        dasvc_system_documentation.Fill(dsRecord)
        Dim dtRecord As DataTable = dsRecord.Tables(0)
        ' Fill does not copy the table's key into the DataTable unless asked to, so the key is
        ' declared here. Rows.Find depends on it.
        dtRecord.PrimaryKey = New DataColumn() {dtRecord.Columns("documentation_no")}

        ' Find converts the query-string text to the key column's type. When no row has that key,
        ' it returns Nothing and the next assignment throws.
        rw = dtRecord.Rows.Find(Request.QueryString("documentation_no"))
        rw("application_no") = txtapplication_no.Text
        rw("application_name") = txtapplication_name.Text
        rw("application_class") = txtapplication_class.Text
        ' CDec parses with the current culture, so the "N0" text written by InitUpdate
        ' round-trips. For example, "1,234" becomes 1234 under a comma-grouping culture.
        rw("max_users") = CDec(txtmax_users.Text)
        rw("sla_coretime") = txtsla_coretime.Text
        rw("sla_responsetime") = txtsla_responsetime.Text
        rw("sla_rto") = txtsla_rto.Text
        rw("production_start_date") = txtproduction_start_date.Text
        rw("bp_contact_name") = txtbp_contact_name.Text
        rw("bp_contact_email") = txtbp_contact_email.Text
        rw("it_support_name") = txtit_support_name.Text
        rw("it_support_email") = txtit_support_email.Text
        rw("sla_review_frequency") = ddwnlsla_review_frequency.SelectedValue
        rw("sla_last_reviewed_date") = txtsla_last_reviewed_date.Text
        rw("pri_lang_text") = txtpri_lang_text.Text
        rw("sec_lang_text") = txtsec_lang_text.Text
        rw("pri_url") = txtpri_url.Text
        rw("sec_url") = txtsec_url.Text

        dasvc_system_documentation.Update(dsRecord)

        Call FileUpload()

        Call EmailNotification()
        Call Dashboard()

        'build javascript to display message ..

        jSScript = "<script language=VBScript>"
        jSScript += "msgbox"
        jSScript += """Data has been successfully updated as requested."", 64, ""Operation Successful"""
        jSScript += "<" & "/Script>"

        'build javascript to go back
        jEScript = "<script language=javascript>history.go(-2)"
        jEScript += "<" & "/Script>"

        Response.Write(jSScript & jEScript)

    End Sub

    ''' <summary>
    ''' Looks up the record the same way as btnUpdate_Click, marks it Deleted, and lets the
    ''' builder's DELETE remove it. Unlike add and update, this handler does not call FileUpload.
    ''' </summary>
    Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim jSScript As String
        Dim jEScript As String
        Dim builder As OleDbCommandBuilder
        Dim dsRecord As DataSet
        Dim rw As DataRow
        Dim strConnection As String
        Dim objConnection As OleDb.OleDbConnection
        Dim strSQL As String

        strConnection = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        objConnection = New OleDb.OleDbConnection(strConnection)
        strSQL = "SELECT * FROM svc_system_documentation WHERE documentation_no = ?"
        dasvc_system_documentation = New OleDb.OleDbDataAdapter(strSQL, objConnection)
        dasvc_system_documentation.SelectCommand.Parameters.AddWithValue("@documentation_no", Request.QueryString("documentation_no"))
        builder = New OleDbCommandBuilder(dasvc_system_documentation)
        dssvc_system_documentation = New DataSet
        Try
            dasvc_system_documentation.Fill(dssvc_system_documentation, "dtsvc_system_documentation")
        Catch ex As Exception
            Dim strError As String
            Dim strScript As String = ""
            strError = ""
            strError = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)
            strScript = "<script language=JavaScript>"
            strScript += "alert('" & strError & "');"
            strScript += "<" & "/Script>"
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", strScript)
            End If
            Exit Sub
        Finally

        End Try

        dsRecord = New DataSet
        dasvc_system_documentation.Fill(dsRecord)
        Dim dtRecord As DataTable = dsRecord.Tables(0)
        dtRecord.PrimaryKey = New DataColumn() {dtRecord.Columns("documentation_no")}

        rw = dtRecord.Rows.Find(Request.QueryString("documentation_no"))
        ' Delete only marks the row. Nothing changes in the database until Update runs the DELETE
        ' for it.
        rw.Delete()

        dasvc_system_documentation.Update(dsRecord)

        Call EmailNotification()
        Call Dashboard()

        'build javascript to display message ..

        jSScript = "<script language=VBScript>"
        jSScript += "msgbox"
        jSScript += """Data has been successfully deleted as requested."", 64, ""Operation Successful"""
        jSScript += "<" & "/Script>"
        'build javascript to go back
        jEScript = "<script language=javascript>history.go(-2)"
        jEScript += "<" & "/Script>"

        Response.Write(jSScript & jEScript)

    End Sub

    Public Sub FileUpload()

    End Sub

    Public Sub btnSec_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        ' Only the mode is passed on to the other-language page. The documentation_no query value
        ' is not included in the redirect.
        Response.Redirect("DataOperations_sec.aspx?lang=sec&mode=" & Request.QueryString("mode"))

    End Sub

    Public Sub btnPri_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Response.Redirect("DataOperations_pri.aspx?lang=pri&mode=" & Request.QueryString("mode"))

    End Sub

    Public Sub btnLogout_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Logout secure page
        System.Web.Security.FormsAuthentication.SignOut()
        Response.Redirect("login.aspx")
    End Sub

    Private Sub EmailNotification()

    End Sub

    Private Sub Dashboard()

    End Sub

    Private Sub VerifyLicense()

    End Sub

    ''' <summary>
    ''' Reads every row of personalization_master into the five public colour fields. Each row
    ''' overwrites the previous one, so the last row's values win.
    ''' </summary>
    Private Sub ModifyPersonalization()
        Dim strConnection As String = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        Dim strSQL As String = "SELECT * FROM personalization_master"
        Dim objConnection As New OleDb.OleDbConnection(strConnection)
        Dim builder As OleDbCommandBuilder
        daPersonalization = New OleDb.OleDbDataAdapter(strSQL, objConnection)
        builder = New OleDbCommandBuilder(daPersonalization)

        Try
            dsPersonalization = New DataSet

            daPersonalization.Fill(dsPersonalization, "dtPersonalization")
            ' rp is the class-level field, so after the loop it still refers to the last row read.
            For Each rp In dsPersonalization.Tables("dtPersonalization").Rows

                ' With late binding, a DBNull column here throws a cast exception. The Catch then
                ' shows an alert, and any colour fields assigned earlier in that row keep their
                ' new values.
                background = (rp("background"))
                font = (rp("font_color"))
                line = (rp("line_color"))
                hf_background = (rp("header_footer_color"))
                hf_font = (rp("header_footer_font_color"))

            Next
        Catch ex As Exception
            Dim strError As String
            Dim strScript As String = ""
            strError = ""
            strError = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)
            strScript = "<script language=JavaScript>"
            strScript += "alert('" & strError & "');"
            strScript += "<" & "/Script>"
            If Not (IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", strScript)
            End If
        Finally

        End Try
    End Sub

End Class
