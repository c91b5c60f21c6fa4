''' <summary>
''' Shows the executing assembly's product version as major.minor (e.g. 3.2.1 shows "Version 3.2"),
''' blanks lblSpecial and sets the title text when the splash form loads.
''' </summary>
Friend Class frmSplash

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Splash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            lblVersion.Text = "Version " & .ProductMajorPart.ToString & "." & .ProductMinorPart.ToString
        End With
        lblSpecial.Text = ""
        Me.Label1.Text = "QUALEZA 2009"

    End Sub
End Class
