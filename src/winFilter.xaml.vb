' A WPF dialog lets the user tick localities in a checkbox list and set two optional minimum
' thresholds, then saves the choices to shared settings. On load it builds one CheckBox per
' locality from clsLocalities and ticks those already in clsSettings.SelectedLocalities. It also
' fills the threshold controls from clsSettings. Each text change in a threshold box revalidates
' it into a flag. OK saves and closes only when both flags hold, otherwise it focuses an invalid
' box. Cancel closes without touching settings.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls

Public Class winFilter

#Region "Private variables"
    ''' <summary>
    ''' Both flags start True, so OK is accepted if no TextChanged event has run for a box.
    ''' </summary>
    Private m_MinGroupsOK As Boolean = True
    Private m_MinItemsOK As Boolean = True


#End Region

#Region "Control events"


    ' Cancel Button Click
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    ' OK Button Click
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        Try

            ' Both boxes must be valid even when their checkbox is unticked and the panel is
            ' disabled.
            If m_MinGroupsOK And m_MinItemsOK Then

                ' Populate settings object and close dialog
                Dim lstSelected As New List(Of String)
                ' Each item is cast to CheckBox, which holds because Loaded adds only CheckBoxes.
                For Each lclty As CheckBox In lstLocalities.Items
                    If lclty.IsChecked Then
                        lstSelected.Add(lclty.Content)
                    End If
                Next
                ' The same selection goes to both clsLocalities and clsSettings.
                clsLocalities.SelectedLocalities = lstSelected.ToArray
                clsSettings.SelectedLocalities = lstSelected.ToArray
                clsSettings.MinGroupsChecked = chkMinGroups.IsChecked
                clsSettings.MinItemsChecked = chkMinItems.IsChecked
                ' Text is converted implicitly on assignment. The flags above have confirmed it is
                ' an integer string.
                clsSettings.MinGroups = txtMinGroups.Text
                clsSettings.MinItems = txtMinItems.Text
                Me.DialogResult = True

            Else
                ' When both boxes are invalid, the groups box gets focus.
                If Not m_MinGroupsOK Then txtMinGroups.Focus() Else txtMinItems.Focus()
            End If


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ' Min groups checked
    Private Sub chkMinGroups_Checked(sender As Object, e As RoutedEventArgs) Handles chkMinGroups.Checked
        spMinGroups.IsEnabled = True
    End Sub

    ' Min groups unchecked
    Private Sub chkMinGroups_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkMinGroups.Unchecked
        spMinGroups.IsEnabled = False
    End Sub

    ' Min items checked
    Private Sub chkMinItems_Checked(sender As Object, e As RoutedEventArgs) Handles chkMinItems.Checked
        spMinItems.IsEnabled = True
    End Sub

    ' Min items unchecked
    Private Sub chkMinItems_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkMinItems.Unchecked
        spMinItems.IsEnabled = False
    End Sub

    ' Integer value check
    Private Function IntegerCheck(Value As String, MinValue As Integer) As Boolean

        Dim blnOK As Boolean = False

        Try

            ' An overflowing value throws in the conversion below and is caught. It shows an error
            ' and returns False.
            If IsNumeric(Value) Then

                Dim intVal As Integer = Value
                ' The round-trip comparison rejects forms IsNumeric accepts but that are not plain
                ' integers. " 5" converts to 5 and "5" matches the trimmed text, so it is
                ' accepted. "5.0" converts to 5, but "5" differs from "5.0", so it is rejected.
                If intVal.ToString = Value.Trim AndAlso intVal >= MinValue Then

                    blnOK = True

                End If

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return blnOK

    End Function

    ' Min groups text changed
    Private Sub txtMinGroups_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtMinGroups.TextChanged

        ' Ensure a valid value is entered
        m_MinGroupsOK = IntegerCheck(txtMinGroups.Text, 1)
        ' Groups need at least 1 and items at least 2, per the MinValue arguments.
        If m_MinGroupsOK Then
            txtMinGroups.Background = Brushes.White
            txtMinGroups.ToolTip = Nothing
        Else
            txtMinGroups.Background = Brushes.Pink
            txtMinGroups.ToolTip = "Must be an integer value > 0"
        End If

    End Sub

    ' Min items text changed
    Private Sub txtMinItems_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtMinItems.TextChanged

        ' Ensure a valid value is entered
        m_MinItemsOK = IntegerCheck(txtMinItems.Text, 2)
        If m_MinItemsOK Then
            txtMinItems.Background = Brushes.White
            txtMinItems.ToolTip = Nothing
        Else
            txtMinItems.Background = Brushes.Pink
            txtMinItems.ToolTip = "Must be an integer > 1"
        End If

    End Sub


#End Region

#Region "Events"

    ' Form loaded: populate listbox
    Private Sub winFilter_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim strLocalities As String() = clsLocalities.GetLocalities

            ' With no localities available, the saved selection is shown as ticked boxes so OK
            ' keeps it. txtInfo then stays visible.
            If strLocalities.Length > 0 Then
                txtInfo.Visibility = Visibility.Collapsed
                lstLocalities.Items.Clear()
                For Each lclty As String In strLocalities
                    Dim chkLocality As New CheckBox
                    chkLocality.Content = lclty
                    If clsSettings.SelectedLocalities.Contains(lclty) Then chkLocality.IsChecked = True
                    lstLocalities.Items.Add(chkLocality)
                Next
            ElseIf clsSettings.SelectedLocalities.Count > 0 Then
                For Each lclty As String In clsSettings.SelectedLocalities
                    Dim chkLocality As New CheckBox
                    chkLocality.Content = lclty
                    chkLocality.IsChecked = True
                    lstLocalities.Items.Add(chkLocality)
                Next
            End If

            ' Assigning IsChecked raises Checked or Unchecked only when the value changes, and
            ' those handlers toggle the matching panel.
            chkMinGroups.IsChecked = clsSettings.MinGroupsChecked
            chkMinItems.IsChecked = clsSettings.MinItemsChecked
            txtMinGroups.Text = clsSettings.MinGroups.ToString
            txtMinItems.Text = clsSettings.MinItems.ToString

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

End Class
