<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private mainMenu1 As System.Windows.Forms.MainMenu

    ' required designer stuff for IDE to generate proper code
    ' so that graphical design interface of the Visual Studio IDE works
    Friend WithEvents OutputPicture As System.Windows.Forms.PictureBox
    Friend WithEvents buttonOpen As System.Windows.Forms.Button
    Friend WithEvents buttonSave As System.Windows.Forms.Button
    Friend WithEvents buttonWSQtoStream As System.Windows.Forms.Button
    Friend WithEvents buttonStreamToWSQ As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents buttonRegister As System.Windows.Forms.Button
    Friend WithEvents buttonUnlock As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.OutputPicture = New System.Windows.Forms.PictureBox
        Me.buttonOpen = New System.Windows.Forms.Button
        Me.buttonSave = New System.Windows.Forms.Button
        Me.buttonWSQtoStream = New System.Windows.Forms.Button
        Me.buttonStreamToWSQ = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.buttonRegister = New System.Windows.Forms.Button
        Me.buttonUnlock = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'OutputPicture
        '
        Me.OutputPicture.Location = New System.Drawing.Point(1, 0)
        Me.OutputPicture.Name = "OutputPicture"
        Me.OutputPicture.Size = New System.Drawing.Size(636, 454)
        '
        'buttonOpen
        '
        Me.buttonOpen.Location = New System.Drawing.Point(3, 3)
        Me.buttonOpen.Name = "buttonOpen"
        Me.buttonOpen.Size = New System.Drawing.Size(107, 22)
        Me.buttonOpen.TabIndex = 1
        Me.buttonOpen.Text = "Open"
        '
        'buttonSave
        '
        Me.buttonSave.Enabled = False
        Me.buttonSave.Location = New System.Drawing.Point(116, 3)
        Me.buttonSave.Name = "buttonSave"
        Me.buttonSave.Size = New System.Drawing.Size(107, 22)
        Me.buttonSave.TabIndex = 2
        Me.buttonSave.Text = "Save"
        '
        'buttonWSQtoStream
        '
        Me.buttonWSQtoStream.Location = New System.Drawing.Point(3, 31)
        Me.buttonWSQtoStream.Name = "buttonWSQtoStream"
        Me.buttonWSQtoStream.Size = New System.Drawing.Size(107, 22)
        Me.buttonWSQtoStream.TabIndex = 3
        Me.buttonWSQtoStream.Text = "WSQ -> Stream"
        '
        'buttonStreamToWSQ
        '
        Me.buttonStreamToWSQ.Enabled = False
        Me.buttonStreamToWSQ.Location = New System.Drawing.Point(116, 31)
        Me.buttonStreamToWSQ.Name = "buttonStreamToWSQ"
        Me.buttonStreamToWSQ.Size = New System.Drawing.Size(107, 22)
        Me.buttonStreamToWSQ.TabIndex = 4
        Me.buttonStreamToWSQ.Text = "Stream -> WSQ"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'buttonRegister
        '
        Me.buttonRegister.Location = New System.Drawing.Point(5, 63)
        Me.buttonRegister.Name = "buttonRegister"
        Me.buttonRegister.Size = New System.Drawing.Size(104, 23)
        Me.buttonRegister.TabIndex = 6
        Me.buttonRegister.Text = "Generate Serial"
        '
        'buttonUnlock
        '
        Me.buttonUnlock.Location = New System.Drawing.Point(116, 63)
        Me.buttonUnlock.Name = "buttonUnlock"
        Me.buttonUnlock.Size = New System.Drawing.Size(106, 22)
        Me.buttonUnlock.TabIndex = 7
        Me.buttonUnlock.Text = "Unlock DLL"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.Controls.Add(Me.buttonUnlock)
        Me.Controls.Add(Me.buttonRegister)
        Me.Controls.Add(Me.buttonStreamToWSQ)
        Me.Controls.Add(Me.buttonWSQtoStream)
        Me.Controls.Add(Me.buttonSave)
        Me.Controls.Add(Me.buttonOpen)
        Me.Controls.Add(Me.OutputPicture)
        Me.Menu = Me.mainMenu1
        Me.Name = "Form1"
        Me.Text = "WSQ library demo"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
