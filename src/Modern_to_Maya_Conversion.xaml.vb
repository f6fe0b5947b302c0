' Converts a Western calendar date entered in this window into Maya calendar readings (Long Count,
' Tzolk'in, Haab' and Lord of the Night), shown as text and as glyph images. The convert handler
' validates the month, day, year, BCE and Julian inputs, turns the date into a Julian Day Number,
' and hands that number to four display routines. Each display routine subtracts the same
' correlation constant and derives its own cycle position independently, so they can be called in
' any order. The prior and next day buttons run the same validation, shift the Julian Day Number
' by one, convert it back to a Western date in the same calendar, and write the result into the
' inputs before redrawing. Maya numerals are built as stacks of bar and dot images in panels that
' are cleared before each redraw.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class Modern_to_Maya_Conversion

    Private Sub ConvertDate_Click(sender As Object, e As RoutedEventArgs)

        ' SelectedIndex is -1 when nothing is chosen, giving 0 here, which IsValidWesternDate then
        ' rejects.
        Dim month As Integer = MonthComboBox.SelectedIndex + 1
        Dim day As Integer = DayComboBox.SelectedIndex + 1

        Dim year As Integer
        ' The year is always typed as a positive number, and the BCE check box supplies the era.
        If Not Integer.TryParse(YearTextBox.Text, year) OrElse year < 1 Then
            MessageBox.Show("Please enter a valid year greater than zero.",
                        "Invalid Date",
                        MessageBoxButton.OK,
                        MessageBoxImage.Warning)
            Exit Sub
        End If

        Dim isBCE As Boolean = BceCheckBox.IsChecked
        Dim isJulian As Boolean = JulianCheckBox.IsChecked

        If Not IsValidWesternDate(year, month, day, isBCE, isJulian) Then
            MessageBox.Show("The date you entered is not valid. Please check the month, day, and year.",
                        "Invalid Date",
                        MessageBoxButton.OK,
                        MessageBoxImage.Warning)
            Exit Sub
        End If

        ' The Julian Day Number is the single value shared by all four Maya displays below.
        Dim julianDayNumber As Long =
        WesternDateToJDN(year, month, day, isBCE, isJulian)

        ' Each display recomputes from the JDN on its own. DisplayLongCount clears the Long Count
        ' and returns early for dates before the Long Count start, but Tzolk'in and Haab' are
        ' still shown and the Lord of the Night is cleared.
        DisplayLongCount(julianDayNumber)
        DisplayTzolkin(julianDayNumber)
        DisplayHaab(julianDayNumber)
        DisplayLordOfNight(julianDayNumber)

    End Sub

    ''' <summary>
    ''' Draws a value as bars of five plus one image for the remainder, with no place value. For
    ''' example, 13 gives fives=2 and ones=3, so two "05_02.png" bars and then "03_02.png". A value
    ''' of 20 or more simply yields four or more bars.
    ''' </summary>
    Private Sub DisplayMayaNumber(value As Integer, targetPanel As StackPanel)
        targetPanel.Children.Clear()

        'Special handling for zero
        If value = 0 Then
            ' Zero has its own shell image and is the only case that draws no bars.
            AddMayaNumberImage(targetPanel, "00_02.png")
            Exit Sub
        End If

        Dim fives As Integer = value \ 5
        Dim ones As Integer = value Mod 5

        For i As Integer = 1 To fives
            AddMayaNumberImage(targetPanel, "05_02.png")
        Next

        If ones > 0 Then
            ' A remainder of 1 to 4 is padded to two digits, so 3 becomes "03_02.png".
            Dim fileName As String = ones.ToString("00") & "_02.png"
            AddMayaNumberImage(targetPanel, fileName)
        End If
    End Sub

    Private Sub AddMayaNumberImage(targetPanel As StackPanel,
                           fileName As String)
        ' Each numeral image has a fixed 28 by 70 size and is loaded from the application's packed
        ' Assets/Numbers resources.
        Dim img As New Image()

        img.Source = New BitmapImage(
        New Uri("pack://application:,,,/Assets/Numbers/" & fileName,
                UriKind.Absolute))
        img.Width = 28
        img.Height = 70
        img.Stretch = Stretch.Uniform
        img.Margin = New Thickness(1, 0, 1, 0)

        targetPanel.Children.Add(img)
    End Sub

    ''' <summary>
    ''' Leap rules are applied to the astronomical year, so 1 BCE (year 0) is a leap year in both
    ''' calendars. Gregorian 1900 is not a leap year but Julian 1900 is. VB's Mod keeps the sign of
    ''' the dividend, so -4 Mod 4 = 0 and -1 Mod 4 = -1, which keeps the Mod 4 test correct for
    ''' negative years.
    ''' </summary>
    Private Function IsValidWesternDate(year As Integer,
                                month As Integer,
                                day As Integer,
                                isBCE As Boolean,
                                isJulian As Boolean) As Boolean

        'Must be at least year 1 (no year 0 in historical dating)
        If year < 1 Then Return False

        'Month must be 1–12
        If month < 1 OrElse month > 12 Then Return False

        'Convert BCE dates to astronomical year numbers
        'e.g. 1 BCE becomes year 0, 2 BCE becomes year -1
        Dim astronomicalYear As Integer = If(isBCE, 1 - year, year)

        'Determine leap year rules (Julian vs Gregorian)
        Dim isLeapYear As Boolean
        If isJulian Then
            isLeapYear = (astronomicalYear Mod 4 = 0)
        Else
            isLeapYear = ((astronomicalYear Mod 4 = 0) AndAlso
                  ((astronomicalYear Mod 100 <> 0) OrElse
                   (astronomicalYear Mod 400 = 0)))
        End If

        'Determine maximum number of days in the month
        Dim daysInMonth As Integer
        Select Case month
            Case 1, 3, 5, 7, 8, 10, 12
                daysInMonth = 31

            Case 4, 6, 9, 11
                daysInMonth = 30

            Case 2
                daysInMonth = If(isLeapYear, 29, 28)

            Case Else
                Return False ' Should never happen, but safe
        End Select

        'Day must be valid for the month and year
        If day < 1 OrElse day > daysInMonth Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Worked Gregorian example for 21 December 2012: a=0, y=6812, m=9, (153*9+2)\5=275, then
    ''' 21+275+2486380+1703-68+17-32045 = 2456283. The Math.Floor terms are Double, so the sum is
    ''' converted to Long on return.
    ''' </summary>
    Private Function WesternDateToJDN(year As Integer,
                              month As Integer,
                              day As Integer,
                              isBCE As Boolean,
                              isJulian As Boolean) As Long

        'Convert BCE dates to astronomical year numbers
        'e.g. 1 BCE becomes year 0, 2 BCE becomes year -1
        Dim astronomicalYear As Long =
        If(isBCE, 1 - year, year)

        ' a is 1 for January and February and 0 otherwise, so the year is counted from March
        ' and the leap day falls at its end. m then runs from 0 for March to 11 for February.
        ' y is negative before astronomical year -4799, so the leap-day counts use Math.Floor,
        ' as the truncating \ operator would round those toward zero.
        Dim a As Long = (14 - month) \ 12
        Dim y As Long = astronomicalYear + 4800 - a
        Dim m As Long = month + (12 * a) - 3

        If isJulian Then
            'Julian calendar conversion (leap rule every 4 years)
            Return day +
           ((153 * m) + 2) \ 5 +
           365 * y +
           Math.Floor(y / 4) -
           32083
        Else
            'Gregorian calendar conversion
            Return day +
           ((153 * m) + 2) \ 5 +
           365 * y +
           Math.Floor(y / 4) -
           Math.Floor(y / 100) +
           Math.Floor(y / 400) -
           32045
        End If

    End Function

    Private Sub DisplayLongCount(julianDayNumber As Long)

        ' Taken as the Julian Day Number on which the Long Count day count is zero. All four
        ' display routines use the same value, so it must be changed in every one of them
        ' together.
        Const CorrelationConstant As Long = 584283

        Dim daysSinceCreation As Long = julianDayNumber - CorrelationConstant

        ' Dates before the start clear every Long Count field and glyph panel, so no stale values
        ' from an earlier conversion remain on screen.
        If daysSinceCreation < 0 Then
            For Each longCountPart As TextBlock In {BaktunText, KatunText, TunText, UinalText, KinText, LongCountText}
                longCountPart.Text = ""
            Next
            For Each glyphPanel As StackPanel In {BaktunNumberGlyphs, KatunNumberGlyphs, TunNumberGlyphs, UinalNumberGlyphs, KinNumberGlyphs}
                glyphPanel.Children.Clear()
            Next
            MessageBox.Show("This date occurs before the " &
                        "beginning of the Maya Long Count.",
                        "SunStone",
                        MessageBoxButton.OK,
                        MessageBoxImage.Information)
            Exit Sub
        End If

        'Calculate Long Count components
        Dim baktun As Long = daysSinceCreation \ 144000
        Dim rem1 As Long = daysSinceCreation Mod 144000

        Dim katun As Long = rem1 \ 7200
        Dim rem2 As Long = rem1 Mod 7200

        Dim tun As Long = rem2 \ 360
        Dim rem3 As Long = rem2 Mod 360

        Dim uinal As Long = rem3 \ 20
        Dim kin As Long = rem3 Mod 20

        'Display text values
        BaktunText.Text = baktun.ToString()
        KatunText.Text = katun.ToString()
        TunText.Text = tun.ToString()
        UinalText.Text = uinal.ToString()
        KinText.Text = kin.ToString()

        'Display Maya number glyphs
        DisplayMayaNumber(CInt(baktun), BaktunNumberGlyphs)
        DisplayMayaNumber(CInt(katun), KatunNumberGlyphs)
        DisplayMayaNumber(CInt(tun), TunNumberGlyphs)
        DisplayMayaNumber(CInt(uinal), UinalNumberGlyphs)
        DisplayMayaNumber(CInt(kin), KinNumberGlyphs)

        'Display complete Long Count string
        LongCountText.Text =
        baktun.ToString() & "." &
        katun.ToString() & "." &
        tun.ToString() & "." &
        uinal.ToString() & "." &
        kin.ToString()
    End Sub

    Private Sub DisplayTzolkin(julianDayNumber As Long)

        Const CorrelationConstant As Long = 584283

        'Days elapsed since the beginning of the Long Count
        Dim daysSinceCreation As Long =
        julianDayNumber - CorrelationConstant

        'Tzolkin number: cycles 1–13
        Dim tzolkinNumber As Long =
        (((daysSinceCreation + 3) Mod 13 + 13) Mod 13) + 1

        'Tzolkin day names (canonical, 1-based conceptually)
        Dim dayNames() As String = {
        "Imix", "Ik'", "Ak'b'al", "K'an",
        "Chikchan", "Kimi", "Manik'", "Lamat",
        "Muluk", "Ok", "Chuwen", "Eb'",
        "B'en", "Ix", "Men", "Kib'",
        "Kab'an", "Etz'nab'", "Kawak", "Ajaw"
    }

        ' The offset of 19 puts day 0 on index 19 (Ajaw), so the Long Count start reads 4 Ajaw,
        ' and day 1 moves to index 0 (Imix).
        Dim dayIndex As Integer =
               CInt(((daysSinceCreation + 19) Mod 20 + 20) Mod 20)
        Dim tzolkinDayName As String = dayNames(dayIndex)

        'Update text
        TzolkinText.Text =
        tzolkinNumber.ToString() & " " & tzolkinDayName

        'Update numeric glyphs
        DisplayMayaNumber(CInt(tzolkinNumber), TzolkinNumberGlyphs)

        'Update day glyph image
        Dim dayGlyphFiles() As String = {
        "01_Imix_02.png", "02_Ik_02.png", "03_Akbal_02.png", "04_Kan_02.png",
        "05_Chikchan_02.png", "06_Cimi_02.png", "07_Manik_02.png",
        "08_Lamat_02.png", "09_Muluc_02.png", "10_Oc_02.png",
        "11_Chuen_02.png", "12_Eb_02.png", "13_Ben_02.png",
        "14_Ix_02.png", "15_Men_02.png", "16_Cib_02.png",
        "17_Caban_02.png", "18_Etznab_02.png",
        "19_Cauac_02.png", "20_Ahau_02.png"
    }

        TzolkinDayGlyph.Source =
        New BitmapImage(
        New Uri("pack://application:,,,/Assets/Tzolkin/" &
                dayGlyphFiles(dayIndex), UriKind.Absolute))

    End Sub

    Private Sub DisplayHaab(julianDayNumber As Long)

        Const CorrelationConstant As Long = 584283

        'Days elapsed since the beginning of the Long Count
        Dim daysSinceCreation As Long =
        julianDayNumber - CorrelationConstant

        'Haab month names
        Dim monthNames() As String = {
        "Pop", "Wo'", "Sip", "Sotz'", "Sek",
        "Xul", "Yaxk'in", "Mol", "Ch'en", "Yax",
        "Sak'", "Keh", "Mak", "K'ank'in",
        "Muwan'", "Pax", "K'ayab", "Kumk'u",
        "Wayeb'"
    }

        'Haab cycle offset
        Dim haabDayNumber As Long =
        ((daysSinceCreation + 348) Mod 365 + 365) Mod 365

        Dim monthIndex As Integer
        Dim dayNumber As Integer

        ' Positions 0 to 359 fill eighteen 20-day months with days numbered 0 to 19. Positions 360
        ' to 364 fall in Wayeb' as days 0 to 4.
        If haabDayNumber < 360 Then
            'First 18 months: 20 days each
            monthIndex = CInt(haabDayNumber \ 20)
            dayNumber = CInt(haabDayNumber Mod 20)
        Else
            'Wayeb' (5-day month)
            monthIndex = 18
            dayNumber = CInt(haabDayNumber - 360)
        End If

        Dim monthName As String = monthNames(monthIndex)

        'Update Haab text
        HaabText.Text =
        dayNumber.ToString() & " " & monthName

        'Update Maya numeral glyphs
        DisplayMayaNumber(dayNumber, HaabNumberGlyphs)

        'Update month glyph image
        Dim glyphFiles() As String = {
        "01_Pop_02.png", "02_Wo_02.png", "03_Sip_02.png",
        "04_Sotz_02.png", "05_Sek_02.png", "06_Xul_02.png",
        "07_Yaxkin_02.png", "08_Mol_02.png", "09_Chen_02.png",
        "10_Yax_02.png", "11_Sak_02.png", "12_Keh_02.png",
        "13_Mak_02.png", "14_Kankin_02.png", "15_Muwan_02.png",
        "16_Pax_02.png", "17_Kayab_02.png", "18_KumKu_02.png",
        "19_Wayeb_02.png"
    }

        HaabMonthGlyph.Source =
        New BitmapImage(
        New Uri("pack://application:,,,/Assets/Haab/" &
                glyphFiles(monthIndex), UriKind.Absolute))

    End Sub

    Private Sub PriorDayButton_Click(sender As Object, e As RoutedEventArgs)
        StepWesternDate(-1)
    End Sub

    Private Sub NextDayButton_Click(sender As Object, e As RoutedEventArgs)
        StepWesternDate(1)
    End Sub

    ''' <summary>
    ''' Moves the date shown in the inputs by direction days through the Julian Day Number, so month
    ''' lengths, leap days and the jump between 1 BCE and 1 CE come out of the conversion itself.
    ''' The inputs must already hold a valid date, or the step is refused.
    ''' </summary>
    Private Sub StepWesternDate(direction As Integer)

        'Read current Western date from UI
        Dim month As Integer = MonthComboBox.SelectedIndex + 1
        Dim day As Integer = DayComboBox.SelectedIndex + 1

        Dim year As Integer
        If Not Integer.TryParse(YearTextBox.Text, year) OrElse year < 1 Then
            MessageBox.Show("Please enter a valid date first.",
                        "SunStone",
                        MessageBoxButton.OK,
                        MessageBoxImage.Information)
            Exit Sub
        End If

        Dim isBCE As Boolean = BceCheckBox.IsChecked
        Dim isJulian As Boolean = JulianCheckBox.IsChecked

        If Not IsValidWesternDate(year, month, day, isBCE, isJulian) Then
            MessageBox.Show("Please enter a valid date first.",
                        "SunStone",
                        MessageBoxButton.OK,
                        MessageBoxImage.Information)
            Exit Sub
        End If

        'Convert original date -> JDN
        Dim jdn As Long =
        WesternDateToJDN(year, month, day, isBCE, isJulian)

        'Step ONE day in requested direction
        jdn += direction

        'Convert JDN -> new Western date
        Dim newYear, newMonth, newDay As Integer
        Dim newIsBCE As Boolean

        ' The calendar choice is passed through unchanged, while the era is recomputed, so
        ' stepping back from 1 January 1 CE lands on 31 December 1 BCE.
        JDNToWesternDate(jdn,
                     isJulian,
                     newYear,
                     newMonth,
                     newDay,
                     newIsBCE)

        'Update UI inputs
        MonthComboBox.SelectedIndex = newMonth - 1
        DayComboBox.SelectedIndex = newDay - 1
        YearTextBox.Text = newYear.ToString()
        BceCheckBox.IsChecked = newIsBCE

        'Refresh all Maya date outputs
        DisplayLongCount(jdn)
        DisplayTzolkin(jdn)
        DisplayHaab(jdn)
        DisplayLordOfNight(jdn)
    End Sub

    ''' <summary>
    ''' Inverse of WesternDateToJDN, returning a historical year and era through ByRef parameters.
    ''' Gregorian example for 2456283: a=2488327, b=68, c=4678, d1=12, e=295, m1=9, so
    ''' d=295-275+1=21, m=12 and y=6800+12-4800=2012.
    ''' </summary>
    Private Sub JDNToWesternDate(jdn As Long,
                         isJulian As Boolean,
                         ByRef year As Integer,
                         ByRef month As Integer,
                         ByRef day As Integer,
                         ByRef isBCE As Boolean)

        Dim y As Long, m As Long, d As Long

        If isJulian Then
            Dim a As Long = jdn + 32082
            Dim b As Long = Math.Floor((4 * a + 3) / 1461)
            Dim c As Long = a - Math.Floor(1461 * b / 4)
            Dim e As Long = (5 * c + 2) \ 153

            d = c - ((153 * e + 2) \ 5) + 1
            ' e and m1 count months from March, so values 10 and 11 roll over to January and
            ' February of the next year. This adds 1 to y and subtracts 12 from the month.
            m = e + 3 - 12 * (e \ 10)
            y = b - 4800 + e \ 10
        Else
            Dim a As Long = jdn + 32044
            Dim b As Long = Math.Floor((4 * a + 3) / 146097)
            Dim c As Long = a - Math.Floor(146097 * b / 4)
            Dim d1 As Long = (4 * c + 3) \ 1461
            Dim e As Long = c - (1461 * d1 \ 4)
            Dim m1 As Long = (5 * e + 2) \ 153

            d = e - ((153 * m1 + 2) \ 5) + 1
            m = m1 + 3 - 12 * (m1 \ 10)
            y = 100 * b + d1 - 4800 + m1 \ 10
        End If

        ' Astronomical year 0 becomes 1 BCE and -1 becomes 2 BCE, matching the 1 - year mapping
        ' used on input.
        If y <= 0 Then
            isBCE = True
            year = CInt(1 - y)
        Else
            isBCE = False
            year = CInt(y)
        End If

        month = CInt(m)
        day = CInt(d)
    End Sub

    ''' <summary>
    ''' The nine-day cycle is only computed from the Long Count start onward. Earlier dates clear
    ''' the text and glyph.
    ''' </summary>
    Private Sub DisplayLordOfNight(julianDayNumber As Long)

        Const CorrelationConstant As Long = 584283

        Dim daysSinceCreation As Long =
        julianDayNumber - CorrelationConstant

        If daysSinceCreation < 0 Then
            LordOfNightText.Text = ""
            LordOfNightGlyph.Source = Nothing
            Exit Sub
        End If

        'Lord cycles every 9 days
        Dim lordNumber As Integer =
        CInt(((daysSinceCreation + 8) Mod 9) + 1)

        LordOfNightText.Text = "G" & lordNumber.ToString()

        Dim glyphUri As New Uri(
        "/Assets/LordsOfNight/G" & lordNumber.ToString() & "_01.png",
        UriKind.Relative)

        LordOfNightGlyph.Source = New BitmapImage(glyphUri)

    End Sub

    Private Sub HomeButton_Click(sender As Object, e As RoutedEventArgs)
        ' Closing this window is the only action the home button takes.
        Me.Close()
    End Sub

End Class
