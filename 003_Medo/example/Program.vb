' Short example of the Medo library: facts of a JMBG, the city of a post number, and whether
' today is a holiday.
Module Program
    Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.WriteLine("Usage: MedoExample <JMBG> <post number>")
            Return
        End If
        Dim jmbg As String = args(0)
        Console.WriteLine("JMBG " & jmbg & " valid: " & Medo.Hr.Jmbg.IsValid(jmbg))
        Console.WriteLine("Birth date: " & Medo.Hr.Jmbg.GetBirthDate(jmbg).ToString("yyyy-MM-dd"))
        Console.WriteLine("Gender: " & Medo.Hr.Jmbg.GetGender(jmbg).ToString())
        Console.WriteLine("Region: " & Medo.Hr.Jmbg.GetRegion(jmbg).ToString())
        Console.WriteLine("Post number " & args(1) & ": " & Medo.Hr.Ptt.GetCity(CInt(args(1))))
        Console.WriteLine("Today is a holiday: " & Medo.Hr.Holliday.IsHolliday)
    End Sub
End Module
