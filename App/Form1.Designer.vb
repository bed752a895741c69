<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TextBox_Status = New System.Windows.Forms.TextBox()
        Me.Button_quit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox_Status
        '
        Me.TextBox_Status.Location = New System.Drawing.Point(38, 12)
        Me.TextBox_Status.Multiline = True
        Me.TextBox_Status.Name = "TextBox_Status"
        Me.TextBox_Status.ReadOnly = True
        Me.TextBox_Status.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Status.Size = New System.Drawing.Size(494, 81)
        Me.TextBox_Status.TabIndex = 0
        '
        'Button_quit
        '
        Me.Button_quit.Location = New System.Drawing.Point(457, 110)
        Me.Button_quit.Name = "Button_quit"
        Me.Button_quit.Size = New System.Drawing.Size(75, 23)
        Me.Button_quit.TabIndex = 1
        Me.Button_quit.Text = "schießen"
        Me.Button_quit.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 145)
        Me.Controls.Add(Me.Button_quit)
        Me.Controls.Add(Me.TextBox_Status)
        Me.Name = "Form1"
        Me.Text = "Cutwizzard install"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBox_Status As TextBox
    Friend WithEvents Button_quit As Button
End Class
