Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.UI
Imports System.Text
Imports System.Security.Cryptography
Imports System.Data.OleDb

''' <summary>
''' Code-behind for the login page; personalization colours are loaded during page initialization,
''' and the login click checks the password hash and writes one access-log row per attempt.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents btnPri As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSec As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnLogin As System.Web.UI.WebControls.Button

    Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents PersistCookie As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblErrorMessage As System.Web.UI.WebControls.Label

   Public application_no As String = "535"
   Public objConnection As System.Data.OleDb.OleDbConnection
   Public daUsers As System.Data.OleDb.OleDbDataAdapter
   Public daPersonalization As System.Data.OleDb.OleDbDataAdapter
   Public dsUsers As System.Data.DataSet
   Public r As DataRow
   Public dsPersonalization As System.Data.DataSet
   Public rp As DataRow

   ''' <summary>
   ''' These five colour strings are overwritten by ModifyPersonalization on every request, and keep
   ''' "" if the personalization query fails before assigning them.
   ''' </summary>
   Public background As String = ""
   Public font As String = ""
   Public line As String = ""
   Public hf_background As String = ""
   Public hf_font As String = ""
   ''' <summary>
   ''' Holds "Y" or "N" once btnLogin_Click has run; AccessLog stores it in login_successful_flag.
   ''' </summary>
   Public Successful As String = ""

   ''' <summary>
   ''' These three fields hold the intermediate stages of hashing the entered password: the text,
   ''' its UTF-8 bytes and the 16-byte MD5 digest.
   ''' </summary>
   Public sSourceData As String = ""
   Public tmpSource() As Byte
   Public tmpHash() As Byte

   ''' <summary>
   ''' Handles Init rather than Load, so the personalization values are loaded before postback
   ''' events such as the login click are raised.
   ''' </summary>
   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

      ModifyPersonalization()

   End Sub

   Public Sub btnSec_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
   End Sub

   Public Sub btnPri_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
   End Sub

   Public Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim cbUsers As OleDbCommandBuilder
      Dim strUsers As String
      Dim cnUsers As OleDbConnection

      Dim strConnectionUsers As String = "Provider=Microsoft.Jet.OleDb.4.0; " &
                                         "Data Source=C:\tellador\cyvelix.mdb;"

      strUsers = "SELECT * FROM svc_users_and_roles " &
                 "WHERE username=?"

      Dim sBuilder As New StringBuilder()
      Dim i As Integer

      cnUsers = New OleDbConnection(strConnectionUsers)
      daUsers = New OleDbDataAdapter(strUsers, cnUsers)
      ' OleDb matches parameters by position, not by name, so this single value fills the one ? in
      ' the query.
      daUsers.SelectCommand.Parameters.AddWithValue("?", txtUserName.Text)
      cbUsers = New OleDbCommandBuilder(daUsers)

      dsUsers = New DataSet()
      ' Each row whose username equals the typed name goes into dtUsers; zero rows means the name
      ' is unknown.
      daUsers.Fill(dsUsers, "dtUsers")

      sSourceData = txtPassword.Text ' Get the password into a byte array.
      tmpSource = Encoding.UTF8.GetBytes(sSourceData) '  Compute the hash.

      Dim Md5 As New Security.Cryptography.MD5CryptoServiceProvider
      tmpHash = Md5.ComputeHash(tmpSource)

      ' The "X2" format gives two uppercase hex digits per byte, so the 16-byte digest becomes 32
      ' characters; for example, byte 10 becomes "0A".
      For i = 0 To tmpHash.Length - 1 '  Loop through each byte of the hashed data and format each one as a hexadecimal string.
         sBuilder.Append(tmpHash(i).ToString("X2"))
      Next

      Dim passwordhash As String = sBuilder.ToString() '  Return the hexadecimal string.

      'If they're using the same password, let them through
      Dim pswd As String
      ' Each matching row sets Successful in turn, so when several rows share a username, the last
      ' row compared decides the flag and the message.
      For Each r In dsUsers.Tables("dtUsers").Rows
         pswd = Trim(r("userpassword"))
         ' This is an ordinary case-sensitive string comparison, so the stored userpassword must
         ' hold the uppercase hex form to match.
         If passwordhash = pswd Then
            FormsAuthentication.RedirectFromLoginPage(Me.txtUserName.Text, Me.PersistCookie.Checked)
            Successful = "Y"
         Else
            lblErrorMessage.Text = "Invalid Credentials: Password is incorrect"
            Successful = "N"
         End If
      Next

      ' With no rows the loop above never runs, so this branch is the only place that marks an
      ' unknown username as failed.
      If dsUsers.Tables("dtUsers").Rows.Count = 0 Then
         lblErrorMessage.Text = "Invalid Credentials: Username is incorrect"
         Successful = "N"
      End If

      ' Runs for both outcomes, so failed attempts are logged as well as successful ones.
      AccessLog()

   End Sub

   Private Sub ModifyPersonalization()

      Dim cbPersonalization As OleDbCommandBuilder
      Dim strPersonalization As String
      Dim cnPersonalization As OleDbConnection

      Dim strConnectionPersonalization As String = "Provider=Microsoft.Jet.OleDb.4.0; " &
                                                   "Data Source=C:\tellador\cyvelix.mdb;"

      strPersonalization = "SELECT * FROM personalization_master"

      cnPersonalization = New OleDbConnection(strConnectionPersonalization)
      daPersonalization = New OleDbDataAdapter(strPersonalization, cnPersonalization)
      cbPersonalization = New OleDbCommandBuilder(daPersonalization)

      Try
         dsPersonalization = New DataSet()
         daPersonalization.Fill(dsPersonalization, "dtPersonalization")

         ' Every row overwrites the same fields, so only the last row's colours remain; a DBNull
         ' column value cannot convert to String and lands in the Catch.
         For Each rp In dsPersonalization.Tables("dtPersonalization").Rows

            background = rp("background") 'background
            font = rp("font_color") 'font color
            line = rp("line_color") 'line color
            hf_background = rp("header_footer_color") 'header footer color
            hf_font = rp("header_footer_font_color") 'header footer font

         Next

      Catch ex As Exception
         Dim strErrorMessage As String = ""
         Dim strErrorLine As String = ""

         ' Escaping the quotes and backslashes keeps the message valid inside the single-quoted
         ' alert literal below.
         strErrorMessage = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)

         strErrorLine = "<script language=JavaScript>"
         strErrorLine += "alert('" & strErrorMessage & "');"
         strErrorLine += "<" + "/Script>"
         ' The shared "alert" key means only the first error registered during a request produces
         ' a popup, even if AccessLog fails as well.
         If Not IsClientScriptBlockRegistered("alert") Then
            RegisterClientScriptBlock("alert", strErrorLine)
         End If
      Finally
      End Try

   End Sub

   Private Sub AccessLog()

      Dim cbAccessLog As OleDbCommandBuilder
      Dim daAccessLog As OleDbDataAdapter
      Dim dsAccessLog As DataSet
      Dim cnAccessLog As OleDbConnection
      Dim strAccessLog As String
      Dim strConnectionAccessLog As String = "Provider=Microsoft.Jet.OleDb.4.0; " &
                                             "Data Source=C:\tellador\cyvelix.mdb;"

      cnAccessLog = New OleDbConnection(strConnectionAccessLog)
      ' The filter on log_no only supplies the table's columns, so the builder can derive an
      ' INSERT command; the fetched rows are not edited.
      strAccessLog = "SELECT * FROM svc_access_logs WHERE log_no = 1"

      daAccessLog = New OleDbDataAdapter(strAccessLog, cnAccessLog)

      cbAccessLog = New OleDbCommandBuilder(daAccessLog)

      Try

         dsAccessLog = New DataSet()
         daAccessLog.Fill(dsAccessLog, "dtAccessLog")

         Dim dsNewAccessLog As New DataSet()
         ' Filling without a table name creates the default "Table", which is the table that
         ' Update(DataSet) writes back.
         daAccessLog.Fill(dsNewAccessLog)

         Dim rowAccessLog As DataRow = dsNewAccessLog.Tables(0).NewRow()

         rowAccessLog("hostname") = Request.UserHostName
         rowAccessLog("ip") = Request.UserHostAddress
         rowAccessLog("login_date_time") = DateTime.Now
         rowAccessLog("login_username") = txtUserName.Text
         rowAccessLog("login_successful_flag") = Successful
         dsNewAccessLog.Tables(0).Rows.Add(rowAccessLog)
         ' Only the row added above has the Added state, so this sends a single INSERT to
         ' svc_access_logs.
         daAccessLog.Update(dsNewAccessLog)

      Catch ex As Exception
         Dim strErrorMessage As String = ""
         Dim strErrorLine As String = ""

         strErrorMessage = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message)

         strErrorLine = "<script language=JavaScript>"
         strErrorLine += "alert('" & strErrorMessage & "');"
         strErrorLine += "<" + "/Script>"
         If Not IsClientScriptBlockRegistered("alert") Then
            RegisterClientScriptBlock("alert", strErrorLine)
         End If
      Finally

      End Try

   End Sub

End Class
