' Assigns a sensor from the sensor database to one connector of a measuring device, working on the
' first channel of that connector. ShowChannelConfigDialog stores the device, connector and
' database manager in fields, reads the sensor now on the channel into a read-only grid and keeps
' it as sensorOriginal, then fills a tree from the sensor database. btnInListe writes the selected
' sensor to the device at once, and Abbrechen writes sensorOriginal back if anything was written.
' Every device access builds a new device object from the family string, connects through the DAQ
' environment, acts, and disconnects again. Ok only re-reads the connectors into the caller's
' Device object.
Imports Seldavik.Api.SensorDB
Imports System.Globalization

''' <summary>
''' Dialog that assigns a sensor from the sensor database to one channel. The caller gets 0 after
''' Ok, -2 after Abbrechen or the close box, and -1 if the device could not be reached, in which
''' case the dialog is never shown.
''' </summary>
Public Class ChannelConfig

#Region "Variables"
    ''' <summary>
    ''' Result handed back by ShowChannelConfigDialog; FormClosing treats the value 1 as "still
    ''' open, not closed by a button".
    ''' </summary>
    Private intReturn As Integer
    Private intNumberOfDevices As Integer
    Private blnCheckName As Boolean
    Private TCDevice As IxviZo.Device
    Private TCConnector As IxviZo.Connector
    ''' <summary>
    ''' Sensor read from the channel before the dialog is shown; it is Nothing when that channel is
    ''' not an analog input.
    ''' </summary>
    Private sensorOriginal As Seldavik.Api.SensorDB.Entities.Sensor
    ''' <summary>
    ''' Set by btnInListe once it reaches the device; btnAbbrechen only reconnects and restores
    ''' sensorOriginal when this is True.
    ''' </summary>
    Private blnIsChanged As Boolean
    ''' <summary>
    ''' Any level above 3 sends trace text to OutputDebugString throughout the class.
    ''' </summary>
    Private wDebugLevel As Integer
    Private API As New MileTra.Exlib
    ''' <summary>
    ''' Database manager passed in by the caller; ConnectDBTree is the only place that reads it.
    ''' </summary>
    Private _sensorDBManagerForSeldavikSensorDatabase As ISensorDB
    Public TempDevices As List(Of IxviZo.Device)

    ''' <summary>
    ''' ANSI variant of the kernel32 debug output call, used only for the trace messages.
    ''' </summary>
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
#End Region

