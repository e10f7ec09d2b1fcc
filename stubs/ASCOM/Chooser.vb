' Stand-in for the ASCOM Platform's Chooser (ASCOM.Utilities): a small dialog that lists the drivers of
' one device type registered in the Profile and returns the one picked.
Namespace ASCOM.Utilities

    Public Class Chooser

        Public Property DeviceType As String = "Telescope"

        ''' <summary>
        ''' Returns the ProgID picked, or current when the dialog is cancelled.
        ''' </summary>
        Public Function Choose(current As String) As String
            Dim folder As String = Path.Combine(Profile.Root, DeviceType)
            Using dialog As New Form With {.Text = "Choose a " & DeviceType, .ClientSize = New Size(320, 190),
                                           .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                           .MinimizeBox = False, .MaximizeBox = False}
                Dim drivers As New ListBox With {.Name = "drivers", .Bounds = New Rectangle(10, 10, 300, 135)}
                If Directory.Exists(folder) Then
                    drivers.Items.AddRange(Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(id) id).ToArray())
                End If
                drivers.SelectedItem = current
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Bounds = New Rectangle(150, 155, 75, 25)}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Bounds = New Rectangle(235, 155, 75, 25)}
                dialog.Controls.AddRange({drivers, ok, cancel})
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                If dialog.ShowDialog() = DialogResult.OK AndAlso drivers.SelectedItem IsNot Nothing Then
                    Return CStr(drivers.SelectedItem)
                End If
                Return current
            End Using
        End Function

    End Class

End Namespace
