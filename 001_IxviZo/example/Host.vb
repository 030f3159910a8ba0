''' <summary>
''' Does the host program's part: creates the COM classes of IxviZo and shows their dialogs.
''' Arguments: XML file, block name, debug level, sensor database file.
''' </summary>
Module Host
    <STAThread()> _
    Sub Main(ByVal args() As String)
        Dim ret As Integer
        Dim dialog As Object = CreateObject("IxviZo.ConfigDialog")
        dialog.ShowConfigDialog(0, args(0), args(1), ret, 1, CInt(args(2)))
        Console.WriteLine("ShowConfigDialog: " & ret)

        Dim doConfig As Long
        Dim warning As Object = CreateObject("IxviZo.ConfigWarning")
        warning.ShowWarning(doConfig)
        Console.WriteLine("ShowWarning: " & doConfig)
    End Sub
End Module
