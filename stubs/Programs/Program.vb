' Stand-in for the Windows programs RDT starts (remcom.exe, paexec.exe, mstsc, Eventvwr, compmgmt.msc,
' taskschd.msc, cmd.exe, powershell, RemoteAssistanceA.exe) and for the desktop's opener (xdg-open):
' copied under each of those names, it appends the name it was started under and its arguments as one
' line to the journal file named by RDT_STANDIN_JOURNAL, and exits 0.
Module Program
    Sub Main(args As String())
        Dim journal = Environment.GetEnvironmentVariable("RDT_STANDIN_JOURNAL")
        Dim name = IO.Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location)
        Dim words = args.Select(Function(a) If(a = "" OrElse a.Contains(" "), """" & a & """", a))
        If journal <> "" Then IO.File.AppendAllText(journal, String.Join(" ", {name}.Concat(words)) & vbLf)
    End Sub
End Module
