' Computes the number of days between two Western dates and shows it both as a total and as a Maya
' Long Count distance number. The click handler reads month and day from combo box indexes and
' years from text boxes, and turns BCE years into astronomical numbering. It then checks each date
' against the Julian or Gregorian rules chosen for that date, converts both to Julian Day Numbers
' and subtracts them. The sign of the difference picks the direction text, and its absolute value
' is split into Long Count units.
Imports System.Windows

Public Class Distance
    Private Sub CalculateDistance_Click(sender As Object, e As RoutedEventArgs)
        ' SelectedIndex is -1 when nothing is selected, which gives 0 here and is then rejected by
        ' IsValidWesternDate.
        Dim date1Month As Integer = Date1MonthComboBox.SelectedIndex + 1
        Dim date1Day As Integer = Date1DayComboBox.SelectedIndex + 1
        Dim date2Month As Integer = Date2MonthComboBox.SelectedIndex + 1
        Dim date2Day As Integer = Date2DayComboBox.SelectedIndex + 1

        Dim date1Year As Integer
        ' Year 0 and negative entries are refused because earlier years are entered through the
        ' BCE check box instead.
        If Not Integer.TryParse(Date1YearTextBox.Text, date1Year) OrElse date1Year < 1 Then
            MessageBox.Show("Please enter a valid year for Date 1.", "Invalid Date", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If

        Dim date2Year As Integer
        If Not Integer.TryParse(Date2YearTextBox.Text, date2Year) OrElse date2Year < 1 Then
            MessageBox.Show("Please enter a valid year for Date 2.", "Invalid Date", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If

        Dim astronomicalYear1 As Integer = date1Year
        Dim astronomicalYear2 As Integer = date2Year

        ' IsChecked is nullable, so comparing to True treats an unset box as unchecked; 1 BCE
        ' becomes year 0 and 44 BCE becomes -43.
        If Date1BceCheckBox.IsChecked = True Then
            astronomicalYear1 = 1 - date1Year
        End If

        If Date2BceCheckBox.IsChecked = True Then
            astronomicalYear2 = 1 - date2Year
        End If

        If Not IsValidWesternDate(astronomicalYear1, date1Month, date1Day, Date1JulianCheckBox.IsChecked) Then
            MessageBox.Show("Date 1 is not a valid calendar date.", "Invalid Date", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If

        If Not IsValidWesternDate(astronomicalYear2, date2Month, date2Day, Date2JulianCheckBox.IsChecked) Then
            MessageBox.Show("Date 2 is not a valid calendar date.", "Invalid Date", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If

        Dim jdn1 As Long = WesternDateToJDN(astronomicalYear1, date1Month, date1Day, Date1JulianCheckBox.IsChecked)
        Dim jdn2 As Long = WesternDateToJDN(astronomicalYear2, date2Month, date2Day, Date2JulianCheckBox.IsChecked)

        Dim difference As Long = jdn2 - jdn1
        Dim totalDays As Long = Math.Abs(difference)
        ' N0 formats with the current culture's group separators and no decimals.
        TotalDaysText.Text = totalDays.ToString("N0")

        Dim remaining As Long = totalDays
        ' Unit sizes are 144000, 7200, 360 and 20 days; for example, 1000 days gives 0.0.2.14.0.
        ' Baktuns are not wrapped, so large spans can exceed 19.
        Dim baktuns As Long = remaining \ (20 * 20 * 18 * 20)
        remaining = remaining Mod (20 * 20 * 18 * 20)

        Dim katuns As Long = remaining \ (20 * 20 * 18)
        remaining = remaining Mod (20 * 20 * 18)

        Dim tuns As Long = remaining \ (20 * 18)
        remaining = remaining Mod (20 * 18)

        Dim uinals As Long = remaining \ 20
        Dim kins As Long = remaining Mod 20

        DistanceNumberText.Text = $"{baktuns}.{katuns}.{tuns}.{uinals}.{kins}"

        If difference > 0 Then
            DistanceDirectionText.Text = $"Date 2 occurs {totalDays.ToString("N0")} days after Date 1."
        ElseIf difference < 0 Then
            DistanceDirectionText.Text = $"Date 2 occurs {totalDays.ToString("N0")} days before Date 1."
        Else
            DistanceDirectionText.Text = "The two dates are the same."
        End If
    End Sub

    Private Function IsValidWesternDate(year As Integer, month As Integer, day As Integer, useJulianCalendar As Boolean) As Boolean
        If month < 1 OrElse month > 12 Then Return False
        If day < 1 Then Return False

        Dim daysInMonth As Integer

        Select Case month
            Case 4, 6, 9, 11
                daysInMonth = 30
            Case 2
                If useJulianCalendar Then
                    If year Mod 4 = 0 Then daysInMonth = 29 Else daysInMonth = 28
                Else
                    ' Works for negative astronomical years too, because a negative VB Mod result
                    ' is still 0 on exact multiples; year 0 counts as a leap year.
                    If (year Mod 4 = 0 AndAlso year Mod 100 <> 0) OrElse (year Mod 400 = 0) Then
                        daysInMonth = 29
                    Else
                        daysInMonth = 28
                    End If
                End If
            Case Else
                daysInMonth = 31
        End Select

        Return day <= daysInMonth
    End Function

    Private Function WesternDateToJDN(year As Integer, month As Integer, day As Integer, useJulianCalendar As Boolean) As Long
        ' a is 1 for January and February, so the year is treated as starting in March and the
        ' leap day falls at its end; m then runs from 0 for March to 11 for February.
        Dim a As Long = (14 - month) \ 12
        ' y is negative before astronomical year -4800, where integer division would round
        ' toward zero, so the leap-day counts use Math.Floor.
        Dim y As Long = year + 4800L - a
        Dim m As Long = month + 12 * a - 3

        If useJulianCalendar Then
            ' Math.Floor returns Double, so the sum is converted to Long on return. Traced for
            ' Gregorian 2000-01-01: y=6799, m=10, giving 1+306+2481635+1699-67+16-32045 = 2451545.
            Return day + ((153 * m + 2) \ 5) + (365 * y) + Math.Floor(y / 4) - 32083
        Else
            Return day + ((153 * m + 2) \ 5) + (365 * y) + Math.Floor(y / 4) - Math.Floor(y / 100) + Math.Floor(y / 400) - 32045
        End If
    End Function

    Private Sub HomeButton_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub
End Class
