' Stand-in for the product the updater starts when an update ends: it notes its start in
' started.txt beside itself and exits.
Module Program
    Sub Main()
        Dim folder As String = System.IO.Path.GetDirectoryName(GetType(Program).Assembly.Location)
        System.IO.File.AppendAllText(System.IO.Path.Combine(folder, "started.txt"), "Pmsw_Gst started " & Date.Now.ToString("s") & Environment.NewLine)
    End Sub
End Module
