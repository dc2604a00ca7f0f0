Imports System.IO
Imports Xunit

''' <summary>
''' Runs mdGstString on a small screen of a window, a text field and a button lying on it.
''' </summary>
Public Class mdGstStringTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test writes, uses and deletes its own
    ''' temporary screen file.
    ''' </summary>
    Private ReadOnly ScreenFile As String = Path.GetTempFileName()
    Private ReadOnly LongText As String = New String("x"c, 5000)

    Public Sub New()
        ' Tab-joined rows follow the header's column order: window 0,0-400,300, field
        ' 10,10-200,40, button 20,50-100,80, so the field and button both lie inside the window.
        File.WriteAllLines(ScreenFile, {
            "# left top right bottom type role state children id name value description default-action text full-text status-text",
            Join({"0", "0", "400", "300", "1", "9", "0", "2", "0", "Window", "", "", "", "Window", "Window", "Ready"}, vbTab),
            Join({"10", "10", "200", "40", "3", "0x2A", "0x100004", "0", "1", "Field", "Notes", "A text field", "", "Notes", LongText, "Editing"}, vbTab),
            Join({"20", "50", "100", "80", "4", "0x2B", "0x100000", "0", "2", "Save", "", "Saves the notes", "Press", "Save", "Save the notes", "Saves to a file"}, vbTab)})
        ' The variable is process-wide, and each new instance points it at its own file.
        Environment.SetEnvironmentVariable("GETTEXT_SCREEN", ScreenFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(ScreenFile)
    End Sub

    <Fact>
    Public Sub MyGetTextGivesTheTopmostText()
        ' Point 15,15 lies in both the window and the field, and the field's text is expected;
        ' 500,500 lies outside every row and gives an empty string.
        Assert.Equal("Notes", MyGetText(15, 15))
        Assert.Equal("Save", MyGetText(30, 60))
        Assert.Equal("Window", MyGetText(300, 200))
        Assert.Equal("", MyGetText(500, 500))
    End Sub

    <Fact>
    Public Sub MyGetAccInfoGivesEachItem()
        Assert.Equal("Notes", MyGetAccInfo(15, 15, GS_ACC_INFO_VALUE))
        Assert.Equal("Saves the notes", MyGetAccInfo(30, 60, GS_ACC_INFO_DESCRIPTION))
        Assert.Equal("Press", MyGetAccInfo(30, 60, GS_ACC_INFO_DEFAULTACTION))
    End Sub

    <Fact>
    Public Sub MyGetFullTextIsCutToItsBuffer()
        Assert.Equal("Save the notes", MyGetFullText(30, 60))
        ' The field's full text is 5000 characters long, and only its first 4095 are expected
        ' back.
        Assert.Equal(LongText.Substring(0, 4095), MyGetFullText(15, 15))
    End Sub

    <Fact>
    Public Sub MyGetStatusTextNarrowsItsCoordinates()
        Assert.Equal("Saves to a file", MyGetStatusText(30, 60))
        ' Integer.MaxValue + 1L is a Long one past the Integer range, and an OverflowException is
        ' expected for it.
        Assert.Throws(Of OverflowException)(Function() MyGetStatusText(Integer.MaxValue + 1L, 60))
    End Sub

    <Fact>
    Public Sub MyGetAccRoleTextNamesTheRole()
        Assert.Equal("push button", MyGetAccRoleText(&H2B))
        ' &H99 is a role no row uses, and the expected text is "unknown object".
        Assert.Equal("unknown object", MyGetAccRoleText(&H99))
    End Sub

    <Fact>
    Public Sub GetAccNumAndGetObjTypeGiveTheNumbers()
        ' Values written as 0x2A and 0x100004 in the file come back as the numbers &H2A and
        ' &H100004.
        Assert.Equal(&H2A, GetAccNum(15, 15, GS_ACC_NUM_ROLE))
        Assert.Equal(&H100004, GetAccNum(15, 15, GS_ACC_NUM_STATE))
        Assert.Equal(2, GetAccNum(300, 200, GS_ACC_NUM_CHILDCOUNT))
        Assert.Equal(1, GetAccNum(15, 15, GS_ACC_NUM_ID))
        Assert.Equal(4, GetObjType(30, 60))
    End Sub

    <Fact>
    Public Sub GetAccLocationFillsTheRectangleInOrder()
        Dim Location As New ACC_RECT
        Assert.Equal(1, GetAccLocation(30, 60, Location))
        ' The expected array lists the button row's left, top, right and bottom columns in that
        ' order.
        Assert.Equal({20, 50, 100, 80}, {Location.pxLeft, Location.pxTop, Location.pxRight, Location.pxBottom})
    End Sub

End Class