#Region "MainChannelConfig"

    ''' <summary>
    ''' The fields are set before ShowSensor and the handlers run, because those read TCDevice,
    ''' TCConnector and wDebugLevel rather than the parameters.
    ''' </summary>
    Public Function ShowChannelConfigDialog(ByRef TDevice As IxviZo.Device, ByVal Devices As List(Of IxviZo.Device), ByRef TConnector As IxviZo.Connector, ByRef SensorDBManager As ISensorDB, ByVal isInput As Boolean, ByVal bIsNew As Boolean, ByVal wPDebugLevel As Integer) As Integer

        _sensorDBManagerForSeldavikSensorDatabase = SensorDBManager

        ' The connector index is shown one-based, so Connectorindex 0 appears as "Kanal 1" in the
        ' title.
        Me.Text = "Sensorzuordnung: " & TConnector.Channelname & " (Gerät " & TDevice.Name & " Kanal " & TConnector.Connectorindex + 1 & ")"

        ' Sets the culture for the whole application; MeldungAktual and TexteAktual look up
        ' resources in this culture.
        Application.CurrentCulture = CultureInfo.CreateSpecificCulture("de-DE")
        TempDevices = Devices
        TCDevice = TDevice
        TCConnector = TConnector
        wDebugLevel = wPDebugLevel

        txtError.Visible = False
        blnIsChanged = False
        intNumberOfDevices = Devices.Count

        'Sensor 
        If ShowSensor() < 0 Then
            ' Returned before ConnectDBTree and ShowDialog, so the tree is never built and the
            ' form never appears.
            Return -1
        End If
        'Sensordatabase anzeigen
        Call ConnectDBTree()

        Cursor = Cursors.Default

        ' 1 until btnOk (0) or btnAbbrechen (-2) sets it; closing the window any other way runs
        ' btnAbbrechen.
        intReturn = 1
        ' Modal: the method waits here until a button or FormClosing has set intReturn and the
        ' form has closed.
        Me.ShowDialog()

        Return intReturn

    End Function

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        ' WaitCursor followed by DoEvents lets the cursor repaint before the blocking device
        ' calls.
        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        '
        API.Init(1.0E+07)
        API.ConnectDevice(TCDevice.IPAddress, TCDevice.Family, TCDevice.DeviceIndex, TCDevice.Port)
        ' Reloads the connectors into the caller's Device object so it holds what btnInListe
        ' already wrote; Ok itself writes nothing to the device.
        TCDevice.GetConnectors(API, TCDevice.DeviceIndex, True)
        API.DisConnectDevice(TCDevice.DeviceIndex)
        API.Reset()
        '
        intReturn = 0

        ' intReturn is 0 by now, so FormClosing lets this close go through.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Looks the key up as a resource string in the current culture and returns "" when no entry
    ''' exists.
    ''' </summary>
    Private Function MeldungAktual(ByVal txtMeldung As Object) As Object

        Dim aktCulture As System.Globalization.CultureInfo = Application.CurrentCulture
        MeldungAktual = ""
        Dim msg As String = My.Resources.ResourceManager.GetString(CStr(txtMeldung), aktCulture)
        If Not IsNothing(msg) Then
            MeldungAktual = msg
        End If

    End Function
    'Labels und Tooltips der Form setzen 
    Private Sub TexteAktual(ByVal objDialogObj As Object, ByVal txtEigensch As Object)

        ' A resource entry has the form "Property;Text" and applies only if its first part equals
        ' the requested property; for a control named btnOk, ToolTipText reads key "btnOk.ToolTip"
        ' and Text reads key "btnOk".
        Dim aktCulture As System.Globalization.CultureInfo = Application.CurrentCulture
        Dim text As String = objDialogObj.Name
        If txtEigensch = "ToolTipText" Then text &= ".ToolTip"
        Dim texte As String = My.Resources.ResourceManager.GetString(text, aktCulture)
        If Not IsNothing(texte) Then
            Dim txtTeil() As String
            txtTeil = Split(texte, ";")
            Select Case txtTeil(0)
                Case txtEigensch
                    If txtEigensch = "Text" Then
                        objDialogObj.Text = txtTeil(1)
                    ElseIf txtEigensch = "ToolTipText" Then
                        ToolTip1.SetToolTip(objDialogObj, txtTeil(1))
                    End If
            End Select
        End If

    End Sub
    Private Sub ChannelConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intI As Integer
        ' Walks only the form's direct controls, and applies tooltips only, not captions.
        For intI = 0 To Controls.Count - 1
            TexteAktual(Controls(intI), "ToolTipText")
        Next

    End Sub

    Private Sub ChannelConfig_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' The close box acts as Abbrechen, so an assigned sensor is put back.
        If intReturn = 1 Then
            ' Cancelling and then posting the Abbrechen click makes the handler run after this
            ' event finishes; it sets intReturn to -2 and closes again, and that second close
            ' passes.
            e.Cancel = True
            BeginInvoke(New MethodInvoker(AddressOf btnAbbrechen.PerformClick))
        End If

    End Sub

    Private Sub txtError_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtError.DoubleClick

        ' Double-clicking the error box clears and hides it.
        txtError.Text = ""
        txtError.Visible = False

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

        HelpProvider1.HelpNamespace = "HBMDIAdem.chm"
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.TopicId, "200")

    End Sub

#End Region

