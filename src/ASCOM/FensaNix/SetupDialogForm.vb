' Presents the dome driver's setup dialog, which loads pier raise/lower settings from the ASCOM
' Profile (device type "Dome", key driverID) into its controls and writes them back when OK is
' pressed. The trace checkbox is synced with the shared Dome.traceState field rather than the
' profile. Cancel closes the dialog without writing anything.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ASCOM.Utilities

Namespace ASCOM.FensaNix
<ComVisible(False)> _
Public Class SetupDialogForm

    ''' <summary>
    ''' The profile key used for every read and write on this form; Load and OK must agree on it for
    ''' values to round-trip.
    ''' </summary>
    Friend Shared driverID As String = "ASCOM.FensaNix.Dome"

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' Checkbox states are stored as the strings "True"/"False"; the seconds fields are stored
        ' exactly as typed, with no numeric check.
        Using P As New Profile() : P.DeviceType = "Dome"

            If chkRaise.Checked = True Then
                P.WriteValue(driverID, "RaisePier", "True")
            Else
                P.WriteValue(driverID, "RaisePier", "False")
            End If

            If chkLower.Checked = True Then
                P.WriteValue(driverID, "LowerPier", "True")
            Else
                P.WriteValue(driverID, "LowerPier", "False")
            End If

            P.WriteValue(driverID, "RaisePierSecs", txtRaiseSecs.Text)
            P.WriteValue(driverID, "LowerPierSecs", txtLowerSecs.Text)

        End Using

        ' The trace flag is kept only in Dome's shared field, not the profile.
        Dome.traceState = chkTrace.Checked
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ShowAscomWebPage(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click, PictureBox1.DoubleClick
        ' Click on ASCOM logo in Setup dialog
        Try
            System.Diagnostics.Process.Start("http://ascom-standards.org/")
        Catch noBrowser As System.ComponentModel.Win32Exception
            ' Only this error code shows a message; other Win32Exceptions are ignored.
            If noBrowser.ErrorCode = -2147467259 Then
                MessageBox.Show(noBrowser.Message)
            End If
        Catch other As System.Exception
            MessageBox.Show(other.Message)
        End Try
    End Sub

    Private Sub SetupDialogForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        chkTrace.Checked = Dome.traceState

        Using P As New Profile() : P.DeviceType = "Dome"

            ' Any stored value other than exactly "True", including an absent one, leaves the box
            ' unchecked.
            If P.GetValue(driverID, "RaisePier") = "True" Then
                chkRaise.Checked = True
            Else
                chkRaise.Checked = False
            End If

            If P.GetValue(driverID, "LowerPier") = "True" Then
                chkLower.Checked = True
            Else
                chkLower.Checked = False
            End If

            txtRaiseSecs.Text = P.GetValue(driverID, "RaisePierSecs")
            txtLowerSecs.Text = P.GetValue(driverID, "LowerPierSecs")

        End Using

    End Sub

End Class
End Namespace
