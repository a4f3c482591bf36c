Imports System.Net

Public Class AdvancedForm

    ''' <summary>
    ''' Load clears every check, then makes the saved Mode both the selected and the only checked
    ''' item, and shows the saved IP address; Mode must be a valid item index or setting
    ''' SelectedIndex throws.
    ''' </summary>
    Private Sub AdvancedForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        For i As Integer = 0 To ChckdLstBxGMEVersion.Items.Count - 1
            ChckdLstBxGMEVersion.SetItemChecked(i, False)
        Next
        ' Setting SelectedIndex raises SelectedIndexChanged, so that handler runs during load;
        ' with Mode 2 its message box shows on opening.
        ChckdLstBxGMEVersion.SelectedIndex = My.Settings.Mode
        ChckdLstBxGMEVersion.SetItemChecked(My.Settings.Mode, True)
        TxtBxIPAddress.Text = My.Settings.IPAddress
    End Sub

    Private Sub ChckdLstBxGMEVersion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChckdLstBxGMEVersion.SelectedIndexChanged
        Dim index, i As Integer

        ' This handler writes the mode for this form and MainForm, so MainForm.GMEVersion always
        ' follows the list's selection.
        index = ChckdLstBxGMEVersion.SelectedIndex

        'Selection methode van different modes
        If index = 2 Then
            MessageBox.Show("The unicontrol box can currently not be update with this program." & vbNewLine &
                            "Please contact service@garveno.com if you have any issues.", "Not implemented",
                             MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Only one item stays checked: checking one, or selecting another one (as the arrow keys
        ' do), clears the rest and saves it as the mode; unchecking the current one checks it again.
        If ChckdLstBxGMEVersion.GetItemChecked(index) OrElse index <> My.Settings.Mode Then
            For i = 0 To ChckdLstBxGMEVersion.Items.Count - 1
                ChckdLstBxGMEVersion.SetItemChecked(i, False)
            Next
            ChckdLstBxGMEVersion.SetItemChecked(index, True)

            My.Settings.Mode = index
            MainForm.GMEVersion = index
            My.Settings.Save()
        Else
            ChckdLstBxGMEVersion.SetItemChecked(index, True)
        End If

        MainForm.GMEVersion = index
    End Sub

    Private Sub BtnUpdateIP_Click(sender As Object, e As EventArgs) Handles BtnUpdateIP.Click
        Dim IPString As String = TxtBxIPAddress.Text
        Dim TestIp As IPAddress = Nothing
        ' TryParse also accepts short forms such as a bare number and IPv6 text, so requiring
        ' exactly three dots keeps only four-part dotted input before anything is saved.
        If System.Net.IPAddress.TryParse(TxtBxIPAddress.Text, TestIp) Then
            If CountCharacter(IPString, "."c) = 3 Then
                ' The setting, MainForm's field and the saved settings file are updated together,
                ' only on valid input.
                My.Settings.IPAddress = IPString
                MainForm.GME700IP = My.Settings.IPAddress
                My.Settings.Save()
            Else
                MessageBox.Show("This is not a valid IP-address format." & vbNewLine &
                                "The previous IP-address wil be filled in.", "Syntax error")
                ' On rejection nothing is changed; the box just reverts to the last saved address.
                TxtBxIPAddress.Text = My.Settings.IPAddress
            End If
        Else
            MessageBox.Show("This is not a valid IP-address format." & vbNewLine &
                            "The previous IP-address wil be filled in.", "Syntax error")
            TxtBxIPAddress.Text = My.Settings.IPAddress
        End If
    End Sub

    Private Sub BtnRestoreDefault_Click(sender As Object, e As EventArgs) Handles BtnRestoreDefault.Click
        For i As Integer = 0 To ChckdLstBxGMEVersion.Items.Count - 1
            ChckdLstBxGMEVersion.SetItemChecked(i, False)
        Next
        ' Mode is not written here directly; this raises SelectedIndexChanged, which saves Mode 0
        ' when the selection actually changes and 0 differs from it.
        ChckdLstBxGMEVersion.SelectedIndex = 0
        ChckdLstBxGMEVersion.SetItemChecked(0, True)
        MainForm.GMEVersion = 0

        TxtBxIPAddress.Text = "192.168.42.137"
        My.Settings.IPAddress = "192.168.42.137"
        MainForm.GME700IP = "192.168.42.137"
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' An empty string gives 0.
    ''' </summary>
    Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
        ' A single linear pass counts exact, case-sensitive matches of ch.
        Dim cnt As Integer = 0
        For Each c As Char In value
            If c = ch Then cnt += 1
        Next
        Return cnt
    End Function

End Class
