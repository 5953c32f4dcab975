''' <summary>
''' Checks that options, image-control values and custom racks outlast a restart, and that the
''' settings stores give back what they were given. The first test sets options and adds a custom
''' rack in one ProgramHost run, working on the form's thread. It then closes that run, starts a
''' second host and checks each value there. The other tests call CSettings, cMainSettings and
''' cCustomRack directly, and two of them delete the file they wrote so that later tests start from
''' defaults.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsAndACustomRackAreKeptBetweenRuns()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ProgramHost.BeginBehindHardwareCheck(oMain, "none.png")
            oMain.Invoke(Sub()
                             oMain.mnuExportCSV.Checked = True
                             oMain.mnuRackIDFixed.PerformClick()
                             oMain.txtRackIDFixed.Text = "KEEP-1"
                             oMain.txtNoRead.Text = "NR!"
                             oMain.mnuConfigDisableZoom.Checked = True
                             oMain.mnuSystemDecodeIntensive.Checked = True
                             oMain.mnuStartMinimized.Checked = True
                             oMain.pgImageControl.SelectedObject.Contrast = 123
                             oMain.pgCSV.SelectedObject.Directory = "/tmp/keep"
                             ' The name, rows and columns entered here are what PicAdd_Click turns
                             ' into the custom rack "Five".
                             oMain.cboRackSize1.Text = "Five"
                             oMain.numRows1.Value = 5
                             oMain.numCols1.Value = 5
                         End Sub)
            ' BeginInvoke queues the private handler, reached by name through ProgramHost.Invoke,
            ' without making the test thread wait for it; WaitUntil then polls until the new rack
            ' is in the size list.
            oMain.BeginInvoke(Sub() ProgramHost.Invoke(oMain, "PicAdd_Click", oMain, EventArgs.Empty))
            ProgramHost.WaitUntil(oMain, Function() oMain.cboRackSize1.Items.Contains("Five"))
            ' Closing the main form is expected to end the host, so the second Using block starts
            ' a fresh run.
            oMain.Invoke(Sub() oMain.Close())
            Assert.True(oHost.Ended())
        End Using
        Using oHost As New ProgramHost(True)
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ' With start minimized saved, the show item reads Show at start.
            Assert.Equal("Show", CStr(oMain.Invoke(Function() oMain.mnuShow.Text)))
            oMain.Invoke(Sub()
                             Assert.True(oMain.mnuExportCSV.Checked)
                             ' Turning on CSV export also adds the CSV tab to the tab control.
                             Assert.True(oMain.tabControl1.TabPages.Contains(oMain.tabCSV))
                             Assert.True(oMain.mnuRackIDFixed.Checked)
                             Assert.Equal("KEEP-1", oMain.txtRackIDFixed.Text)
                             Assert.Equal("NR!", oMain.txtNoRead.Text)
                             Assert.True(oMain.mnuConfigDisableZoom.Checked)
                             Assert.True(oMain.mnuSystemDecodeIntensive.Checked)
                             ' The restored contrast is checked on the global image-control
                             ' object, not on the property grid it was set through.
                             Assert.Equal(123, modGlobal.oImageControl.Contrast)
                             Assert.Equal("/tmp/keep", oMain.pgCSV.SelectedObject.Directory)
                             ' Selecting the saved rack fills rows and columns from it, and the
                             ' expected-tubes limit is their product, 5 x 5 = 25.
                             oMain.cboRackSize1.SelectedItem = "Five"
                             Assert.Equal(5D, oMain.numRows1.Value)
                             Assert.Equal(5D, oMain.numCols1.Value)
                             Assert.Equal(25D, oMain.numExpected1.Maximum)
                             Assert.True(oMain.mnuStartMinimized.Checked)
                             ' The two clicks toggle away and back: after the first the form is
                             ' out of the taskbar, and after the second it is back in and the item
                             ' reads Hide.
                             oMain.mnuShow.PerformClick()
                             Assert.False(oMain.ShowInTaskbar)
                             oMain.mnuShow.PerformClick()
                             Assert.Equal("Hide", oMain.mnuShow.Text)
                             Assert.True(oMain.ShowInTaskbar)
                         End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Holds one property of each value type the store must handle; the test below walks them by
    ''' reflection, so a property added here is saved but not checked.
    ''' </summary>
    Public Class Sample
        Public Property Text As String
        Public Property Number As Integer
        Public Property Flag As Boolean
        Public Property Ratio As Double
        Public Property Inches As Single
    End Class

    <Fact>
    Public Sub StoreGivesBackEachTypeItWasGiven()
        Dim oSettings As New CSettings(True)
        ' Text holds a '<', and the numbers include a negative and fractions, all of which must
        ' come back unchanged.
        Dim oSample As New Sample With {.Text = "a<b", .Number = -7, .Flag = True, .Ratio = 0.125, .Inches = 2.84F}
        For Each pi As Reflection.PropertyInfo In GetType(Sample).GetProperties()
            oSettings.SaveSetting("StoreTest", "StoreTest", pi.Name, pi.GetValue(oSample, Nothing))
        Next
        ' Reading through a new instance checks what the first one stored, not that instance's own
        ' state.
        Dim oRead As New CSettings(True)
        Assert.Equal("a<b", oRead.GetSetting("StoreTest", "StoreTest", "Text", ""))
        ' Each default has the type of the value expected back: -1 for the Integer, -1.0 for the
        ' Double, -1.0F for the Single.
        Assert.Equal(-7, oRead.GetSetting("StoreTest", "StoreTest", "Number", -1))
        Assert.True(oRead.GetSetting("StoreTest", "StoreTest", "Flag", False))
        Assert.Equal(0.125, oRead.GetSetting("StoreTest", "StoreTest", "Ratio", -1.0))
        Assert.Equal(2.84F, oRead.GetSetting("StoreTest", "StoreTest", "Inches", -1.0F))
        ' A key that was never saved returns the given default, here 9.
        Assert.Equal(9, oRead.GetSetting("StoreTest", "StoreTest", "Missing", 9))
    End Sub

    <Fact>
    Public Sub ARestoredValueOutsideASettersRangeKeepsTheOldValue()
        Dim oSettings As New CSettings(True)
        ' 2000 and 0 are written as if saved earlier; both lie outside what the Contrast and
        ' NormalDPI setters accept.
        oSettings.SaveSetting("ImageControl", "ImageControl", "Contrast", 2000)
        oSettings.SaveSetting("ImageControl", "ImageControl", "NormalDPI", 0)
        ' The form is never shown; it only supplies the private GetProperties, called by
        ' reflection to fill oControl from the store.
        Dim oMain As New frmMain
        Dim oControl As New cImageControl
        ProgramHost.Invoke(oMain, "GetProperties", oControl, Nothing)
        ' -600 and 300 are what the new control already held, so the rejected saved values leave
        ' them in place.
        Assert.Equal(-600, oControl.Contrast)
        Assert.Equal(300, oControl.NormalDPI)
        oMain.Dispose()
        ' Deleting the file keeps the out-of-range values from reaching later tests that load
        ' image settings.
        IO.File.Delete(modGlobal.sConfigFolder & "\ImageControl.xml")
    End Sub

    <Fact>
    Public Sub MainSettingsKeepTheDefaultDevice()
        ' The folder is created first, because saving writes MainSettings.config into it.
        Directory.CreateDirectory(modGlobal.sConfigFolder)
        Dim oSaved As New cMainSettings With {.sDefaultDevice = "Flatbed 2"}
        oSaved.SaveAppSettings()
        Dim oLoaded As New cMainSettings
        Assert.True(oLoaded.LoadAppSettings())
        Assert.Equal("Flatbed 2", oLoaded.sDefaultDevice)
        IO.File.Delete(modGlobal.sConfigFolder & "\MainSettings.config")
    End Sub

    <Fact>
    Public Sub CustomRacksAreAddedFoundAndRemoved()
        Dim oRacks As New cCustomRack
        Assert.True(oRacks.AddCustomRack("Tiny", 2, 3))
        Dim iIndex As Integer = oRacks.GetIndexByName("Tiny")
        Assert.Equal(2, oRacks.RackRow(iIndex))
        Assert.Equal(3, oRacks.RackCol(iIndex))
        oRacks.RemoveCustomRack("Tiny")
        ' After removal the name is no longer found, and GetIndexByName gives -1.
        Assert.Equal(-1, oRacks.GetIndexByName("Tiny"))
    End Sub

End Class
