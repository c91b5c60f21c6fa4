' Custom property-grid editors that replace a typed-in value with one chosen in a modal dialog.
' Each class follows the same path: read the grid's current value as a number, or a fixed default
' when it is empty, and pass it to its dialog through import. Then show the dialog and return the
' dialog's export as a string only when the user confirms. On cancel the original object comes
' back untouched. Any exception, such as a null or non-numeric value, falls back to the base
' UITypeEditor behaviour. VelocityEditor also reads the selected manhole's basin slope from the
' grid so its dialog can use it.
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.ComponentModel
Imports Serial_Collections

Friend Module CustomUIs
    ''' <summary>
    ''' Makes the property grid show a "..." button that opens dlgManning; an empty value starts the
    ''' dialog at 0.015.
    ''' </summary>
    Public Class ManningsEditor : Inherits System.Drawing.Design.UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        ''' <summary>
        ''' Value goes through CType to Single and is then widened to Double, so "0.013" becomes
        ''' roughly 0.013 with Single precision; the result is handed back as text, not as a number.
        ''' </summary>
        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Try
                Dim iValue As Double
                If value.ToString <> "" Then
                    iValue = CType(value, Single)
                Else
                    iValue = 0.015
                End If
                Dim myDlg As New dlgManning
                myDlg.import(iValue)
                If myDlg.ShowDialog <> DialogResult.OK Then Return value
                iValue = myDlg.export
                Return iValue.ToString
            Catch ex As Exception
                Return MyBase.EditValue(context, provider, value)
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Same flow as ManningsEditor but with dlgBendEditor, and an empty value starts at 0.
    ''' </summary>
    Public Class BendEditor : Inherits System.Drawing.Design.UITypeEditor
        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Try
                Dim iValue As Double
                If value.ToString <> "" Then iValue = CType(value, Single) Else iValue = 0
                Dim myDlg As New dlgBendEditor
                myDlg.import(iValue)
                If myDlg.ShowDialog <> DialogResult.OK Then Return value
                iValue = myDlg.export
                Return iValue.ToString
            Catch ex As Exception
                Return MyBase.EditValue(context, provider, value)
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Same flow as BendEditor using dlgLateralEditor; empty input starts at 0.
    ''' </summary>
    Public Class LateralEditor : Inherits System.Drawing.Design.UITypeEditor
        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Try
                Dim iValue As Double
                If value.ToString <> "" Then iValue = CType(value, Single) Else iValue = 0
                Dim myDlg As New dlgLateralEditor
                myDlg.import(iValue)
                If myDlg.ShowDialog <> DialogResult.OK Then Return value
                iValue = myDlg.export
                Return iValue.ToString
            Catch ex As Exception
                Return MyBase.EditValue(context, provider, value)
            End Try
        End Function
    End Class
    Public Class VelocityEditor : Inherits System.Drawing.Design.UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        ''' <summary>
        ''' Only the velocity is written back to the grid; the basin slope is context for the dialog
        ''' and is not returned.
        ''' </summary>
        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Try
                Dim curr_man As QUALEZASystem.ManholeSewer = Nothing
                Dim basin_slope As Double
                Dim current_vel As Double
                If value.ToString <> "" Then current_vel = CType(value, Single) Else current_vel = 0
                ' The grid service is optional: if the provider does not supply an OpenPGrid,
                ' basin_slope stays 0 and the dialog still opens.
                Dim pg_grid As OpenPGrid.OpenPGrid = DirectCast(provider.GetService(GetType(OpenPGrid.OpenPGrid)), OpenPGrid.OpenPGrid)
                ' The type test is exact, so a subclass of ManholeSewer does not match; a null
                ' selectedItem throws here and ends in the base EditValue fallback.
                If Not pg_grid Is Nothing AndAlso pg_grid.selectedItem.GetType Is GetType(QUALEZASystem.ManholeSewer) Then 'see if this is from the manhole dialog. If so, get basin_slope from manhole info.
                    curr_man = CType(pg_grid.selectedItem, QUALEZASystem.ManholeSewer)
                    ' Basin_So appears to be kept as a percent, so a stored 2 becomes 0.02 here; a
                    ' Basin_So that fails is_single leaves the slope at 0.
                    If curr_man.Basin_So.is_single Then
                        basin_slope = CType(curr_man.Basin_So, Single) / 100
                    End If
                End If
                Dim myDlg As New dlgVelEditor
                myDlg.import(current_vel, basin_slope)
                If myDlg.ShowDialog <> DialogResult.OK Then Return value
                myDlg.export(current_vel, basin_slope)
                Return current_vel.ToString
            Catch ex As Exception
                Return MyBase.EditValue(context, provider, value)
            End Try
        End Function
    End Class
End Module
