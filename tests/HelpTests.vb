Imports System.IO

''' <summary>
''' The "?" buttons open their support pages through xdg-open and the stand-in browser.
''' </summary>
Public Class HelpTests
    ''' <summary>
    ''' Each line in this file is one page the browser was asked to open, in the order the buttons
    ''' were clicked.
    ''' </summary>
    Private Const BROWSER_LOG As String = "/tmp/projector-browser.log"

    <Fact>
    Public Sub EachHelpButtonOpensItsSupportPage()
        Room.start()
        ' Deleting the file first means that its existence and line count reflect only this test's
        ' clicks.
        File.Delete(BROWSER_LOG)
        Room.onUi(Sub() Tools.form1.projectorHelpButton.PerformClick())
        ' The condition only reads a file, so it is checked off the UI thread.
        Room.waitFor(Function() File.Exists(BROWSER_LOG), False)
        Room.onUi(Sub()
                      ' The capture help button is on the second tab, so that tab is selected
                      ' before the button is clicked.
                      Tools.form1.TabControl1.SelectedIndex = 1
                      Tools.form1.captureHelpButton.PerformClick()
                  End Sub)
        ' Two lines mean both clicks have reached the browser.
        Room.waitFor(Function() File.ReadAllLines(BROWSER_LOG).Length = 2, False)
        Assert.Equal({"http://support.dalrafen.com/index.php?_m=knowledgebase&_a=view&parentcategoryid=14&pcid=1&nav=0,1> &_a=view&parentcategoryid=14&pcid=1&nav=0,1",
                      "http://support.dalrafen.com/index.php?_m=knowledgebase&_a=view&parentcategoryid=15&pcid=1&nav=0,1> &_a=view&parentcategoryid=15&pcid=1&nav=0,1"},
                     File.ReadAllLines(BROWSER_LOG))
        ' The Projector form stays shown after the pages open.
        Assert.True(Room.onUi(Function() Tools.form1.Visible))
    End Sub
End Class
