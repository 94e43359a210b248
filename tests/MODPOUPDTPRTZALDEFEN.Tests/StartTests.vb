''' <summary>The program's start opens the screen on the configured branch, in view mode.</summary>
Public Class StartTests
    <Fact>
    Public Sub OpensOnTheConfiguredBranchAsPurchaseReturnsInViewMode()
        Using s As New Screen
            Assert.Equal("1 - Head Office", s.Form.cmdSwBranch.Text)
            Assert.Equal("1", s.Form.brancode.Text)
            Assert.Equal("PRT", s.Form.vochtype.Text)
            Assert.True(s.Form.corrcode.ReadOnly)
            Assert.True(s.Form.DataGridView1.ReadOnly)
            Assert.True(s.Form.cmdNew.Enabled)
            Assert.False(s.Form.cmdSav.Enabled)
            Assert.False(s.Form.cmdEdt.Enabled)
        End Using
    End Sub
End Class
