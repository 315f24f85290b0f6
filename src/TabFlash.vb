' The Flash object's settings tab: each change is written to the object at once.
Public Class TabFlash
    Inherits UserControl

    ''' <summary>
    ''' This is the object being edited. Reset replaces it, so one tab instance can serve several
    ''' objects in turn, each edit going only to the current one.
    ''' </summary>
    Private m_obj As OBJFlash
    ''' <summary>
    ''' This is true while ShowValues fills the controls. Their change events fire during that time
    ''' and must not be written back.
    ''' </summary>
    Private m_showing As Boolean
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to these controls.
    ''' </summary>
    Private WithEvents txtFile As New TextBox
    Private WithEvents btnFile As New Button With {.Text = "..."}
    Private WithEvents chkAutostart As New CheckBox
    Private WithEvents chkLoop As New CheckBox
    Private WithEvents chkControlbar As New CheckBox
    Private WithEvents cmbQuality As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents cmbScale As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents cmbWmode As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents chkBgColor As New CheckBox
    Private WithEvents btnBgColor As New Button

    ''' <summary>
    ''' The constructor only stores the object. Init must run before the tab is shown, because it
    ''' builds the controls and displays the values.
    ''' </summary>
    Public Sub New(obj As OBJFlash, objectwrp As LMHypKernelWrp10.CLMObject)
        m_obj = obj
    End Sub

    Public Sub Init()
        cmbQuality.Items.AddRange({"Low", "Medium", "High"})
        cmbScale.Items.AddRange({"Show all", "No border", "Exact fit", "No scale"})
        cmbWmode.Items.AddRange({"Window", "Opaque", "Transparent"})
        ' AddRow adds 28 to y for each row. After the eight rows y is 8+8*28 = 232, which becomes
        ' the tab's height.
        Dim y = 8
        AddRow("File", txtFile, y)
        ' This puts the button just right of the file box, which spans 110 to 270, on the first
        ' row at top 8.
        btnFile.SetBounds(275, 8, 30, 22)
        AddRow("Autostart", chkAutostart, y)
        AddRow("Loop", chkLoop, y)
        AddRow("Player's menu", chkControlbar, y)
        AddRow("Quality", cmbQuality, y)
        AddRow("Scale", cmbScale, y)
        AddRow("Window mode", cmbWmode, y)
        ' This is placed before the last AddRow call advances y, so the button sits on the
        ' background row at 8+7*28 = 204.
        btnBgColor.SetBounds(275, y, 30, 22)
        AddRow("Background colour", chkBgColor, y)
        ' AddRow adds only the row's own control and label, so the two buttons are added here.
        Controls.AddRange({btnFile, btnBgColor})
        Size = New Size(320, y)
        ' ShowValues runs last because setting SelectedIndex on a list that has no items yet
        ' throws ArgumentOutOfRangeException.
        ShowValues()
    End Sub

    Public Sub Reset(obj As OBJFlash, objectwrp As LMHypKernelWrp10.CLMObject)
        m_obj = obj
        ShowValues()
    End Sub

    Private Sub AddRow(text As String, ctl As Control, ByRef y As Integer)
        ' A checkbox carries its caption as its own text across the full width. Any other control
        ' gets a label at left 8 and is itself placed at 110.
        If TypeOf ctl Is CheckBox Then
            ctl.Text = text
            ctl.SetBounds(8, y, 260, 22)
        Else
            Controls.Add(New Label With {.Text = text, .Left = 8, .Top = y + 3, .Width = 100})
            ctl.SetBounds(110, y, 160, 22)
        End If
        Controls.Add(ctl)
        y += 28
    End Sub

    Private Sub ShowValues()
        ' Assigning values to the controls raises their change events. The flag makes
        ' ControlChanged ignore them, so showing the values never writes to the object.
        m_showing = True
        txtFile.Text = m_obj.m_filename
        chkAutostart.Checked = m_obj.m_autostart
        chkLoop.Checked = m_obj.m_loop
        chkControlbar.Checked = m_obj.m_controlbar
        ' A stored index outside the list's range, from 0 to count−1 or −1, throws
        ' ArgumentOutOfRangeException here.
        cmbQuality.SelectedIndex = m_obj.m_quality
        cmbScale.SelectedIndex = m_obj.m_scale
        cmbWmode.SelectedIndex = m_obj.m_wmode
        chkBgColor.Checked = m_obj.m_overwritebggcolor
        ' The colour is shown only as the button's background. It raises no change event and is
        ' edited only through btnBgColor_Click.
        btnBgColor.BackColor = m_obj.m_bgcolor
        m_showing = False
    End Sub

    Private Sub ControlChanged(sender As Object, e As EventArgs) Handles txtFile.TextChanged, chkAutostart.CheckedChanged, chkLoop.CheckedChanged, chkControlbar.CheckedChanged, cmbQuality.SelectedIndexChanged, cmbScale.SelectedIndexChanged, cmbWmode.SelectedIndexChanged, chkBgColor.CheckedChanged
        ' One handler serves every control and updates only the field of the control that raised
        ' the event.
        If m_showing Then Return
        If sender Is txtFile Then m_obj.m_filename = txtFile.Text
        If sender Is chkAutostart Then m_obj.m_autostart = chkAutostart.Checked
        If sender Is chkLoop Then m_obj.m_loop = chkLoop.Checked
        If sender Is chkControlbar Then m_obj.m_controlbar = chkControlbar.Checked
        If sender Is cmbQuality Then m_obj.m_quality = cmbQuality.SelectedIndex
        If sender Is cmbScale Then m_obj.m_scale = cmbScale.SelectedIndex
        If sender Is cmbWmode Then m_obj.m_wmode = cmbWmode.SelectedIndex
        If sender Is chkBgColor Then m_obj.m_overwritebggcolor = chkBgColor.Checked
    End Sub

    Private Sub btnFile_Click(sender As Object, e As EventArgs) Handles btnFile.Click
        Dim dlg As New OpenFileDialog With {.Filter = "Flash (*.swf)|*.swf"}
        ' Setting the text raises TextChanged, and ControlChanged then stores the file name.
        ' Cancelling leaves everything unchanged.
        If dlg.ShowDialog() = DialogResult.OK Then txtFile.Text = dlg.FileName
    End Sub

    Private Sub btnBgColor_Click(sender As Object, e As EventArgs) Handles btnBgColor.Click
        ' The dialog opens at the current colour. The colour is written to the object and the
        ' button only on OK.
        Dim dlg As New ColorDialog With {.Color = m_obj.m_bgcolor}
        If dlg.ShowDialog() = DialogResult.OK Then
            m_obj.m_bgcolor = dlg.Color
            btnBgColor.BackColor = dlg.Color
        End If
    End Sub
End Class
