' Lists and exports rows of the svc_system_documentation table, filtered by the page's query
' string. On Init the page reads display colors from a personalization table. It then turns each
' non-empty query-string value among fifteen column names into an equality condition, sets that
' statement on the AccessDataSource, and fills dsHeader with the same query. The CSV and XML
' handlers write dsHeader's rows to a temporary file and stream it as a download. The print button
' opens a print page with the same filters, and other buttons redirect to add, logout or
' language-specific result pages. ScriptString, CsvField and XmlField escape values for JavaScript
' literals, CSV fields and XML text.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.IO

''' <summary>
''' Code-behind page; the data set built during Init is what the button handlers of the same request
''' export.
''' </summary>
Public Class SearchResults
    Inherits System.Web.UI.Page
    Public application_no As String = "0000000026"

    ''' <summary>
    ''' Adapter and data set filled in Page_Load with the filtered query; both exports read the
    ''' table named dtHeader from dsHeader.
    ''' </summary>
    Public daHeader As OleDbDataAdapter
    Public daPersonalization As OleDbDataAdapter
    Public dsHeader As DataSet
    ''' <summary>
    ''' Shared loop variable: both export handlers iterate dsHeader rows through this one field.
    ''' </summary>
    Public r As DataRow
    Public dsPersonalization As DataSet
    Public rp As DataRow
    ''' <summary>
    ''' Print page address with the current filters, built by btnPrint_Click and passed to
    ''' window.open.
    ''' </summary>
    Public previewurl As String = ""
    ''' <summary>
    ''' Writer for the current export's temporary file; each export assigns and closes it within its
    ''' own handler.
    ''' </summary>
    Public sw As StreamWriter
    ''' <summary>
    ''' Count of filters added so far. The first added condition gets WHERE and each later one gets
    ''' And. A page instance serves one request, so the count starts at 0 each time.
    ''' </summary>
    Public iniField As Decimal = 0
    ''' <summary>
    ''' The five color fields start empty and stay empty when the personalization query returns no
    ''' row or fails.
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
    Protected WithEvents btnCSV As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnXML As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Data source whose SelectCommand Page_Load overwrites with the filtered statement.
    ''' </summary>
    Protected WithEvents gvsvc_system_documentation As System.Web.UI.WebControls.GridView
    Protected WithEvents dssvc_system_documentation As System.Web.UI.WebControls.AccessDataSource

    ''' <summary>
    ''' Handles the Init event, so the query and data set exist before any button click handler runs
    ''' on a postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        VerifyLicense()

        ' Runs before the main query. If it fails, its alert takes the "alert" key first, and a
        ' later fill error cannot register its own alert.
        ModifyPersonalization()

        lblLoggedInAs.Text = "Welcome " + User.Identity.Name

        Dim strSQL As String
        strSQL = ""


        ' In Visual Basic a missing parameter is Nothing, which compares equal to "", so absent
        ' and empty parameters both add no condition. This block is always first when present, so
        ' it writes WHERE with no count check.
        If Request.QueryString("documentation_no") <> "" Then
            iniField = iniField + 1
            ' Single quotes are doubled so the value stays inside the SQL literal: O'Brien becomes
            ' 'O''Brien'.
            strSQL = strSQL & "WHERE documentation_no = '" & Replace(Request.QueryString("documentation_no"), "'", "''") & "'"
        End If


        If Request.QueryString("application_no") <> "" Then
            iniField = iniField + 1
            ' The count is checked after the increment. A value of 1 means no earlier condition,
            ' so the clause opens with WHERE. Example: only sla_rto and pri_url given gives "
            ' WHERE sla_rto = 'x' And pri_url = 'y'".
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "application_no = '" & Replace(Request.QueryString("application_no"), "'", "''") & "'"
        End If


        If Request.QueryString("application_class") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "application_class = '" & Replace(Request.QueryString("application_class"), "'", "''") & "'"
        End If


        If Request.QueryString("sla_coretime") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sla_coretime = '" & Replace(Request.QueryString("sla_coretime"), "'", "''") & "'"
        End If


        If Request.QueryString("sla_responsetime") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sla_responsetime = '" & Replace(Request.QueryString("sla_responsetime"), "'", "''") & "'"
        End If


        If Request.QueryString("sla_rto") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sla_rto = '" & Replace(Request.QueryString("sla_rto"), "'", "''") & "'"
        End If


        If Request.QueryString("production_start_date") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "production_start_date = '" & Replace(Request.QueryString("production_start_date"), "'", "''") & "'"
        End If


        If Request.QueryString("bp_contact_name") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "bp_contact_name = '" & Replace(Request.QueryString("bp_contact_name"), "'", "''") & "'"
        End If


        If Request.QueryString("it_support_name") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "it_support_name = '" & Replace(Request.QueryString("it_support_name"), "'", "''") & "'"
        End If


        If Request.QueryString("sla_review_frequency") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sla_review_frequency = '" & Replace(Request.QueryString("sla_review_frequency"), "'", "''") & "'"
        End If


        If Request.QueryString("sla_last_reviewed_date") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sla_last_reviewed_date = '" & Replace(Request.QueryString("sla_last_reviewed_date"), "'", "''") & "'"
        End If


        If Request.QueryString("pri_lang_text") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "pri_lang_text = '" & Replace(Request.QueryString("pri_lang_text"), "'", "''") & "'"
        End If


        If Request.QueryString("sec_lang_text") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sec_lang_text = '" & Replace(Request.QueryString("sec_lang_text"), "'", "''") & "'"
        End If


        If Request.QueryString("pri_url") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "pri_url = '" & Replace(Request.QueryString("pri_url"), "'", "''") & "'"
        End If


        If Request.QueryString("sec_url") <> "" Then
            iniField = iniField + 1
            If iniField <> 1 Then
                strSQL = strSQL & " And "
            Else
                strSQL = strSQL & " WHERE "
            End If
            strSQL = strSQL & "sec_url = '" & Replace(Request.QueryString("sec_url"), "'", "''") & "'"
        End If

        ' The filter is appended after the table name and a space. With documentation_no=5 and
        ' application_class=B, the text ends "FROM svc_system_documentation WHERE documentation_no
        ' = '5' And application_class = 'B'". With no filters, every row is selected.
        dssvc_system_documentation.SelectCommand = "SELECT documentation_no, application_no, application_class, sla_coretime, sla_responsetime, sla_rto, production_start_date, bp_contact_name, it_support_name, sla_review_frequency, sla_last_reviewed_date, pri_lang_text, sec_lang_text, pri_url, sec_url FROM svc_system_documentation " & strSQL

        Dim strConn As String
        ' The export adapter reuses the data source's connection string and statement, so the
        ' exports see the same rows as the data source's query.
        strConn = Me.dssvc_system_documentation.ConnectionString

        Dim conn As OleDbConnection
        conn = New OleDbConnection(strConn)

        Dim strSelectCmd As String
        strSelectCmd = Me.dssvc_system_documentation.SelectCommand

        daHeader = New OleDbDataAdapter(strSelectCmd, conn)

        Dim builder As OleDbCommandBuilder
        builder = New OleDbCommandBuilder(daHeader)

        dsHeader = New DataSet
        Try
            ' Fill opens and closes the connection itself. It creates the table dtHeader that both
            ' export handlers read by name.
            daHeader.Fill(dsHeader, "dtHeader")
        Catch exc As Exception
            Dim msg As String = ""
            Dim strMsg As String = ""
            ' The exception text is escaped before being put inside the single-quoted alert
            ' argument.
            strMsg = ScriptString(exc.Message)
            msg = "<script language=JavaScript>"
            msg += "alert('" + strMsg + "');"
            msg += "</" & "Script>"
            ' Only one block can be registered under the key "alert", so an earlier
            ' personalization error keeps its message and this one is dropped.
            If (Not IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", msg)
            End If
            ' Leaves Init with dsHeader holding no dtHeader table.
            Exit Sub
        Finally

        End Try

    End Sub
    Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' A lang value of exactly "pri" opens the primary add page; any other or missing value opens
    ''' the secondary one.
    ''' </summary>
    Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If Request.QueryString("lang") = "pri" Then
            Response.Redirect("DataOperations_pri.aspx?lang=pri&mode=add")
        Else
            Response.Redirect("DataOperations_sec.aspx?lang=sec&mode=add")
        End If
    End Sub

    Sub btnLogout_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Removes the forms authentication ticket before sending the user to the login page.
        FormsAuthentication.SignOut()
        Response.Redirect("login.aspx")
    End Sub

    ''' <summary>
    ''' Writes the filtered rows as CSV, one header line plus one line per row, and sends the file
    ''' as the attachment SearchResults.csv.
    ''' </summary>
    Sub btnCSV_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        EmailNotification()
        ' Each export writes a temporary file of its own, so exports at the same time share none.
        Dim exportPath As String = Path.GetTempFileName()

        ' GetTempFileName has already created an empty file under a unique name. Deleting it lets
        ' the writer below start a fresh file at that path.
        If File.Exists(exportPath) Then
            File.Delete(exportPath)
        End If

        ' Encoding.Default is the system's ANSI code page, so characters outside it are written as
        ' replacements.
        sw = New StreamWriter(exportPath, True, System.Text.Encoding.Default)
        ' The header lists the fifteen columns in the same order as the values written for each
        ' row.
        sw.WriteLine("documentation_no,application_no,application_class,sla_coretime,sla_responsetime,sla_rto,production_start_date,bp_contact_name,it_support_name,sla_review_frequency,sla_last_reviewed_date,pri_lang_text,sec_lang_text,pri_url,sec_url")
        For Each r In dsHeader.Tables("dtHeader").Rows
            sw.WriteLine(CsvField(r("documentation_no")) & "," & CsvField(r("application_no")) & "," & CsvField(r("application_class")) & "," & CsvField(r("sla_coretime")) & "," & CsvField(r("sla_responsetime")) & "," & CsvField(r("sla_rto")) & "," & CsvField(r("production_start_date")) & "," & CsvField(r("bp_contact_name")) & "," & CsvField(r("it_support_name")) & "," & CsvField(r("sla_review_frequency")) & "," & CsvField(r("sla_last_reviewed_date")) & "," & CsvField(r("pri_lang_text")) & "," & CsvField(r("sec_lang_text")) & "," & CsvField(r("pri_url")) & "," & CsvField(r("sec_url")))
        Next
        ' Closing flushes the writer, so the file length read below is the final byte count.
        sw.Close()
        Dim fileName As String
        fileName = "SearchResults.csv"

        Dim objDownLoadFile As System.IO.FileInfo
        objDownLoadFile = New System.IO.FileInfo(exportPath)

        If objDownLoadFile.Exists Then
            Response.Clear()
            Response.AddHeader("Content-Disposition", "attachment; filename=" & fileName)
            ' Content-Length is the file's size in bytes after encoding, not its character count.
            Response.AddHeader("Content-Length", objDownLoadFile.Length.ToString())
            Response.ContentType = "application/octet-stream"
            ' Read into memory at once, so the temporary file can be deleted before the response ends.
            Response.WriteFile(objDownLoadFile.FullName, True)
            File.Delete(exportPath)
            ' Response.End stops the page at this point, so no page markup is appended after the
            ' file bytes.
            Response.End()
            EmailNotification()
        End If

    End Sub
    ''' <summary>
    ''' Same flow as the CSV export, but each row becomes a Record element inside a root element
    ''' named after the table. The file is sent as SearchResults.xml.
    ''' </summary>
    Sub btnXML_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        EmailNotification()
        Dim exportPath As String = Path.GetTempFileName()
        If File.Exists(exportPath) Then
            File.Delete(exportPath)
        End If

        ' Encoding.UTF8 makes the writer emit a byte-order mark before the declaration.
        sw = New StreamWriter(exportPath, True, System.Text.Encoding.UTF8)
        ' The standard XML declaration, which names no encoding: the file is UTF-8.
        sw.WriteLine("<?xml version=" & ControlChars.Quote & "1.0" & ControlChars.Quote & " standalone=" & ControlChars.Quote & "yes" & ControlChars.Quote & "?>")
        sw.WriteLine("<svc_system_documentation>")

        ' Every column of a row is written as a child element in the same fifteen-column order as
        ' the CSV header, each value trimmed and escaped.
        For Each r In dsHeader.Tables("dtHeader").Rows

            sw.WriteLine("<Record>")

            sw.WriteLine("<documentation_no>" & XmlField(r("documentation_no")) & "</documentation_no>")

            sw.WriteLine("<application_no>" & XmlField(r("application_no")) & "</application_no>")

            sw.WriteLine("<application_class>" & XmlField(r("application_class")) & "</application_class>")

            sw.WriteLine("<sla_coretime>" & XmlField(r("sla_coretime")) & "</sla_coretime>")

            sw.WriteLine("<sla_responsetime>" & XmlField(r("sla_responsetime")) & "</sla_responsetime>")

            sw.WriteLine("<sla_rto>" & XmlField(r("sla_rto")) & "</sla_rto>")

            sw.WriteLine("<production_start_date>" & XmlField(r("production_start_date")) & "</production_start_date>")

            sw.WriteLine("<bp_contact_name>" & XmlField(r("bp_contact_name")) & "</bp_contact_name>")

            sw.WriteLine("<it_support_name>" & XmlField(r("it_support_name")) & "</it_support_name>")

            sw.WriteLine("<sla_review_frequency>" & XmlField(r("sla_review_frequency")) & "</sla_review_frequency>")

            sw.WriteLine("<sla_last_reviewed_date>" & XmlField(r("sla_last_reviewed_date")) & "</sla_last_reviewed_date>")

            sw.WriteLine("<pri_lang_text>" & XmlField(r("pri_lang_text")) & "</pri_lang_text>")

            sw.WriteLine("<sec_lang_text>" & XmlField(r("sec_lang_text")) & "</sec_lang_text>")

            sw.WriteLine("<pri_url>" & XmlField(r("pri_url")) & "</pri_url>")

            sw.WriteLine("<sec_url>" & XmlField(r("sec_url")) & "</sec_url>")

            sw.WriteLine("</Record>")

        Next

        sw.WriteLine("</svc_system_documentation>")
        ' Closed before FileInfo reads the length, so Content-Length covers the whole document.
        sw.Close()
        Dim fileName As String
        fileName = "SearchResults.xml"


        Dim objDownLoadFile As System.IO.FileInfo
        objDownLoadFile = New System.IO.FileInfo(exportPath)

        If objDownLoadFile.Exists Then
            Response.Clear()
            Response.AddHeader("Content-Disposition", "attachment; filename=" & fileName)
            Response.AddHeader("Content-Length", objDownLoadFile.Length.ToString())
            Response.ContentType = "application/octet-stream"
            ' Read into memory at once, so the temporary file can be deleted before the response ends.
            Response.WriteFile(objDownLoadFile.FullName, True)
            File.Delete(exportPath)
            Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Opens a print page in a new window, carrying over all fifteen filters URL-encoded. A lang of
    ''' "pri" picks the primary page; anything else picks the secondary one.
    ''' </summary>
    Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        If Request.QueryString("lang") = "pri" Then
            previewurl = "Print_pri.aspx?documentation_no=" & Server.UrlEncode(Request.QueryString("documentation_no")) & "&application_no=" & Server.UrlEncode(Request.QueryString("application_no")) & "&application_class=" & Server.UrlEncode(Request.QueryString("application_class")) & "&sla_coretime=" & Server.UrlEncode(Request.QueryString("sla_coretime")) & "&sla_responsetime=" & Server.UrlEncode(Request.QueryString("sla_responsetime")) & "&sla_rto=" & Server.UrlEncode(Request.QueryString("sla_rto")) & "&production_start_date=" & Server.UrlEncode(Request.QueryString("production_start_date")) & "&bp_contact_name=" & Server.UrlEncode(Request.QueryString("bp_contact_name")) & "&it_support_name=" & Server.UrlEncode(Request.QueryString("it_support_name")) & "&sla_review_frequency=" & Server.UrlEncode(Request.QueryString("sla_review_frequency")) & "&sla_last_reviewed_date=" & Server.UrlEncode(Request.QueryString("sla_last_reviewed_date")) & "&pri_lang_text=" & Server.UrlEncode(Request.QueryString("pri_lang_text")) & "&sec_lang_text=" & Server.UrlEncode(Request.QueryString("sec_lang_text")) & "&pri_url=" & Server.UrlEncode(Request.QueryString("pri_url")) & "&sec_url=" & Server.UrlEncode(Request.QueryString("sec_url")) & ""
        Else
            previewurl = "Print_sec.aspx?documentation_no=" & Server.UrlEncode(Request.QueryString("documentation_no")) & "&application_no=" & Server.UrlEncode(Request.QueryString("application_no")) & "&application_class=" & Server.UrlEncode(Request.QueryString("application_class")) & "&sla_coretime=" & Server.UrlEncode(Request.QueryString("sla_coretime")) & "&sla_responsetime=" & Server.UrlEncode(Request.QueryString("sla_responsetime")) & "&sla_rto=" & Server.UrlEncode(Request.QueryString("sla_rto")) & "&production_start_date=" & Server.UrlEncode(Request.QueryString("production_start_date")) & "&bp_contact_name=" & Server.UrlEncode(Request.QueryString("bp_contact_name")) & "&it_support_name=" & Server.UrlEncode(Request.QueryString("it_support_name")) & "&sla_review_frequency=" & Server.UrlEncode(Request.QueryString("sla_review_frequency")) & "&sla_last_reviewed_date=" & Server.UrlEncode(Request.QueryString("sla_last_reviewed_date")) & "&pri_lang_text=" & Server.UrlEncode(Request.QueryString("pri_lang_text")) & "&sec_lang_text=" & Server.UrlEncode(Request.QueryString("sec_lang_text")) & "&pri_url=" & Server.UrlEncode(Request.QueryString("pri_url")) & "&sec_url=" & Server.UrlEncode(Request.QueryString("sec_url")) & ""
        End If

        Dim msg As String = ""


        msg = "<script language=javascript>window.open('" + ScriptString(previewurl) + "')"
        msg += "</" & "Script>"
        ' Response.Write during the click handler puts the script ahead of the page's rendered
        ' markup in the response.
        Response.Write(msg)
    End Sub
    ''' <summary>
    ''' Switches to the secondary results page. Only lang is passed, so the current filters are not
    ''' carried over.
    ''' </summary>
    Sub btnSec_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Response.Redirect("SearchResults_sec.aspx?lang=sec")
    End Sub

    Sub btnPri_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Response.Redirect("SearchResults_pri.aspx?lang=pri")
    End Sub

    ''' <summary>
    ''' Reads every row of personalization_master into the five color fields. Because each row
    ''' overwrites them, the last row returned decides the colors.
    ''' </summary>
    Private Sub ModifyPersonalization()
        Dim strConn As String
        strConn = "Provider=Microsoft.Jet.OleDb.4.0; Data Source=C:\tellador\cyvelix.mdb;"

        Dim strSelectCmdPersonalization As String
        strSelectCmdPersonalization = "SELECT * FROM personalization_master"

        Dim connPersonalization As OleDbConnection
        connPersonalization = New OleDbConnection(strConn)

        daPersonalization = New OleDbDataAdapter(strSelectCmdPersonalization, connPersonalization)

        Dim builder As OleDbCommandBuilder
        ' The command builder only attaches to the adapter; this method only reads.
        builder = New OleDbCommandBuilder(daPersonalization)

        Try
            dsPersonalization = New DataSet
            daPersonalization.Fill(dsPersonalization, "dtPersonalization")

            For Each rp In dsPersonalization.Tables("dtPersonalization").Rows

                ' A null column cannot be cast to String. CType then throws, and the catch below
                ' reports it as an alert, leaving the remaining fields as they were.
                background = CType(rp("background"), String)
                font = CType(rp("font_color"), String)
                line = CType(rp("line_color"), String)
                hf_background = CType(rp("header_footer_color"), String)
                hf_font = CType(rp("header_footer_font_color"), String)

            Next

        Catch ex As Exception
            Dim msg As String = ""
            Dim strMsg As String = ""
            strMsg = ScriptString(ex.Message)
            msg = "<script language=JavaScript>"
            msg += "alert('" + strMsg + "');"
            msg += "</" & "Script>"
            If (Not IsClientScriptBlockRegistered("alert")) Then
                RegisterClientScriptBlock("alert", msg)
            End If
            ' On failure the method returns with any colors already read kept and the rest still
            ' empty.
            Exit Sub

        Finally

        End Try

    End Sub
    Private Sub VerifyLicense()

    End Sub

    Private Function ScriptString(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = " "c OrElse c = "."c OrElse c = "_"c Then
                sb.Append(c)
            Else
                sb.Append("\u" & AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ' A value of a CSV row: an empty field for a null, and a quoted one when it holds a comma, a quote or
    ' a line break.
    Private Function CsvField(ByVal value As Object) As String
        ' DBNull.ToString() yields "", which gives the empty field. Trim removes only leading and
        ' trailing spaces, before the quoting check, so quoted fields lose them too.
        Dim text As String = Trim(value.ToString())
        ' Example: a,"b" becomes "a,""b""", with inner quotes doubled and the whole field wrapped
        ' in quotes. A value without these characters is returned as is.
        If text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & text.Replace("""", """""") & """"
        End If
        Return text
    End Function

    ' The text of an XML element: empty for a null, with &, < and > and the quotes escaped.
    Private Function XmlField(ByVal value As Object) As String
        ' Escape runs after Trim, so a null or all-space value becomes an empty element. Dates and
        ' numbers come out in ToString's current-culture form.
        Return System.Security.SecurityElement.Escape(Trim(value.ToString()))
    End Function

    Private Sub EmailNotification()

    End Sub
End Class
