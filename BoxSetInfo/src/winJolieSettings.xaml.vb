' Edits the HTTPJolie connection settings held in clsSettings. The Loaded handler copies the
' stored values into the controls. The two Jolie check box handlers enable or grey out the address
' fields. The OK handler checks the address and port and writes them back only if both are valid.
' DialogResult tells the caller whether anything was saved.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.Generic
Imports System.Net

Partial Public Class winJolieSettings

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim Errors As New List(Of String)
            Dim ParsedIP As IPAddress = Nothing
            Dim ParsedPort As Integer

            If Not IPAddress.TryParse(txtIpAddress.Text, ParsedIP) Then Errors.Add("Invalid IP Address")
            ' The port must parse as an integer from 1 to IPEndPoint.MaxPort (65535), so "0",
            ' "70000" or "80a" each add an error and "8080" passes; both checks run, so the
            ' message can list two errors.
            If Not Integer.TryParse(txtPortNum.Text, ParsedPort) OrElse ParsedPort < 1 OrElse ParsedPort > IPEndPoint.MaxPort Then Errors.Add("Port number must be a whole number from 1 to 65535")

            If Errors.Count = 0 Then
                ' The typed text is stored as entered, not the parsed IPAddress, and settings
                ' change only when no error was collected.
                clsSettings.IpAddress = txtIpAddress.Text
                clsSettings.PortNum = ParsedPort
                clsSettings.UseHTTPJolie = chkUseJolie.IsChecked.Value
                clsSettings.UseLocalIP = chkUseLocalIP.IsChecked.Value
                DialogResult = True
            Else
                MessageBox.Show(String.Format("Error: {0}", String.Join(", ", Errors.ToArray)))
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            ' A Ping result of Version 0.0 is treated as failure, so the fields are enabled only
            ' when some other version comes back.
            If clsJolie.Ping <> New Version(0, 0) Then
                tbIpAddress.Foreground = Media.Brushes.Black
                tbPortNum.Foreground = Media.Brushes.Black
                txtIpAddress.IsEnabled = True
                txtPortNum.IsEnabled = True
                chkUseLocalIP.IsEnabled = True
            Else
                MessageBox.Show("HTTPJolie cannot be enabled")
                ' Clearing the box raises the Unchecked handler, which greys the fields again.
                chkUseJolie.IsChecked = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            tbIpAddress.Foreground = Media.Brushes.Gray
            tbPortNum.Foreground = Media.Brushes.Gray
            txtIpAddress.IsEnabled = False
            txtPortNum.IsEnabled = False
            chkUseLocalIP.IsEnabled = False

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Setting IsChecked raises the Checked or Unchecked handler when the value changes, so
            ' loading with Jolie enabled runs a Ping straight away.
            chkUseJolie.IsChecked = clsSettings.UseHTTPJolie
            chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            txtIpAddress.Text = clsSettings.IpAddress
            txtPortNum.Text = CStr(clsSettings.PortNum)

            ' With the local IP option on, the stored address is replaced in the text box by the
            ' one GetIpAddress returns.
            If chkUseLocalIP.IsChecked Then
                txtIpAddress.Text = clsSettings.GetIpAddress
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseLocalIP.Checked
        txtIpAddress.Text = clsSettings.GetIpAddress
    End Sub
End Class
