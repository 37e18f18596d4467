Imports System.IO
Imports Xunit

''' <summary>The connected-users check through the SQL Server stand-in.</summary>
<Collection("stands")>
Public Class DatabaseTests

    <Fact>
    Public Sub CheckActiveUsersListsTheConnectedLogins()
        ' NewSite creates the operative database with an empty t_Users table, so the three rows
        ' inserted next are the only logins the check can see.
        Stands.NewSite("3.3")
        Stands.Sql("insert into t_Users values ('anna', 3); insert into t_Users values ('boris', 1); insert into t_Users values ('vera', 3)")
        Using frm As New UpdateFrm
            frm.Show()
            Dim node As TreeNode = frm.TreeView1.Nodes.Add("check")
            ' The test expects only logins with f_LoginStatus 3, each followed by "; ": anna and
            ' vera give "anna; vera; ", while boris at status 1 is left out.
            Assert.Equal("anna; vera; ", IntFunction.CheckActiveUsersInDatabase(node))
            Stands.Sql("update t_Users set f_LoginStatus = 1")
            ' Once every status is 1, no login is listed and the result is the empty string.
            Assert.Equal("", IntFunction.CheckActiveUsersInDatabase(node))
            Assert.Empty(Vars.MyInfo.GetErrMsg)
        End Using
    End Sub

    <Fact>
    Public Sub WrongSqlPasswordIsRecordedWithItsDump()
        Stands.NewSite("3.3")
        Vars.MyInfo.MySQLPass = "wrong"
        Using frm As New UpdateFrm
            frm.Show()
            Dim node As TreeNode = frm.TreeView1.Nodes.Add("check")
            Assert.Equal("", IntFunction.CheckActiveUsersInDatabase(node))
            ' With a wrong password the check returns "" and records the server's refusal in three
            ' places: one message, one dump file holding it, and the last child of the check node.
            Assert.Contains("Login failed", Vars.MyInfo.GetErrMsg.Single())
            Assert.Contains("Login failed", File.ReadAllText(Vars.MyInfo.GetErrDump.Single()))
            Assert.Contains("Login failed", node.Nodes(node.Nodes.Count - 1).Text)
        End Using
    End Sub
End Class
