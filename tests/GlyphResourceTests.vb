''' <summary>
''' Every glyph image that Modern_to_Maya_Conversion loads by pack URI must be compiled into
''' Sunstone.g.resources, where WPF keys it by its lower-case path.
''' </summary>
Public Class GlyphResourceTests
    <Fact>
    Public Sub EveryGlyphImageIsCompiledIn()
        Dim expected As New List(Of String)
        ' DisplayMayaNumber: zero, the bar, and one to four dots.
        For i As Integer = 0 To 5
            ' The "00" format pads to two digits, so i = 3 yields "Assets/Numbers/03_02.png".
            expected.Add("Assets/Numbers/" & i.ToString("00") & "_02.png")
        Next
        For Each name As String In {"01_Imix", "02_Ik", "03_Akbal", "04_Kan", "05_Chikchan", "06_Cimi", "07_Manik",
                                    "08_Lamat", "09_Muluc", "10_Oc", "11_Chuen", "12_Eb", "13_Ben", "14_Ix", "15_Men",
                                    "16_Cib", "17_Caban", "18_Etznab", "19_Cauac", "20_Ahau"}
            expected.Add("Assets/Tzolkin/" & name & "_02.png")
        Next
        For Each name As String In {"01_Pop", "02_Wo", "03_Sip", "04_Sotz", "05_Sek", "06_Xul", "07_Yaxkin", "08_Mol",
                                    "09_Chen", "10_Yax", "11_Sak", "12_Keh", "13_Mak", "14_Kankin", "15_Muwan", "16_Pax",
                                    "17_Kayab", "18_KumKu", "19_Wayeb"}
            expected.Add("Assets/Haab/" & name & "_02.png")
        Next
        For lord As Integer = 1 To 9
            ' Lord numbers are not padded, so lord = 9 gives "G9_01.png".
            expected.Add("Assets/LordsOfNight/G" & lord.ToString() & "_01.png")
        Next

        Dim keys As New HashSet(Of String)
        ' A missing resource table leaves stream as Nothing, which the next assertion reports
        ' before a reader is built.
        Using stream = Assembly.Load("Sunstone").GetManifestResourceStream("Sunstone.g.resources")
            Assert.NotNull(stream)
            Using reader As New ResourceReader(stream)
                Dim entry = reader.GetEnumerator()
                While entry.MoveNext()
                    ' Keys are kept exactly as stored, so the check below lower-cases only the
                    ' expected side.
                    keys.Add(CStr(entry.Key))
                End While
            End Using
        End Using

        ' Each expected path is lower-cased before lookup, so "Assets/Haab/19_Wayeb_02.png" is
        ' sought as "assets/haab/19_wayeb_02.png"; the test passes only when no expected path is
        ' absent.
        Assert.Empty(expected.Where(Function(path) Not keys.Contains(path.ToLowerInvariant())))
    End Sub
End Class
