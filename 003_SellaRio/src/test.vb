' Manual diagnostic routines; Test runs only the culture listing.
Imports System.Globalization

Module test

    Public Sub Test()
        ListWeekDaysOfAllCultures()
    End Sub

    Public Sub DateSpeedTest()
        ' Steps one second at a time through ten years, then shows a message box.
        Dim d As Date = New Date(2019, 1, 1)
        Do
            d = d.AddSeconds(1)
        Loop Until d = New Date(2029, 1, 1)
        MsgBox("ayy lmao")
    End Sub

    Public Sub MESSAGEBOX()
        ' Loops with no exit: each pass prints the current time with milliseconds, then blocks on
        ' a modal box until OK.
        Do
            Dim stamp = Now
            Console.WriteLine(stamp & "." & stamp.Millisecond)
            MsgBox("Click 'OK' to proceed", vbOKOnly, "ayy lmao")
        Loop
    End Sub


    Public Sub ListWeekDaysOfAllCultures()
        ' Prints every culture's English name, its day names and a blank line.
        For Each culture As CultureInfo In CultureInfo.GetCultures(CultureTypes.AllCultures)
            Console.WriteLine(culture.EnglishName & ":")
            For Each dayName As String In culture.DateTimeFormat.DayNames
                Console.WriteLine(dayName)
            Next
            Console.WriteLine(String.Empty)
        Next
    End Sub


End Module
