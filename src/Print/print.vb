Imports System.Data.OleDb
Imports System.IO

Public Class Print

    Inherits System.Web.UI.Page

    Protected WithEvents btnPri As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSec As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnLogin As System.Web.UI.WebControls.ImageButton
    Protected WithEvents gvsvc_system_documentation As System.Web.UI.WebControls.GridView
    Protected WithEvents dssvc_system_documentation As System.Web.UI.WebControls.AccessDataSource

    Public application_no As String = "0000000026"

    Public daHeader As OleDbDataAdapter
    Public daPersonalization As OleDbDataAdapter
    Public dsHeader As DataSet
    Public r As DataRow
    Public dsPersonalization As DataSet
    Public rp As DataRow
    Public iniField As Decimal
    Public sw As StreamWriter
    Public background As String = ""
    Public font As String = ""
    Public line As String = ""
    Public hf_background As String = ""
    Public hf_font As String = ""

    ''' <summary>
    ''' Runs on the page's Init event despite its name, so the personalization colours and the
    ''' filtered data set exist before Load and before any control reads them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Dim criteria1, connectionStr1 As String
        Dim connection1 As OleDbConnection
        Dim cb1 As OleDbCommandBuilder
        ' Open Database Connection
        Dim sqlSelect As String = ""

        ' Runs before the filter is built; if both this call and the fill below fail, only this
        ' call's alert reaches the browser, because the fill's alert uses the same "alert" key.
        ModifyPersonalization()

        ' Each recognised query-string key that is present and non-empty adds one equality test on
        ' the column of the same name; absent keys impose no filter, so an empty query string
        ' selects every row.
        If Request.QueryString("documentation_no") <> "" Then
            iniField = iniField + 1
            ' This key is checked first, so iniField is always 1 here and the clause can start
            ' with WHERE without testing it; single quotes are doubled, so O'Neil becomes
            ' 'O''Neil'.
            sqlSelect += "WHERE documentation_no = '" & Replace(Request.QueryString("documentation_no"), "'", "''") & "'"
        End If
        If Request.QueryString("application_no") <> "" Then
            iniField = iniField + 1
            ' iniField counts the filters appended so far. For ?application_no=26&sla_rto=4 the
            ' first match makes it 1 and appends " WHERE application_no = '26'", and the second
            ' makes it 2 and appends " And sla_rto = '4'".
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "application_no = '" & Replace(Request.QueryString("application_no"), "'", "''") & "'"
        End If
        If Request.QueryString("application_class") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "application_class = '" & Replace(Request.QueryString("application_class"), "'", "''") & "'"
        End If
        If Request.QueryString("sla_coretime") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sla_coretime = '" & Replace(Request.QueryString("sla_coretime"), "'", "''") & "'"
        End If
        If Request.QueryString("sla_responsetime") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sla_responsetime = '" & Replace(Request.QueryString("sla_responsetime"), "'", "''") & "'"
        End If
        If Request.QueryString("sla_rto") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sla_rto = '" & Replace(Request.QueryString("sla_rto"), "'", "''") & "'"
        End If
        ' Date columns are compared as quoted strings exactly as they arrive in the query string,
        ' with no parsing or reformatting.
        If Request.QueryString("production_start_date") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "production_start_date = '" & Replace(Request.QueryString("production_start_date"), "'", "''") & "'"
        End If
        If Request.QueryString("bp_contact_name") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "bp_contact_name = '" & Replace(Request.QueryString("bp_contact_name"), "'", "''") & "'"
        End If
        If Request.QueryString("it_support_name") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "it_support_name = '" & Replace(Request.QueryString("it_support_name"), "'", "''") & "'"
        End If
        If Request.QueryString("sla_review_frequency") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sla_review_frequency = '" & Replace(Request.QueryString("sla_review_frequency"), "'", "''") & "'"
        End If
        If Request.QueryString("sla_last_reviewed_date") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sla_last_reviewed_date = '" & Replace(Request.QueryString("sla_last_reviewed_date"), "'", "''") & "'"
        End If
        If Request.QueryString("pri_lang_text") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "pri_lang_text = '" & Replace(Request.QueryString("pri_lang_text"), "'", "''") & "'"
        End If
        If Request.QueryString("sec_lang_text") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sec_lang_text = '" & Replace(Request.QueryString("sec_lang_text"), "'", "''") & "'"
        End If
        If Request.QueryString("pri_url") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "pri_url = '" & Replace(Request.QueryString("pri_url"), "'", "''") & "'"
        End If
        If Request.QueryString("sec_url") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                sqlSelect += " And "
            Else
                sqlSelect += " WHERE "
            End If
            sqlSelect = sqlSelect & "sec_url = '" & Replace(Request.QueryString("sec_url"), "'", "''") & "'"
        End If

        ' The trailing space after the table name keeps the filter text from running into it,
        ' which matters because the documentation_no clause has no leading space.
        dssvc_system_documentation.SelectCommand = "SELECT documentation_no, application_no, application_class, sla_coretime, sla_responsetime, sla_rto, production_start_date, bp_contact_name, it_support_name, sla_review_frequency, sla_last_reviewed_date, pri_lang_text, sec_lang_text, pri_url, sec_url " _
                                 & "FROM svc_system_documentation " & sqlSelect

        'Open the connection and configure data adapter & command builder
        connectionStr1 = dssvc_system_documentation.ConnectionString
        connection1 = New OleDbConnection(connectionStr1)

        ' The adapter reuses the data source's exact select text and connection string, so
        ' dsHeader and the data source always hold the same filtered query.
        criteria1 = dssvc_system_documentation.SelectCommand
        daHeader = New OleDbDataAdapter(criteria1, connection1)
        cb1 = New OleDbCommandBuilder(daHeader)

        'Fill a DataSet with data from our Adapter
        dsHeader = New DataSet

        ' Fill opens and closes the connection itself; on failure dsHeader stays an empty DataSet
        ' without the "dtHeader" table, so later code must not assume the table exists.
        Try
            'Fill a DataSet with data from our Adapter
            daHeader.Fill(dsHeader, "dtHeader")

        Catch ex As Exception
            'Handle SQL exceptions
            Dim alert As String = ""
            Dim msg As String = ""

            ' The database message is escaped before going into the quoted JavaScript literal
            ' below, so quotes or line breaks in it cannot end the string.
            msg = JsStringEncode(ex.Message)

            alert = "<script language=JavaScript>"
            alert &= "alert('" & msg & "');"
            alert &= "</"
            alert &= "Script>"

            'register alert
            If Not IsClientScriptBlockRegistered("alert") Then
                ' Registration is keyed on "alert", so at most one error alert is written per
                ' request.
                RegisterClientScriptBlock("alert", alert)
            End If

        Finally

        End Try

    End Sub

    Private Function JsStringEncode(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = " "c OrElse c = "."c OrElse c = ","c Then
                sb.Append(c)
            Else
                ' Each UTF-16 code unit is escaped separately, so a surrogate pair becomes two
                ' escapes, which JavaScript joins back into one character.
                sb.Append("\u" & Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Redirects without passing on the current query string, so the target page receives none of
    ''' the filters applied here.
    ''' </summary>
    Public Sub btnSec_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Response.Redirect("Print_sec.aspx")
    End Sub

    Public Sub btnPri_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Response.Redirect("Print_pri.aspx")
    End Sub

    ''' <summary>
    ''' Loads the colour scheme into the public string fields that the page reads; if it fails, the
    ''' fields keep whatever values they had, either their empty defaults or values set before the
    ''' error.
    ''' </summary>
    Private Sub ModifyPersonalization()

        Dim criteriaPers, connectionStrPers As String
        Dim connectionPers As OleDbConnection
        Dim cbpPers As OleDbCommandBuilder

        connectionStrPers = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"
        criteriaPers = "SELECT * FROM personalization_master"
        'Open the connection and configure data adapter & command builder
        connectionPers = New OleDbConnection(connectionStrPers)

        ' Unlike the documentation query, this connection string is fixed in code rather than
        ' taken from the data source control.
        daPersonalization = New OleDbDataAdapter(criteriaPers, connectionPers)
        cbpPers = New OleDbCommandBuilder(daPersonalization)

        Try
            'Fill a DataSet with data from our Adapter
            dsPersonalization = New DataSet
            daPersonalization.Fill(dsPersonalization, "dtPersonalization")
            ' Every row overwrites the five colour fields, so the last row returned wins; with no
            ' rows, all five keep their empty defaults.
            For Each rp In dsPersonalization.Tables("dtPersonalization").Rows
                ' A DBNull in any of these columns cannot convert to String, so it throws. The
                ' catch below handles it, and the fields read earlier in that row are already
                ' overwritten.
                background = rp("background")
                font = rp("font_color")
                line = rp("line_color")
                hf_background = rp("header_footer_color")
                hf_font = rp("header_footer_font_color")
            Next

        Catch ex As Exception
            'Handle SQL exceptions
            Dim alert As String = ""
            Dim msg As String = ""

            ' Uses the same escaping and alert key as the documentation fill, so this error takes
            ' precedence because it runs first.
            msg = JsStringEncode(ex.Message)

            alert = "<script language=JavaScript>"
            alert &= "alert('" & msg & "');"
            alert &= "</"
            alert &= "Script>"

            'register alert
            If Not IsClientScriptBlockRegistered("alert") Then
                RegisterClientScriptBlock("alert", alert)
            End If

        Finally
        End Try
    End Sub

End Class
