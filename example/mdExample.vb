''' <summary>
''' Prints what mdGstString reads at the screen point given as x and y.
''' </summary>
Module mdExample

    ''' <summary>
    ''' Reads x then y from the first two command-line arguments; fewer than two arguments throws
    ''' IndexOutOfRangeException, and text that CInt cannot convert throws InvalidCastException.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim x As Integer = CInt(args(0))
        Dim y As Integer = CInt(args(1))
        ' Role is read once so that the same number is both printed and passed to MyGetAccRoleText
        ' on the role line.
        Dim Role As Integer = GetAccNum(x, y, GS_ACC_NUM_ROLE)
        ' Starts empty; GetAccLocation fills its four fields before they are printed.
        Dim Location As New ACC_RECT

        Console.WriteLine("Text: " & MyGetText(x, y))
        Console.WriteLine("Name: " & MyGetAccInfo(x, y, GS_ACC_INFO_NAME))
        Console.WriteLine("Value: " & MyGetAccInfo(x, y, GS_ACC_INFO_VALUE))
        Console.WriteLine("Description: " & MyGetAccInfo(x, y, GS_ACC_INFO_DESCRIPTION))
        Console.WriteLine("Default action: " & MyGetAccInfo(x, y, GS_ACC_INFO_DEFAULTACTION))
        Console.WriteLine("Full text: " & MyGetFullText(x, y))
        Console.WriteLine("Status text: " & MyGetStatusText(x, y))
        Console.WriteLine("Role: " & Role & " (" & MyGetAccRoleText(Role) & ")")
        ' Printed in hex after an &H prefix, so a state of 1048580 shows as &H100004.
        Console.WriteLine("State: &H" & Hex(GetAccNum(x, y, GS_ACC_NUM_STATE)))
        Console.WriteLine("Child count: " & GetAccNum(x, y, GS_ACC_NUM_CHILDCOUNT))
        Console.WriteLine("Id: " & GetAccNum(x, y, GS_ACC_NUM_ID))
        GetAccLocation(x, y, Location)
        Console.WriteLine("Location: " & Location.pxLeft & ", " & Location.pxTop & " - " & Location.pxRight & ", " & Location.pxBottom)
        Console.WriteLine("Object type: " & GetObjType(x, y))
    End Sub

End Module