#Region "Sensordatabase"
    Private Sub ConnectDBTree()

        If wDebugLevel > 3 Then OutputDebugString("ConnectDBTree")

        ' Call Sensortree
        Dim root As List(Of Seldavik.Api.SensorDB.Entities.HierarchicalCategory)

        txtError.Text = ""

        ' Only the first returned category is used, so the whole tree hangs below one "SELDAVIK
        ' Sensordatabase" node.
        root = _sensorDBManagerForSeldavikSensorDatabase.GetHierarchicalCategories()

        ' BeginUpdate and EndUpdate keep the tree from repainting on every node added in the
        ' recursion.
        SeldavikSensorDatabaseTv.BeginUpdate()
        SeldavikSensorDatabaseTv.Nodes.Add(New System.Windows.Forms.TreeNode("SELDAVIK Sensordatabase"))

        ' Build the tree
        BuildTreeview(SeldavikSensorDatabaseTv.Nodes(0), root(0))


        ' Display ends
        SeldavikSensorDatabaseTv.EndUpdate()

    End Sub

    Private Sub BuildTreeview(ByVal startnode As System.Windows.Forms.TreeNode, ByVal node As Seldavik.Api.SensorDB.Entities.HierarchicalCategory)
        ' Each category becomes a node labelled with its description; its child categories are
        ' added before its sensors, so within a node subcategories come first.
        Dim newNode As New System.Windows.Forms.TreeNode(node.Category.Description)
        startnode.Nodes.Add(newNode)
        For Each subCategory As Seldavik.Api.SensorDB.Entities.HierarchicalCategory In node.HierarchicalCategoryChilds
            BuildTreeview(newNode, subCategory) 'recursively build the tree
        Next


        For Each sensor As Seldavik.Api.SensorDB.Entities.Sensor In node.Sensors
            Dim sensorNode As New System.Windows.Forms.TreeNode(sensor.Description)

            If wDebugLevel > 3 Then OutputDebugString(String.Format("This Sensor: {0}", sensor.Category.Description))

            ' Only sensor nodes carry a Tag, which is how btnInListe tells them apart from
            ' category nodes.
            sensorNode.Tag = sensor
            newNode.Nodes.Add(sensorNode)
        Next
    End Sub


#End Region

