Namespace Hr
    Partial Public Class Ptt

        Private Shared xLoaded As Boolean = False

        ''' <summary>
        ''' The table is read on first use of the class, so Count is right before any lookup.
        ''' </summary>
        Shared Sub New()
            InitPTT()
        End Sub

        ''' <summary>
        ''' Fills the tables from the embedded Ptt.txt, once. Each line holds post number,
        ''' central (1 for the post office's own town, else 0), city and region, separated by tabs.
        ''' </summary>
        Private Shared Sub InitPTT()
            If xLoaded Then Exit Sub
            Dim lines As New List(Of String)
            Using reader As New System.IO.StreamReader(GetType(Ptt).Assembly.GetManifestResourceStream("Medo.Hr.Ptt.txt"), System.Text.Encoding.UTF8)
                Do While reader.Peek() >= 0
                    Dim line As String = reader.ReadLine()
                    If line.Length > 0 Then lines.Add(line)
                Loop
            End Using
            ReDim xPostNumber(lines.Count - 1)
            ReDim xIsCentral(lines.Count - 1)
            ReDim xCity(lines.Count - 1)
            ReDim xRegion(lines.Count - 1)
            For i As Integer = 0 To lines.Count - 1
                Dim fields() As String = lines(i).Split(ControlChars.Tab)
                xPostNumber(i) = CInt(fields(0))
                xIsCentral(i) = (fields(1) = "1")
                xCity(i) = fields(2)
                xRegion(i) = fields(3)
            Next
            xLoaded = True
        End Sub

    End Class
End Namespace
