''' <summary>
''' Startup dialog that shows the shared Project's settings and writes the user's choices back into
''' Project. Load copies Metric, UseAlias, VarLog, filename and UserName into option buttons and
''' text boxes. OK reverses that mapping, reloads the file's XML only when the path has changed, and
''' then calls Project.RaiseEdited before closing. Resize stretches the text fields to fit the form.
''' </summary>
Friend Class frmStart
	Inherits System.Windows.Forms.Form
	
	Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click
        Try
            With cdlgOpen
                .Title = "Open Status File"
                .Filter = "NSS Status Files (*.nss)|*.nss|All Files|*.*"
                .FilterIndex = 0
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Me.txtProject.Text = .FileName
                End If
            End With
        Catch Excep As Exception
            MsgBox("Error opening NSS Status File '" & cdlgOpen.FileName & "'" & vbCr & Excep.Message, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "NSS")
        End Try
    End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' Msg builds a trail of the steps that have run, so the error box shows how far the
        ' routine got before it failed.
        Dim Msg As String = "OK Pressed"
        Try
            Msg = "Setting Hourglass"
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Msg = Msg + vbCr + "Setting Project.Filename = " & Me.txtProject.Text
            ' The file is reread only when the path changes, so pressing OK on the same path keeps
            ' the XML already in memory. If a new path does not exist, filename is still set but
            ' the previous XML stays.
            If (Project.filename <> Me.txtProject.Text) Then
                Project.filename = Me.txtProject.Text
                If System.IO.File.Exists(Project.filename) Then
                    Project.XML = MapWinUtility.Strings.WholeFileString(Project.filename, 1000)
                End If
            End If
            Msg = Msg + vbCr + "Setting Project options"
            If (Me._optUnits_0.Checked = True) Then
                Project.Metric = False
            Else : Project.Metric = True
            End If
            If (Me._optLabelType_0.Checked = True) Then
                Project.UseAlias = False
            Else : Project.UseAlias = True
            End If
            ' The mapping is reversed here: option 0 means VarLog is True, whereas for units and
            ' labels option 0 means False.
            If (Me._optVarianceType_0.Checked = True) Then
                Project.VarLog = True
            Else
                Project.VarLog = False
            End If
            Msg = Msg + vbCr + "Setting Project.UserName = " & txtUser.Text
            Project.UserName = txtUser.Text
            ' This is raised only after every field has been set, so listeners see the complete
            ' new state.
            Project.RaiseEdited()
            ' When an exception occurs, the wait cursor stays on and the form stays open.
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Close()
        Catch ex As Exception
            MsgBox(Msg & vbCr & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Error starting NSS")
        End Try
    End Sub

    Private Sub frmStart_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any failure jumps to ErrHand, which reports the Msg trail.
        On Error GoTo ErrHand
        Dim Msg As String = "Setting options"
        If (Project.Metric = True) Then
            Me._optUnits_1.Checked = True
        Else : Me._optUnits_0.Checked = True
        End If

        If (Project.UseAlias = True) Then
            Me._optLabelType_1.Checked = True
        Else : Me._optLabelType_0.Checked = True
        End If
        If (Project.VarLog = True) Then
            Me._optVarianceType_0.Checked = True
        Else
            Me._optVarianceType_1.Checked = True
        End If

        Msg += vbCr + "txtProject = Project.Name"
        txtProject.Text = Project.filename
        Msg += vbCr + "txtUser.Text = Project.UserName"
        txtUser.Text = Project.UserName
        ' An empty stored name falls back to the current Windows account name.
        If Len(txtUser.Text) = 0 Then
            txtUser.Text = My.User.Name
        End If
        Exit Sub
ErrHand:
        MsgBox(Msg & vbCr & Err.Description, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Error loading NSS Start form")
    End Sub

    Private Sub frmStart_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Resize
        ' Below a width of 333 the layout is left unchanged. For example, a client width of 400
        ' gives text boxes 253 wide, with Browse placed 6 pixels to their right.
        If Me.Width > 333 Then
            Me.txtUser.Width = Me.ClientRectangle.Width - 147
            Me.txtProject.Width = Me.txtUser.Width
            Me.cmdBrowse.Left = Me.txtUser.Left + Me.txtUser.Width + 6
            Me.fraButtons.Left = (Me.ClientRectangle.Width - Me.fraButtons.Width) / 2
        End If
    End Sub
End Class