#Region "Sensorkonfiguration"
    Private Function ShowSensor() As Integer
        Dim problems As New List(Of Seldavik.Api.Common.Entities.Problems.Problem)

        'Device korrekt zuordnen
        Dim mydevice As Seldavik.Api.Common.Entities.Device
        ' The device type is chosen from the family string, each with its own fixed constructor
        ' arguments; the same choice is repeated in btnInListe and btnAbbrechen.
        If TCDevice.Family = "mgcplus" Then
            mydevice = New Seldavik.Api.Mgc.MgcDevice(TCDevice.IPAddress, 7)
        ElseIf TCDevice.Family = "quantumx" Then
            mydevice = New Seldavik.Api.QuantumX.QuantumXDevice(TCDevice.IPAddress, 5001, -1, -1)
        ElseIf TCDevice.Family = "pmx" Then
            mydevice = New Seldavik.Api.Pmx.PmxDevice(TCDevice.IPAddress, 55000)
        End If

        Dim daqEnvironment As Seldavik.Api.Common.DaqEnvironment
        ' Connect and Disconnect below go through the environment object returned here.
        daqEnvironment = Seldavik.Api.Common.DaqEnvironment.GetInstance()

        Dim connected As Boolean = False

        txtError.Text = ""


        ' On failure every problem message is appended to txtError without a separator, a message
        ' is shown from resource "Msg2", and -1 is returned.
        If (daqEnvironment.Connect(mydevice, problems)) Then
            connected = True
            If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Device {0} is connected", mydevice.Name))
        Else
            For Each problem As Seldavik.Api.Common.Entities.Problems.Problem In problems
                If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Problem: {0}", problem.Message))
                txtError.Text = txtError.Text & problem.Message
            Next

            MsgBox(MeldungAktual("Msg2"), MsgBoxStyle.Exclamation, "")
            Return -1


        End If
        connected = True

        If connected Then
            SensorPg2.Enabled = True
            ' The grid is read-only, so it shows the sensor settings without letting them be
            ' edited there.
            SensorPg2.ReadOnly = True

            Dim channel As Seldavik.Api.Common.Entities.Channels.AnalogInChannel
            ' Only the first channel of the connector is used. TryCast gives Nothing when that
            ' channel is not an analog input, and then no sensor is shown.
            channel = TryCast(mydevice.Connectors(TCConnector.Connectorindex).Channels(0), Seldavik.Api.Common.Entities.Channels.AnalogInChannel)


            ' The null-conditional gives Nothing for a non-analog channel, which leaves the grid
            ' empty and sensorOriginal Nothing.
            SensorPg2.SelectedObject = channel?.Sensor
            Me.sensorOriginal = channel?.Sensor
            SensorPg2.Refresh()
        Else
            txtError.Visible = True
        End If


        ' The device is disconnected straight after reading; the Sensor object shown in the grid
        ' stays in the fields.
        daqEnvironment.Disconnect(mydevice)
        mydevice = Nothing

        Return 0
    End Function

    ''' <summary>
    ''' Writes the selected sensor to the device right away, not on Ok. Once the device is reached,
    ''' it sets blnIsChanged even when nothing was selected or the assignment failed, so Abbrechen
    ''' then writes the original sensor back.
    ''' </summary>
    Private Sub btnInListe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInListe.Click


        ' WaitCursor followed by DoEvents shows the busy cursor before the device connection
        ' blocks.
        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        Dim problems As List(Of Seldavik.Api.Common.Entities.Problems.Problem)

        If wDebugLevel > 3 Then OutputDebugString("btnInListe_Click")

        'Device korrekt zuordnen
        Dim mydevice As Seldavik.Api.Common.Entities.Device
        If TCDevice.Family = "mgcplus" Then
            mydevice = New Seldavik.Api.Mgc.MgcDevice(TCDevice.IPAddress, 7)
            If wDebugLevel > 3 Then OutputDebugString("TCDevice.Family = mgcplus")
        ElseIf TCDevice.Family = "quantumx" Then
            mydevice = New Seldavik.Api.QuantumX.QuantumXDevice(TCDevice.IPAddress, 5001, -1, -1)
            If wDebugLevel > 3 Then OutputDebugString("TCDevice.Family = quantumx")
        ElseIf TCDevice.Family = "pmx" Then
            mydevice = New Seldavik.Api.Pmx.PmxDevice(TCDevice.IPAddress, 55000)
            If wDebugLevel > 3 Then OutputDebugString("TCDevice.Family = pmx")
        End If

        ' Index of the connector on the freshly built device; only Channels(0) of it is used.
        Dim connectorindex As Integer = TCConnector.Connectorindex

        Dim daqEnvironment As Seldavik.Api.Common.DaqEnvironment
        daqEnvironment = Seldavik.Api.Common.DaqEnvironment.GetInstance()

        Dim connected As Boolean = False

        txtError.Text = ""


        If (daqEnvironment.Connect(mydevice, problems)) Then
            connected = True
            If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Device {0} is connected", mydevice.Name))
        Else
            For Each problem As Seldavik.Api.Common.Entities.Problems.Problem In problems
                If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Problem: {0}", problem.Message))
                txtError.Text = txtError.Text & problem.Message
            Next
            ' When the device cannot be reached the messages are shown and the method leaves
            ' before blnIsChanged is set.
            txtError.Visible = True
            Cursor = Cursors.Default
            Exit Sub
        End If
        connected = True


        Try
            ' Passes only for sensor nodes, since category nodes have no Tag; for a category the
            ' Else branch only writes a trace line.
            If SeldavikSensorDatabaseTv.SelectedNode IsNot Nothing AndAlso SeldavikSensorDatabaseTv.SelectedNode.Tag IsNot Nothing Then
                Dim sensor As Seldavik.Api.SensorDB.Entities.Sensor = TryCast(SeldavikSensorDatabaseTv.SelectedNode.Tag, Seldavik.Api.SensorDB.Entities.Sensor)
                Dim channel As Seldavik.Api.Common.Entities.Channels.AnalogInChannel
                channel = TryCast(mydevice.Connectors(connectorindex).Channels(0), Seldavik.Api.Common.Entities.Channels.AnalogInChannel)
                ' The sensor is set on the channel object first and then written to the device by
                ' AssignSensor.
                channel.Sensor = sensor
                SensorPg2.Enabled = True
                SensorPg2.ReadOnly = True
                SensorPg2.SelectedObject = channel.Sensor

                If wDebugLevel > 3 Then OutputDebugString(String.Format("Trying to assign sensor named '{0}' to channel '{1}'.", sensor.Description, channel.Name))
                ' AssignSensor sits on the left of AndAlso, so it always runs; the debug level
                ' only decides whether success is traced.
                If (mydevice.AssignSensor(channel, problems)) AndAlso (wDebugLevel > 3) Then
                    OutputDebugString(String.Format("Sensor named '{0}' has been assigned to channel '{1}' without any error.", sensor.Description, channel.Name))
                End If

                If problems.Count > 0 Then
                    If wDebugLevel > 3 Then OutputDebugString("Problems occurred during assigning the sensor:")
                    For Each problem As Seldavik.Api.Common.Entities.Problems.Problem In problems
                        ' Errors and warnings are told apart only in the trace text; neither
                        ' reaches the user or stops the method.
                        If wDebugLevel > 3 Then OutputDebugString(If(TypeOf problem Is Seldavik.Api.Common.Entities.Problems.Error, "Error: ", "Warning: ") & problem.Message)
                    Next
                End If
            Else
                If wDebugLevel > 3 Then OutputDebugString(String.Format("Please select a sensor first!"))
            End If
        Catch ex As Exception
            If wDebugLevel > 3 Then OutputDebugString(ex.Message & ", " & ex.ToString)
            ' Any exception while assigning is shown in the error box, and the method still
            ' disconnects and marks the change.
            txtError.Text = ex.Message
            txtError.Visible = True
        End Try

        daqEnvironment.Disconnect(mydevice)
        mydevice = Nothing
        Cursor = Cursors.Default

        ' Set after the Try even when nothing was selected or the assignment failed, as long as
        ' the device was reached.
        blnIsChanged = True

    End Sub

    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click

        Dim problems As List(Of Seldavik.Api.Common.Entities.Problems.Problem)
        ' Without a prior btnInListe write the device is left alone and the method only sets -2
        ' and closes.
        If blnIsChanged Then


            Cursor = Cursors.WaitCursor
            Application.DoEvents()

            'Device korrekt zuordnen
            Dim mydevice As Seldavik.Api.Common.Entities.Device

            If wDebugLevel > 3 Then OutputDebugString("btnAbbrechen_Click")


            If TCDevice.Family = "mgcplus" Then
                mydevice = New Seldavik.Api.Mgc.MgcDevice(TCDevice.IPAddress, 7)
                If wDebugLevel > 3 Then OutputDebugString("TCDevice.Family = mgcplus")
            ElseIf TCDevice.Family = "quantumx" Then
                mydevice = New Seldavik.Api.QuantumX.QuantumXDevice(TCDevice.IPAddress, 5001, -1, -1)
                If wDebugLevel > 3 Then OutputDebugString("TCDevice.Family = quantumx")
            ElseIf TCDevice.Family = "pmx" Then
                mydevice = New Seldavik.Api.Pmx.PmxDevice(TCDevice.IPAddress, 55000)
                If wDebugLevel > 3 Then OutputDebugString("TCDevice.Family = pmx")
            End If

            Dim connectorindex As Integer = TCConnector.Connectorindex

            Dim daqEnvironment As Seldavik.Api.Common.DaqEnvironment
            daqEnvironment = Seldavik.Api.Common.DaqEnvironment.GetInstance()

            Dim connected As Boolean = False

            txtError.Text = ""

            ' On a failed connection the problem messages are gathered into txtError, and the
            ' restore below still runs.
            If (daqEnvironment.Connect(mydevice, problems)) Then
                connected = True
                If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Device {0} is connected", mydevice.Name))
            Else
                For Each problem As Seldavik.Api.Common.Entities.Problems.Problem In problems
                    If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Problem: {0}", problem.Message))
                    txtError.Text = txtError.Text & problem.Message
                Next
            End If
            connected = True

            Try
                Dim channel As Seldavik.Api.Common.Entities.Channels.AnalogInChannel
                channel = TryCast(mydevice.Connectors(connectorindex).Channels(0), Seldavik.Api.Common.Entities.Channels.AnalogInChannel)
                ' Puts back the sensor read by ShowSensor, which is Nothing when the channel was
                ' not an analog input.
                channel.Sensor = sensorOriginal


                If (mydevice.AssignSensor(channel, problems)) AndAlso (wDebugLevel > 3) Then
                    OutputDebugString(String.Format("Sensor named '{0}' has been reassigned to channel '{1}' without any error.", sensorOriginal.Description, channel.Name))
                End If

                If problems.Count > 0 Then
                    If wDebugLevel > 3 Then OutputDebugString("Problems occurred during assigning the sensor:")
                    For Each problem As Seldavik.Api.Common.Entities.Problems.Problem In problems
                        If wDebugLevel > 3 Then OutputDebugString(If(TypeOf problem Is Seldavik.Api.Common.Entities.Problems.Error, "Error: ", "Warning: ") & problem.Message)
                    Next
                End If
            Catch ex As Exception
                ' Exceptions while restoring are only traced, so the dialog still closes with -2.
                If wDebugLevel > 3 Then OutputDebugString(ex.Message & ", " & ex.ToString)
            End Try

            daqEnvironment.Disconnect(mydevice)
            mydevice = Nothing
            Cursor = Cursors.Default

        End If

        ' Any value other than 1 lets FormClosing allow the close that follows.
        intReturn = -2

        Me.Close()

    End Sub
#End Region

End Class
