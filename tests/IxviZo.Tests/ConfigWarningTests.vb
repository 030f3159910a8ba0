''' <summary>
''' Shows ConfigWarning late-bound through the driver and checks the value written to doConfig: 1
''' after btnYes, 0 after btnNo, with btnInfo first raising one message box with the txtInfo01 text.
''' </summary>
Public Class ConfigWarningTests
    Private Function ShowWarning(ByVal driver As Driver) As Long
        ' Seeded with -1 so that a result left unset fails both assertions.
        Dim doConfig As Long = -1
        Dim warning As Object = CreateObject("IxviZo.ConfigWarning")
        driver.Run(Sub() warning.ShowWarning(doConfig))
        Return doConfig
    End Function

    <Fact>
    Public Sub YesReturns1NoReturns0AndInfoShowsItsText()
        Assert.Equal(1, ShowWarning(New Driver().On("ConfigWarning", Sub(f) CType(f, ConfigWarning).btnYes.PerformClick())))
        Dim driver As New Driver
        driver.On("ConfigWarning", Sub(f) CType(f, ConfigWarning).btnInfo.PerformClick()) _
              .Answer(DialogResult.OK) _
              .On("ConfigWarning", Sub(f) CType(f, ConfigWarning).btnNo.PerformClick())
        Assert.Equal(0, ShowWarning(driver))
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("txtInfo01"), driver.Messages.Single())
    End Sub
End Class
