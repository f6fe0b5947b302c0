Imports System.Windows

Public Class Maya_to_WesternDate
    ' ------------------------------------------------
    ' Calendar Round list items, bound in the XAML. They
    ' are listed in the order FindWesternDateButton_Click
    ' reads by SelectedIndex.
    ' ------------------------------------------------
    Public ReadOnly Property TzolkinNumberItems As Integer() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13}
    Public ReadOnly Property TzolkinNameItems As String() = {"Imix", "Ik'", "Ak'b'al", "K'an", "Chikchan", "Kimi", "Manik'", "Lamat", "Muluk", "Ok", "Chuwen", "Eb'", "B'en", "Ix", "Men", "Kib'", "Kab'an", "Etz'nab'", "Kawak", "Ajaw"}
    ' Wayeb' uses only days 0 to 4.
    Public ReadOnly Property HaabDayItems As Integer() = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19}
    Public ReadOnly Property HaabMonthItems As String() = {"Pop", "Wo'", "Sip", "Sotz'", "Sek", "Xul", "Yaxk'in", "Mol", "Ch'en", "Yax", "Sak'", "Keh", "Mak", "K'ank'in", "Muwan'", "Pax", "K'ayab", "Kumk'u", "Wayeb'"}
    Public Sub New()
        InitializeComponent()
        ' The bindings look up the items on the window itself.
        DataContext = Me
    End Sub
    Private Sub HomeButton_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs the Calendar Round search only when all five Long Count boxes are blank. Because those
    ''' boxes start filled, the user must clear them first. Otherwise it converts the Long Count and
    ''' fills the Calendar Round boxes from it.
    ''' </summary>
    Private Sub FindWesternDateButton_Click(sender As Object, e As RoutedEventArgs)
        Dim baktun As Long, katun As Long, tun As Long, uinal As Long, kin As Long
        Dim totalDays As Long
        Dim jdn As Long, year As Long, month As Integer, day As Integer
        Dim monthNames() As String
        Dim westernEra As String, displayYear As Long
        Dim tzolkinNumber As Integer, tzolkinNameIndex As Integer, haabDay As Integer, haabMonth As Integer
        Dim haabDayOfYear As Integer
        Dim haabMonthNumber As Integer
        Dim haabDayNumber As Integer
        Dim fromYear As Long, toYear As Long
        Dim searchStart As Long, searchEnd As Long
        Dim calendarRoundStartJdn As Long, calendarRoundEndJdn As Long
        Dim matchingDates As List(Of String)
        Dim targetDayInYear As Integer
        Dim currentJdn As Long
        Dim loopTzolkinNumber As Integer
        Dim loopTzolkinNameIndex As Integer
        Dim loopHaabDayNumber As Integer
        Dim matchedDayIndex As Long
        ' Use the Calendar Round input when no Long Count has been entered.
        If (String.IsNullOrWhiteSpace(BaktunTextBox.Text) AndAlso String.IsNullOrWhiteSpace(KatunTextBox.Text) AndAlso String.IsNullOrWhiteSpace(TunTextBox.Text) AndAlso String.IsNullOrWhiteSpace(UinalTextBox.Text) AndAlso String.IsNullOrWhiteSpace(KinTextBox.Text)) Then
            ' SelectedIndex is -1 while a ComboBox has no selection.
            If (TzolkinNumberComboBox.SelectedIndex = -1 OrElse TzolkinNameComboBox.SelectedIndex = -1 OrElse HaabDayComboBox.SelectedIndex = -1 OrElse HaabMonthComboBox.SelectedIndex = -1) Then
                MessageBox.Show("Please select a complete Tzolk'in and Haab' date.", "Incomplete Maya Date", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Calendar Round calculation and search range handling.
            ' ------------------------------------------------------------------------------------------------
            ' Convert ComboBox selections to calendar values.
            ' ------------------------------------------------------------------------------------------------
            tzolkinNumber = TzolkinNumberComboBox.SelectedIndex + 1 ' 1 to 13
            tzolkinNameIndex = TzolkinNameComboBox.SelectedIndex    ' 0 to 19
            haabDay = HaabDayComboBox.SelectedIndex                 ' 0 to 19 or 0 to 4
            haabMonth = HaabMonthComboBox.SelectedIndex             ' 0 to 18
            ' ------------------------------------------------------------------------------------------------
            ' Validate Haab' day and month combination.
            ' ------------------------------------------------------------------------------------------------
            If (haabMonth = 18 AndAlso haabDay > 4) Then
                MessageBox.Show("Wayeb' contains only days 0 through 4.", "Invalid Haab' Date", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Validate search range.
            ' ------------------------------------------------------------------------------------------------
            If Not Long.TryParse(SearchFromYearTextBox.Text, fromYear) OrElse fromYear < 1 Then
                MessageBox.Show("Please enter a valid beginning year greater than zero.", "Invalid Search Range", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            If Not Long.TryParse(SearchToYearTextBox.Text, toYear) OrElse toYear < 1 Then
                MessageBox.Show("Please enter a valid ending year greater than zero.", "Invalid Search Range", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Convert BCE checked years into astronomical years.
            ' ------------------------------------------------------------------------------------------------
            If SearchFromBceCheckBox.IsChecked = True Then
                ' Astronomical numbering puts 1 BCE at year 0 and 2 BCE at year -1.
                searchStart = 1 - fromYear
            Else
                searchStart = fromYear
            End If
            If SearchToBceCheckBox.IsChecked = True Then
                searchEnd = 1 - toYear
            Else
                searchEnd = toYear
            End If
            ' Compared as astronomical years. For example, 3 BCE to 1 CE becomes -2 to 1 and
            ' passes.
            If searchStart > searchEnd Then
                MessageBox.Show("The beginning of the search range must occur before the ending.", "Invalid Search Range", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Since January 1 of a year occurs early in the year, it gives the earliest possible Julian Day
            ' Number (JDN) for that year. Likewise, December 31 gives the latest possible JDN, even in leap
            ' years. These values define a safe search range covering every day of both years.
            ' ------------------------------------------------------------------------------------------------
            calendarRoundStartJdn = GregorianToJDN(searchStart, 1, 1)
            calendarRoundEndJdn = GregorianToJDN(searchEnd, 12, 31)
            ' ------------------------------------------------------------------------------------------------
            ' Search the Julian Day Number range for matching Calendar Round dates.
            ' ------------------------------------------------------------------------------------------------
            matchingDates = New List(Of String)
            ' ------------------------------------------------------------------------------------------------
            ' Convert the Haab' month and day into a zero-based day of the 365-day Haab' year:
            '    day_of_year = ((Haab' month * 20) + Haab' day)
            ' Wayeb' is handled separately as the final five days of the year.
            ' ------------------------------------------------------------------------------------------------
            If haabMonth = 18 Then ' Wayeb' occurs after the 18 Haab' months.
                ' Gives the same value as 18 * 20 + haabDay, so Wayeb' days map to 360 through
                ' 364.
                targetDayInYear = 360 + haabDay
            Else
                targetDayInYear = (haabMonth * 20) + haabDay
            End If
            ' -1 marks "not found" because valid indices start at 0.
            matchedDayIndex = -1
            ' ------------------------------------------------------------------------------------------------
            ' Search each unique Tzolk'in/Haab' day combination until the requested Calendar Round combination
            ' is found.
            ' ------------------------------------------------------------------------------------------------
            For dayIndex As Long = 0 To 18979
                ' At day index 0 (the Long Count epoch) these give Tzolk'in number 4, name index
                ' 19 and Haab' day of year 348 (month 17, day 8). They must match the offsets used
                ' in the Long Count branch.
                loopTzolkinNumber = CInt(((dayIndex + 3) Mod 13) + 1)
                loopTzolkinNameIndex = CInt((dayIndex + 19) Mod 20)
                loopHaabDayNumber = CInt((dayIndex + 348) Mod 365)
                ' ----------------------------------------------------------------
                ' Stop searching once the requested Calendar Round combination is
                ' located.
                ' ----------------------------------------------------------------
                If (loopTzolkinNumber = tzolkinNumber AndAlso loopTzolkinNameIndex = tzolkinNameIndex AndAlso loopHaabDayNumber = targetDayInYear) Then
                    matchedDayIndex = dayIndex
                    Exit For
                End If
            Next
            ' ------------------------------------------------------------------------------------------------
            ' If no matching Calendar Round date was found, notify the user and stop processing.
            ' ------------------------------------------------------------------------------------------------
            If matchedDayIndex = -1 Then
                ' Reached when the chosen Tzolk'in number, name and Haab' day never fall together
                ' in any Calendar Round.
                WesternDateResultText.Text = "No valid Calendar Round date matches the selected Tzolk'in and Haab' combination."
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Establish a known occurrence of the requested Calendar Round date by adding the matched day
            ' index to the Julian Day Number of the Long Count epoch (584283).
            ' ------------------------------------------------------------------------------------------------
            currentJdn = 584283 + matchedDayIndex
            ' ------------------------------------------------------------------------------------------------
            ' Move forward by repeatedly adding the Calendar Round cycle (18980 days) until currentJdn is no
            ' earlier than the start of the search range.
            ' ------------------------------------------------------------------------------------------------
            Do While currentJdn < calendarRoundStartJdn
                currentJdn = currentJdn + 18980
            Loop
            ' ------------------------------------------------------------------------------------------------
            ' Move backward by repeatedly subtracting the Calendar Round cycle (18980) while the previous
            ' Calendar Round remains inside the search range. This ensures that an early match inside the
            ' selected years is not missed.
            ' ------------------------------------------------------------------------------------------------
            Do While currentJdn - 18980 >= calendarRoundStartJdn
                currentJdn = currentJdn - 18980
            Loop
            ' ------------------------------------------------------------------------------------------------
            ' Collect all Western dates that match the selected Calendar Round combination.
            ' ------------------------------------------------------------------------------------------------
            ' The search begins at the first match within the selected year span and continues forward one
            ' Calendar Round at a time until reaching the last day of the final selected year.
            ' ------------------------------------------------------------------------------------------------
            For jdn = currentJdn To calendarRoundEndJdn Step 18980
                JDNToGregorian(jdn, year, month, day)
                ' ----------------------------------------------------------------
                ' Combine the astronomical year with its historical era.
                ' ----------------------------------------------------------------
                If year <= 0 Then
                    ' Reverses the BCE conversion, so year 0 displays as 1 BCE.
                    displayYear = 1 - year
                    westernEra = "BCE"
                Else
                    displayYear = year
                    westernEra = "CE"
                End If
                ' Index 0 is blank so that month values 1 to 12 index the names directly.
                monthNames = {"", "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"}
                ' ------------------------------------------------
                ' Convert the numerical month number to the month
                ' name before displaying it.
                ' ------------------------------------------------
                Dim resultText As String = monthNames(month) & " " & day.ToString() & ", " & displayYear.ToString() & " " & westernEra
                ' ----------------------------------------------------------------
                ' Store the completed Western date.
                ' ----------------------------------------------------------------
                matchingDates.Add(resultText)
            Next
            ' ------------------------------------------------------------------------------------------------
            ' Display all matching Western dates in chronological order.
            ' ------------------------------------------------------------------------------------------------
            If matchingDates.Count = 0 Then
                WesternDateResultText.Text = "No matching dates were found within the requested range."
                Return
            End If
            WesternDateResultText.Text = String.Join(vbCrLf, matchingDates)
            ' End of Calendar Round calculation.
            '----------------------------------------------------------------------------------------------------
        Else
            ' ------------------------------------------------
            ' Long Count calculation
            '
            ' Check whether all Long Count fields have been completed.
            ' ------------------------------------------------
            If Not Long.TryParse(BaktunTextBox.Text, baktun) _
                OrElse Not Long.TryParse(KatunTextBox.Text, katun) _
                OrElse Not Long.TryParse(TunTextBox.Text, tun) _
                OrElse Not Long.TryParse(UinalTextBox.Text, uinal) _
                OrElse Not Long.TryParse(KinTextBox.Text, kin) Then
                MessageBox.Show("Please enter a complete Long Count using numbers only.", "Invalid Long Count", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Validate the completed Long Count values according to their allowable ranges.
            ' ------------------------------------------------------------------------------------------------
            If baktun < 0 OrElse katun < 0 OrElse katun > 19 OrElse tun < 0 OrElse tun > 19 OrElse uinal < 0 OrElse uinal > 17 OrElse kin < 0 OrElse kin > 19 Then
                MessageBox.Show("Please enter a valid Long Count." & vbCrLf & vbCrLf &
                        "Baktun: 0 or greater" & vbCrLf &
                        "Katun: 0–19" & vbCrLf &
                        "Tun: 0–19" & vbCrLf &
                        "Uinal: 0–17" & vbCrLf &
                        "Kin: 0–19", "Invalid Long Count", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Prevent negative Long Count values.
            ' ------------------------------------------------------------------------------------------------
            If baktun < 0 OrElse katun < 0 OrElse tun < 0 OrElse uinal < 0 OrElse kin < 0 Then
                MessageBox.Show("Long Count values cannot be negative.", "Invalid Long Count", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
            ' ------------------------------------------------
            ' Convert the Maya Long Count to a count of days
            ' since the Long Count epoch.
            ' ------------------------------------------------
            totalDays = baktun * 144000 _
                      + katun * 7200 _
                      + tun * 360 _
                      + uinal * 20 _
                      + kin
            ' ------------------------------------------------
            ' Convert the day count to the Western Julian
            ' Day Number.
            ' ------------------------------------------------
            jdn = totalDays + 584283
            ' ------------------------------------------------
            ' Convert the Julian Day Number to a Gregorian date.
            ' ------------------------------------------------
            JDNToGregorian(jdn, year, month, day)
            ' ------------------------------------------------
            ' Combine the astronomical year with its historical era.
            ' ------------------------------------------------
            monthNames = {"", "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"}
            If year <= 0 Then
                displayYear = 1 - year
                westernEra = "BCE"
            Else
                displayYear = year
                westernEra = "CE"
            End If
            ' ------------------------------------------------
            ' Convert the numerical month number to the month
            ' name before displaying it.
            ' ------------------------------------------------
            WesternDateResultText.Text =
                    monthNames(month) & " " &
                    day.ToString() & ", " &
                    displayYear.ToString() & " " &
                    westernEra
            ' ------------------------------------------------
            ' Calculate the Calendar Round: Tzolk'in and Haab'.
            ' ------------------------------------------------
            tzolkinNumber = CInt(((totalDays + 3) Mod 13) + 1)
            tzolkinNameIndex = CInt((totalDays + 19) Mod 20)
            ' ------------------------------------------------------------------------------------------------
            ' Calculate the zero-based Haab' day number within the year by offsetting the day count by 348.
            ' Values from 360 through 364 fall in Wayeb'.
            ' ------------------------------------------------
            haabDayOfYear = CInt((totalDays + 348) Mod 365)
            ' ------------------------------------------------------------------------------------------------
            ' Handle the five unlucky wayeb' days.
            ' ------------------------------------------------------------------------------------------------
            If haabDayOfYear >= 360 Then
                haabMonthNumber = 18
                haabDayNumber = haabDayOfYear - 360
            Else
                ' Example: day of year 348 gives month 17, day 8.
                haabMonthNumber = haabDayOfYear \ 20
                haabDayNumber = haabDayOfYear Mod 20
            End If
            ' Tzolk'in numbers 1 to 13 map to indices 0 to 12. The other values are already
            ' zero-based indices.
            TzolkinNumberComboBox.SelectedIndex = tzolkinNumber - 1
            TzolkinNameComboBox.SelectedIndex = tzolkinNameIndex
            HaabDayComboBox.SelectedIndex = haabDayNumber
            HaabMonthComboBox.SelectedIndex = haabMonthNumber
        End If
    End Sub
    ' ------------------------------------------------
    ' Convert a Julian Day Number to a Gregorian date.
    ' ------------------------------------------------
    Private Sub JDNToGregorian(ByVal jdn As Long, ByRef year As Long, ByRef month As Integer, ByRef day As Integer)
        Dim a As Long, b As Long, c As Long
        Dim d As Long, e As Long, m As Long
        ' ------------------------------------------------
        ' Floor Division [ Math.Floor, as \ rounds toward zero ]
        ' Math.Floor((numerator) / (denominator))
        ' ------------------------------------------------
        a = jdn + 32044
        ' b counts centuries of 36524.25 days, and d counts years of 365.25 days within the
        ' century.
        b = Math.Floor(((4 * a) + 3) / 146097)
        c = a - Math.Floor((146097 * b) / 4)
        d = ((4 * c) + 3) \ 1461
        e = c - ((1461 * d) \ 4)
        ' m counts months from March, so the leap day falls at the end of the counted year. (153 *
        ' m + 2) \ 5 is the number of days before month m, for example 31 for m = 1 (April).
        m = ((5 * e) + 2) \ 153
        day = CInt(e - (((153 * m) + 2) \ 5) + 1)
        ' m values 10 and 11 are January and February of the next year. The month becomes m - 9
        ' and m \ 10 adds one to the year.
        month = CInt(m + 3 - (12 * (m \ 10)))
        ' Subtracting 4800 undoes the year offset applied in GregorianToJDN.
        year = 100 * b + d - 4800 + (m \ 10)
    End Sub
    ' ------------------------------------------------
    ' Convert a Gregorian date to a Julian Day Number.
    ' ------------------------------------------------
    Private Function GregorianToJDN(ByVal year As Long, ByVal month As Integer, ByVal day As Integer) As Long
        Dim a As Long, y As Long, m As Long
        ' ------------------------------------------------
        ' Floor Division [ Math.Floor, as \ rounds toward zero ]
        ' Math.Floor((numerator) / (denominator))
        ' ------------------------------------------------
        a = (14 - month) \ 12
        y = year + 4800 - a
        m = month + (12 * a) - 3
        Return day + (((153 * m) + 2) \ 5) + 365 * y + Math.Floor(y / 4) - Math.Floor(y / 100) + Math.Floor(y / 400) - 32045
    End Function
End Class
