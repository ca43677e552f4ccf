Imports System.Data.SqlClient
Imports Telerik.Web.UI

Partial Class admin_remotesessions_recordedsessions
    Inherits System.Web.UI.Page

    Private Const PageSizeCookie As String = "RecordedSessionsPageSize"

    Private ReadOnly Property ConnectionString As String
        Get
            Return ConfigurationManager.ConnectionStrings("RemoteSupport").ConnectionString
        End Get
    End Property

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Only the first request records where the user came from and restores a saved page size;
        ' postbacks keep the grid state they already have.
        If IsPostBack Then Return
        ' Falls back to this page's own URL when there is no referrer, so ReturnButton_Click
        ' always has an address to redirect to.
        ViewState("PreviousScreen") = If(Request.UrlReferrer, Request.Url).ToString()
        If Request.Cookies(PageSizeCookie) IsNot Nothing Then SetPageSize(Request.Cookies(PageSizeCookie).Value)
    End Sub

    Protected Sub RadGrid1_NeedDataSource(sender As Object, e As EventArgs) Handles RadGrid1.NeedDataSource
        Dim recordings As New DataTable
        ' Loads every recording, newest first; each RadGrid1.Rebind raises this handler again, so
        ' changes made through the row menu show up.
        Call New SqlDataAdapter("SELECT * FROM SessionRecordings ORDER BY StartTime DESC", ConnectionString).Fill(recordings)
        RadGrid1.DataSource = recordings
    End Sub

    Protected Sub RadGrid1_ItemCommand(sender As Object, e As GridCommandEventArgs) Handles RadGrid1.ItemCommand
        ' Queues script that the browser runs after the AJAX response, calling
        ' PlaySessionRecording with the row's command argument.
        If e.CommandName = "PlayRecordedSession" Then RadAjaxManager1.ResponseScripts.Add(String.Format("PlaySessionRecording({0});", e.CommandArgument))
    End Sub

    Protected Sub RadMenu1_ItemClick(sender As Object, e As RadMenuEventArgs)
        ' The menu sits inside a grid row, so its naming container is that row and supplies the
        ' data keys SessionRecordingID and FileName.
        Dim item As GridDataItem = CType(sender, RadMenu).NamingContainer
        Select Case e.Item.Text
            Case "Delete"
                ' The database row is removed first, then the recording file in the mapped
                ' RecordingsFolder.
                Execute("DELETE FROM SessionRecordings WHERE SessionRecordingID = @SessionRecordingID", item.GetDataKeyValue("SessionRecordingID"))
                File.Delete(Path.Combine(Server.MapPath(ConfigurationManager.AppSettings("RecordingsFolder")), item.GetDataKeyValue("FileName")))
            Case "Mark Recording as Complete"
                Execute("UPDATE SessionRecordings SET InProgress = 0 WHERE SessionRecordingID = @SessionRecordingID", item.GetDataKeyValue("SessionRecordingID"))
        End Select
        ' Also runs for menu text matching neither case, which only refreshes the grid.
        RadGrid1.Rebind()
    End Sub

    Private Sub Execute(sql As String, sessionRecordingID As Integer)
        Using connection As New SqlConnection(ConnectionString), command As New SqlCommand(sql, connection)
            command.Parameters.AddWithValue("@SessionRecordingID", sessionRecordingID)
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    Protected Sub GridActionsComboBox_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged
        If e.Value = "Save" Then
            ' Stores 0 when paging is off, which SetPageSize reads back as one page of all rows on
            ' a later first load.
            Response.Cookies.Add(New HttpCookie(PageSizeCookie, If(RadGrid1.AllowPaging, RadGrid1.PageSize, 0)) With {.Expires = Date.Now.AddYears(1)})
        Else
            ' Any other value is a page size, such as "25" for 25 rows a page or "0" for all rows.
            SetPageSize(e.Value)
            RadGrid1.Rebind()
        End If
        ' Returns the combo to its first item, so picking the same action again counts as a
        ' change.
        GridActionsComboBox.SelectedIndex = 0
    End Sub

    ' Shows that many rows a page from the first page; 0 shows every row on one page.
    Private Sub SetPageSize(size As Integer)
        RadGrid1.AllowPaging = size > 0
        If size > 0 Then RadGrid1.PageSize = size
        RadGrid1.CurrentPageIndex = 0
    End Sub

    Protected Sub ReturnButton_Click(sender As Object, e As EventArgs) Handles ReturnButton.Click
        Response.Redirect(ViewState("PreviousScreen"))
    End Sub

End Class
