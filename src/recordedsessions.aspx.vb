Imports System.Data.SqlClient
Imports Telerik.Web.UI

Partial Class admin_remotesessions_recordedsessions
    Inherits System.Web.UI.Page

End Class
