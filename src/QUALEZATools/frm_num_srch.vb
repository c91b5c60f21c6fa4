Imports System.Windows.Forms
Imports QUALEZA.QUALEZASystem


Public Class frm_num_srch

    Public Sub New(ByVal elem_num As Integer, Optional ByVal _name As String = "Find Element by Number", Optional ByVal type As QUALEZA.QUALEZASystem.ElementTypes = ElementTypes.sewer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.SuspendLayout()

        Me.Text = _name

        ' Any type other than Sewer or Manhole checks Both, replacing the designer's Manholes
        ' default.
        If type = ElementTypes.sewer Then
            Me.rdo_sewer.Checked = True
        ElseIf type = ElementTypes.Manhole Then
            Me.rdo_manhls.Checked = True
        Else
            Me.rdo_both.Checked = True
        End If

        ' The spinner accepts 0 to 10000, so an elem_num outside that range throws here.
        Me.Numeric_num.Value = elem_num

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Filled only when Ok is clicked; after Cancel both keep their defaults.
    ''' </summary>
    Public type As QUALEZA.QUALEZASystem.ElementTypes
    Public elem_num As Integer

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click

        'Get the type
        If Me.rdo_sewer.Checked = True Then
            Me.type = ElementTypes.sewer
        ElseIf Me.rdo_manhls.Checked = True Then
            Me.type = ElementTypes.Manhole
        ElseIf Me.rdo_both.Checked = True Then
            Me.type = ElementTypes.Indeterminate
        End If

        'Get the num
        Me.elem_num = Me.Numeric_num.Value

        'Close it out
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub
End Class
